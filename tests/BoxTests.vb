Imports Stencils = DrareRen.DataGridColumns.DateTimeTextBox.Stencils

''' <summary>
''' Types into NumericBox, DateTimeBox and FractionBox on a real form, the way a user does.
''' </summary>
Public Class BoxTests

    ''' <summary>The tooltip that the box shows for its last refused key or value.</summary>
    Private Shared Function TipOf(ByVal box As TextBox) As String
        Return DirectCast(Ui.GetField(box, "tip"), ToolTip).GetToolTip(box)
    End Function

    ''' <summary>A DateTimeBox for stencil, with delimiter when one is given.</summary>
    Private Shared Function DateBox(ByVal stencil As Stencils, Optional ByVal delimiter As String = Nothing) As DateTimeBox
        Dim d As New DateTimeBox With {.Size = New Size(120, 20)}
        d.box.Stencil = stencil
        If delimiter IsNot Nothing Then d.box.DelimiterChar = delimiter
        Return d
    End Function

    ''' <summary>Hosts box beside a second text box, which takes the focus on Leave.</summary>
    Private Shared Sub WithLeave(ByVal box As Control, ByVal act As Action(Of Action))
        Dim other As New TextBox With {.Location = New Point(0, 100)}
        Ui.Host(box, Sub() act(Sub()
                                   other.Focus()
                                   Application.DoEvents()
                               End Sub), other)
    End Sub

    <Fact>
    Public Sub NumericBoxTakesDigitsAndOneDelimiter()
        Dim n As New NumericBox With {.Size = New Size(120, 20)}
        Ui.Host(n, Sub()
                       Ui.Type("12a")
                       Assert.Equal("12", n.box.Text)
                       Assert.Equal("Please enter numbers and '.' only", TipOf(n.box))
                       Ui.Type(".5.3")
                       Assert.Equal("12.53", n.box.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub NumericBoxRules()
        Dim n As New NumericBox With {.Size = New Size(120, 20)}
        n.box.IntegerOnly = True
        n.box.PositiveOnly = True
        Ui.Host(n, Sub()
                       Ui.Type("7.")
                       Assert.Equal("Please enter an integer value only", TipOf(n.box))
                       Ui.Type("{HOME}-")
                       Assert.Equal("Please enter a positive value only", TipOf(n.box))
                       Assert.Equal("7", n.box.Text)
                   End Sub)
        n = New NumericBox With {.Size = New Size(120, 20)}
        n.box.DecimalLength = 2
        Ui.Host(n, Sub()
                       Ui.Type("-3.1415")
                       Assert.Equal("-3.14", n.box.Text)
                       Assert.Equal("Please enter 2 digits after dot only", TipOf(n.box))
                   End Sub)
        n = New NumericBox With {.Size = New Size(120, 20)}
        n.box.MinValue = 10
        n.box.MaxValue = 100
        WithLeave(n, Sub(leave)
                         Ui.Type("150")
                         Assert.Equal("15", n.box.Text)
                         Assert.Equal("Max value is 100", TipOf(n.box))
                         Ui.Type("{END}{BACKSPACE}{BACKSPACE}5")
                         Assert.Equal("5", n.box.Text)
                         leave()
                         Assert.Equal("", n.box.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub DateTimeBoxAddsDelimitersAsTyped()
        Dim d As DateTimeBox = DateBox(Stencils.DDMMYYYY, ".")
        Ui.Host(d, Sub()
                       Ui.Type("07032026")
                       Assert.Equal("07.03.2026", d.box.Text)
                       Ui.Type("1")
                       Assert.Equal("07.03.2026", d.box.Text)
                       ' A delimiter typed after the one the box added is dropped.
                       d.box.Text = ""
                       Ui.Type("07.03.2026")
                       Assert.Equal("07.03.2026", d.box.Text)
                   End Sub)
        d = DateBox(Stencils.HHMM24, ":")
        Ui.Host(d, Sub()
                       Ui.Press("0 7 colon 4 5")
                       Assert.Equal("07:45", d.box.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DateTimeBoxPadsSplitsAndRefuses()
        Dim d As DateTimeBox = DateBox(Stencils.DDMMYYYY)
        WithLeave(d, Sub(leave)
                         Ui.Type("75")
                         Assert.Equal("07/5", d.box.Text)
                         Ui.Type("x")
                         Assert.Equal("Please enter numbers and '/' only", TipOf(d.box))
                         leave()
                         Assert.Equal("", d.box.Text)
                     End Sub)
        d = DateBox(Stencils.MMDDYYYY)
        Ui.Host(d, Sub()
                       Ui.Type("2")
                       Assert.Equal("02/", d.box.Text)
                       Ui.Type("30")
                       Assert.Equal("02/30", d.box.Text)
                       Assert.Equal("Make sure this month has that day", TipOf(d.box))
                   End Sub)
        d = DateBox(Stencils.HHMM24, ":")
        WithLeave(d, Sub(leave)
                         Ui.Type("25")
                         Assert.Equal("02:5", d.box.Text)
                         d.box.Text = "30:15"
                         Assert.Equal("Not more than 24!", TipOf(d.box))
                         leave()
                         Assert.Equal("", d.box.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub DateTimeBoxTogglesAmPmForTwelveHourStencils()
        Dim d As DateTimeBox = DateBox(Stencils.HHMMSS12, ":")
        Ui.Host(d, Sub()
                       Assert.True(d.AMPM.Visible)
                       Ui.Type("0930p")
                       Assert.Equal("09:30:", d.box.Text)
                       Assert.Equal("PM", d.AMPM.Text)
                       Ui.Click(d.AMPM)
                       Assert.Equal("AM", d.AMPM.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub FractionBoxTakesEachKindAndAddsDelimiters()
        Dim f As New FractionBox With {.Size = New Size(120, 20)}
        f.box.FractionsCode = New Object(5, 2) {{"N", 2, Nothing}, {"L", 3, Nothing}, {"A", 2, Nothing}, {Nothing, Nothing, Nothing}, {Nothing, Nothing, Nothing}, {Nothing, Nothing, Nothing}}
        WithLeave(f, Sub(leave)
                         Ui.Type("1x")
                         Assert.Equal("Please enter numbers and '/' only", TipOf(f.box))
                         Ui.Type("2ab3c9z")
                         Assert.Equal("12/abc/9z", f.box.Text)
                         leave()
                         Assert.Equal("12/abc/9z", f.box.Text)
                         f.box.Focus()
                         f.box.Text = "12/a1c/9z"
                         Assert.Equal("Please enter letters and '/' only! 2nd fraction", TipOf(f.box))
                         leave()
                         Assert.Equal("12/abc/9z", f.box.Text)
                         f.box.Focus()
                         f.box.SelectAll()
                         Ui.Type("34d")
                         Assert.Equal("34/d", f.box.Text)
                         leave()
                         Assert.Equal("12/abc/9z", f.box.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub TextBoxesRaiseTheirKeyAndFocusEvents()
        For Each make As Func(Of Control) In New Func(Of Control)() {Function() New NumericBox(), Function() New DateTimeBox(), Function() New FractionBox()}
            Dim box As Control = make()
            box.Size = New Size(120, 20)
            Dim raised As New List(Of String)
            Dim inner As Control = box.Controls(0)
            AddHandler inner.GotFocus, Sub() raised.Add("GotFocus")
            AddHandler inner.KeyPress, Sub() raised.Add("KeyPress")
            AddHandler inner.KeyUp, Sub() raised.Add("KeyUp")
            AddHandler inner.LostFocus, Sub() raised.Add("LostFocus")
            WithLeave(box, Sub(leave)
                               Ui.Type("1")
                               leave()
                           End Sub)
            Assert.Equal("GotFocus,KeyPress,KeyUp,LostFocus", String.Join(",", raised.Distinct().OrderBy(Function(name) name)))
        Next
    End Sub

    <Fact>
    Public Sub KeysInABoxHostedInAGridMoveTheGridCell()
        ' Each key as X names it, the cell it starts from (row, column), the cell the grid moves to,
        ' for the page keys, the screens of rows added to that row and, where given, the box's text. A
        ' typed character such as "(" moves nothing. Mono's SendKeys sends a wrong key
        ' code for the page keys. DoEvents hands Enter to the box without the dialog-key step in which
        ' Mono's grid takes it in a running program.
        Dim cases As Object()() = {New Object() {"Down", 10, 1, 11, 1, 0}, New Object() {"Up", 10, 1, 9, 1, 0},
                                   New Object() {"End End", 10, 0, 10, 2, 0}, New Object() {"Home Home", 10, 2, 10, 0, 0},
                                   New Object() {"Return", 10, 2, 11, 2, 0}, New Object() {"Next", 10, 1, 10, 1, 1}, New Object() {"Prior", 20, 1, 20, 1, -1},
                                   New Object() {"parenleft", 10, 1, 10, 1, 0}, New Object() {"End End", 10, 0, 10, 2, 0, "1"}}
        For Each make As Func(Of Control) In New Func(Of Control)() {Function() New NumericBox(), Function() New DateTimeBox(), Function() New FractionBox()}
            For Each c As Object() In cases
                Dim t As New DataTable("T")
                t.Columns.Add("A") : t.Columns.Add("B") : t.Columns.Add("C")
                For i As Integer = 1 To 30 : t.Rows.Add("a", "b", "c") : Next
                Dim grid As New DataGrid With {.Size = New Size(380, 250), .DataSource = t}
                Dim box As Control = make()
                box.SetBounds(100, 100, 80, 20)
                If c.Length > 6 Then box.Controls(0).Text = CStr(c(6))
                grid.Controls.Add(box)
                Ui.Host(grid, Sub()
                                  grid.CurrentCell = New DataGridCell(CInt(c(1)), CInt(c(2)))
                                  box.Controls(0).Focus()
                                  Application.DoEvents()
                                  Ui.Press(CStr(c(0)))
                                  grid.Focus()
                                  Application.DoEvents()
                                  Assert.Equal(New DataGridCell(CInt(c(3)) + CInt(c(5)) * grid.VisibleRowCount, CInt(c(4))), grid.CurrentCell)
                              End Sub)
            Next
        Next
    End Sub

End Class
