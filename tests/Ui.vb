Imports System.Reflection

''' <summary>
''' Drives real forms under Xvfb: shows them, types into them through SendKeys, answers the dialogs
''' they open, and reaches the private state of the library's classes.
''' </summary>
Public Module Ui

    ''' <summary>What failed in a dialog answered by WhenShown; ShowDialog throws it.</summary>
    Private DialogFailure As Exception

    ''' <summary>Shows form modally, runs act once it is shown, and closes it if act left it open.</summary>
    Public Sub ShowDialog(ByVal form As Form, ByVal act As Action)
        Dim failure As Exception = Nothing
        AddHandler form.Shown, Sub()
                                   Try
                                       act()
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                                   If form.Visible Then form.Close()
                               End Sub
        form.ShowDialog()
        If failure Is Nothing Then failure = DialogFailure
        DialogFailure = Nothing
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Shows a plain form holding control, focuses control and runs act.</summary>
    Public Sub Host(ByVal control As Control, ByVal act As Action, Optional ByVal other As Control = Nothing)
        Dim form As New Form With {.ClientSize = New Size(400, 300)}
        form.Controls.Add(control)
        If other IsNot Nothing Then form.Controls.Add(other)
        ShowDialog(form, Sub()
                             Activate(form)
                             control.Focus()
                             Application.DoEvents()
                             act()
                         End Sub)
    End Sub

    ''' <summary>
    ''' Gives form the X input focus, which makes it the active window that SendKeys types into;
    ''' Xvfb runs no window manager to do that.
    ''' </summary>
    Public Sub Activate(ByVal form As Form)
        Xdotool("windowfocus --sync " & form.Handle.ToString())
    End Sub

    ''' <summary>
    ''' Clicks control with the X pointer, as a user does, once a double-click time has passed, so
    ''' that Mono does not take it for the second half of a double click on an earlier form.
    ''' </summary>
    Public Sub ClickOnScreen(ByVal control As Control)
        Threading.Thread.Sleep(SystemInformation.DoubleClickTime)
        Dim spot As Point = control.PointToScreen(New Point(10, control.Height \ 2))
        Xdotool("mousemove --sync " & spot.X & " " & spot.Y & " click 1")
    End Sub

    ''' <summary>Presses keys (xdotool key names) on the X display, which types them into the active form.</summary>
    Public Sub Press(ByVal keys As String)
        Xdotool("key " & keys)
    End Sub

    ''' <summary>Runs xdotool with args and lets the forms handle what it sent.</summary>
    Private Sub Xdotool(ByVal args As String)
        Process.Start("/usr/bin/xdotool", args).WaitForExit()
        Application.DoEvents()
    End Sub

    ''' <summary>Types keys (SendKeys syntax) into the focused control.</summary>
    Public Sub Type(ByVal keys As String)
        SendKeys.SendWait(keys)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs act on the next form of type T that opens on top of the others, from a timer that
    ''' ticks in the modal loop of the dialog that is about to be shown.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim newest As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If TypeOf newest Is T AndAlso newest.Visible Then
                                       timer.Stop()
                                       Try
                                           ' Mono closes a dialog only while it is the active form.
                                           Activate(newest)
                                           act(DirectCast(newest, T))
                                       Catch ex As Exception
                                           DialogFailure = ex
                                           newest.Close()
                                       End Try
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Calls a method of target by name, public or not.</summary>
    Public Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = target.GetType()
        While t IsNot Nothing
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                If m.Name = name AndAlso m.GetParameters().Length = args.Length Then Return m.Invoke(target, args)
            Next
            t = t.BaseType
        End While
        Throw New MissingMethodException(name)
    End Function

    ''' <summary>Sets a field of target by name, public or not.</summary>
    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>Clicks control through its own OnClick.</summary>
    Public Sub Click(ByVal control As Control)
        Invoke(control, "OnClick", EventArgs.Empty)
        Application.DoEvents()
    End Sub

    ''' <summary>A table with an Id and a Name column and one row per name.</summary>
    Public Function Names(ByVal ParamArray items() As String) As DataTable
        Dim t As New DataTable("Names")
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("Name", GetType(String))
        For Each item As String In items
            t.Rows.Add(t.Rows.Count + 1, item)
        Next
        Return t
    End Function

End Module
