' A Windows Forms text box that takes a value made of up to five fixed-length fractions, such as
' "12/345", separated by a single delimiter character. Callers describe the fractions in
' FractionsCode, and entering the box computes MaxLen, the length of a complete value. OnKeyPress
' filters each key by the rule of the fraction under the caret and adds the delimiter itself when
' a fraction fills while typing at the end. The TextChanged handler, also run after every key
' release, recomputes the caret's fraction and offset that OnKeyPress relies on, and rechecks a
' full-length value. On leaving, an incomplete or invalid value is replaced by the text it had
' when focus arrived.
Imports System
Imports System.Web
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml.XPath
Imports Microsoft.Win32


''' <summary>
''' This textBox divides a value into several fractions by the adding text of a delimiter.
''' </summary>
Partial Public Class FractionTextBox
    Inherits System.Windows.Forms.TextBox

    Public forNavigation As Boolean = False
    ''' <summary>
    ''' Text held when focus arrived; OnLostFocus puts it back when the value is incomplete or
    ''' breaks a fraction's rule.
    ''' </summary>
    Dim startText As String = ""
    Dim DelimitChar As String = "/"
    ''' <summary>
    ''' One row per fraction, in order. Column 0 holds a kind code whose first letter, in either
    ''' case, picks the allowed characters: N digits, L letters, A letters or digits, P punctuation,
    ''' S white space, and anything else allows any character. Column 1 holds the fraction's length.
    ''' A row with no length ends the list, and row 5 is only ever read as that end marker.
    ''' </summary>
    Public FractionsCode(5, 2)
    ''' <summary>
    ''' Number of characters between the last delimiter before the caret and the caret, which is the
    ''' offset inside the current fraction.
    ''' </summary>
    Private DgtPos As Integer = 0
    ''' <summary>
    ''' Count of delimiters before the caret, used as the FractionsCode row whose rule applies to
    ''' the next key.
    ''' </summary>
    Private DelimitNumber As Integer = 0
    ''' <summary>
    ''' Full length of a complete value, fractions plus the delimiters between them; it is set on
    ''' Enter, so it stays 0 until the box has been entered.
    ''' </summary>
    Private MaxLen As Integer = 0

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        If Len(DelimitChar) > 1 Then DelimitChar = Mid(DelimitChar, 1, 1)
    End Sub
    Public Property DelimiterChar() As String
        Get
            DelimiterChar = DelimitChar
        End Get
        Set(ByVal Value As String)
            DelimitChar = Value
        End Set
    End Property

    Private Sub FractionTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Try
            Dim i As Integer = 0
            MaxLen = 0
            ' Each fraction adds its length plus one delimiter, and the last delimiter is taken
            ' off again. For lengths 2 and 3: the first pass gives 3, the second gives 7, row 2
            ' has no length so 1 is subtracted, giving 6, the length of "12/345".
            For i = 1 To 5
                MaxLen = MaxLen + (FractionsCode(i - 1, 1) + 1)
                If FractionsCode(i, 1) = Nothing Then
                    MaxLen = MaxLen - 1
                    Exit For
                End If
            Next
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Snapshot used as the fallback value when focus is lost.
        startText = Text
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        Try
            ' A non-empty value shorter than a complete one reverts at once. Empty text passes
            ' this check, its first Substring call then throws and the exception is swallowed, so
            ' an empty box is left empty.
            If Text.Length < MaxLen And Text.Length > 0 Then
                Me.Text = startText
                Exit Sub
            End If
            Dim i As Integer = 0
            Dim w As Integer = 0
            Dim isOk As Boolean = False
            Dim i2 As Integer
            ' w is the start index of each fraction; a fraction of length L is followed by one
            ' delimiter, so the next one starts at w + L + 1.
            For i2 = 1 To 5
                Dim TextPar As String = Text.Substring(w, FractionsCode(i2 - 1, 1))
                Select Case UCase(Mid(FractionsCode(i2 - 1, 0), 1, 1))
                    Case "N"
                        For i = 0 To FractionsCode(i2 - 1, 1) - 1
                            isOk = Char.IsDigit(TextPar, i)
                            If Not isOk Then Exit For
                        Next
                    Case "L"
                        For i = 0 To FractionsCode(i2 - 1, 1) - 1
                            isOk = Char.IsLetter(TextPar, i)
                            If Not isOk Then Exit For
                        Next
                    Case "A"
                        For i = 0 To FractionsCode(i2 - 1, 1) - 1
                            isOk = Char.IsLetterOrDigit(TextPar, i)
                            If Not isOk Then Exit For
                        Next
                    Case "P"
                        For i = 0 To FractionsCode(i2 - 1, 1) - 1
                            isOk = Char.IsPunctuation(TextPar, i)
                            If Not isOk Then Exit For
                        Next
                    Case "S"
                        For i = 0 To FractionsCode(i2 - 1, 1) - 1
                            isOk = Char.IsWhiteSpace(TextPar, i)
                            If Not isOk Then Exit For
                        Next
                    ' An unknown or missing kind code accepts the fraction as it is.
                    Case Else
                        isOk = True
                End Select
                If Not isOk Then
                    Me.Text = startText
                    Exit Sub
                End If
                ' Stops after the last defined fraction, the one whose following row has no
                ' length.
                If FractionsCode(i2, 1) = Nothing Then Exit For
                w = w + (FractionsCode(i2 - 1, 1) + 1)
            Next
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' Recomputes the caret state after each key, including arrow keys that move the caret
        ' without changing the text.
        FractionTextBox_TextChanged(Me, e)
    End Sub

    Private Sub FractionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        forNavigation = False
        Try
            ' Characters since the last delimiter before the caret. For "12/34" with the caret at
            ' 4, the prefix "12/3" has its delimiter at index 2, so DgtPos = 4 - 2 - 1 = 1. With
            ' no delimiter, it equals the caret index.
            DgtPos = Me.SelectionStart - Mid(Me.Text, 1, Me.SelectionStart).LastIndexOf(DelimitChar) - 1
            DelimitNumber = 0
            Dim SubStr As String = Mid(Me.Text, 1, Me.SelectionStart)
            Dim sbInStrStart As Integer = 1
            Dim sbInStrPos As Integer = 0
            ' InStr restarts just past each match. For the prefix "12/3" it finds a delimiter at
            ' position 3, restarts at 4, finds none, and DelimitNumber ends at 1.
            While True
                sbInStrPos = InStr(Mid(SubStr, sbInStrStart), DelimitChar)
                If sbInStrPos > 0 Then
                    DelimitNumber = DelimitNumber + 1
                    sbInStrStart = sbInStrStart + sbInStrPos
                Else
                    Exit While
                End If
            End While
        Catch
        End Try

        Try
            ' Only a full-length value is normalised and checked here; shorter text is left to
            ' OnKeyPress and OnLostFocus.
            If Me.Text.Length = MaxLen Then
                tip.SetToolTip(Me, "")
                Dim i As Integer = 0
                Dim w As Integer = 0
                Dim isOk As Boolean = False
                Dim partsNames(2) As String
                Dim i2 As Integer
                For i2 = 1 To 5
                    ' A character sitting where a delimiter belongs is overwritten by the
                    ' delimiter, so the length stays MaxLen; assigning Text raises TextChanged
                    ' again.
                    If w + FractionsCode(i2 - 1, 1) < MaxLen AndAlso Me.Text.Substring(w + FractionsCode(i2 - 1, 1), 1) <> DelimitChar Then
                        Me.Text = Me.Text.Substring(0, w + FractionsCode(i2 - 1, 1)) & DelimitChar & Me.Text.Substring(w + FractionsCode(i2 - 1, 1) + 1)
                    End If
                    Dim TextPar As String = Text.Substring(w, FractionsCode(i2 - 1, 1))
                    Select Case UCase(Mid(FractionsCode(i2 - 1, 0), 1, 1))
                        Case "N"
                            For i = 0 To FractionsCode(i2 - 1, 1) - 1
                                isOk = Char.IsDigit(TextPar, i)
                                If Not isOk Then Exit For
                            Next
                            partsNames(0) = "numbers"
                        Case "L"
                            For i = 0 To FractionsCode(i2 - 1, 1) - 1
                                isOk = Char.IsLetter(TextPar, i)
                                If Not isOk Then Exit For
                            Next
                            partsNames(0) = "letters"
                        Case "A"
                            For i = 0 To FractionsCode(i2 - 1, 1) - 1
                                isOk = Char.IsLetterOrDigit(TextPar, i)
                                If Not isOk Then Exit For
                            Next
                            partsNames(0) = "letters, numbers"
                        Case "P"
                            For i = 0 To FractionsCode(i2 - 1, 1) - 1
                                isOk = Char.IsPunctuation(TextPar, i)
                                If Not isOk Then Exit For
                            Next
                            partsNames(0) = "punctuation signs"
                        Case "S"
                            For i = 0 To FractionsCode(i2 - 1, 1) - 1
                                isOk = Char.IsWhiteSpace(TextPar, i)
                                If Not isOk Then Exit For
                            Next
                            partsNames(0) = "spaces"
                        Case Else
                            isOk = True
                    End Select
                    ' Ordinal label for the message, e.g. 1 gives "1st fraction" and 4 gives "4th
                    ' fraction".
                    partsNames(1) = (i2 & IIf(i2 = 1, "st", IIf(i2 = 2, "nd", IIf(i2 = 3, "rd", "th"))) & " fraction")
                    ' Here an invalid fraction only shows a tool tip; the text itself is kept
                    ' until OnLostFocus.
                    If Not isOk Then Me.ShowErrMessage("Please enter " & partsNames(0) & " and '" & DelimitChar & "' only! " & partsNames(1))
                    If FractionsCode(i2, 1) = Nothing Then Exit For
                    w = w + (FractionsCode(i2 - 1, 1) + 1)
                Next
            End If
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' An empty delimiter is replaced by "-" on the next key.
        If DelimitChar = "" Then DelimitChar = "-"

        Dim TextValLen As Integer = Text.Length
        Dim DelPos As Integer = Text.LastIndexOf(DelimitChar)

        Dim Pass As Boolean = False
        Dim AllowedChars As String = "any characters"
        ' When the whole text is selected the key replaces it, so the state is reset as for an
        ' empty box, starting in the first fraction.
        If SelectedText = Text Then
            DelPos = -1
            DgtPos = 0
            DelimitNumber = 0
            TextValLen = 0
        End If
        Try
            ' A missing kind code yields an empty string and falls to Case Else. Any exception,
            ' such as DelimitNumber past the end of the array, lets the key through.
            Select Case UCase(Mid(FractionsCode(DelimitNumber, 0), 1, 1))
                Case "N"
                    Pass = Char.IsDigit(e.KeyChar)
                    AllowedChars = "numbers"
                Case "L"
                    Pass = Char.IsLetter(e.KeyChar)
                    AllowedChars = "letters"
                Case "A"
                    Pass = Char.IsLetterOrDigit(e.KeyChar)
                    AllowedChars = "letters, numbers"
                Case "P"
                    Pass = Char.IsPunctuation(e.KeyChar)
                    AllowedChars = "punctuation signs"
                Case "S"
                    Pass = Char.IsWhiteSpace(e.KeyChar)
                    AllowedChars = "spaces"
                Case Else
                    Pass = True
            End Select
        Catch ex As Exception
            Pass = True
        End Try


        ' The delimiter and backspace always enter this branch, whatever the fraction's rule.
        If Pass Or e.KeyChar = DelimitChar Or e.KeyChar = vbBack Then
            If e.KeyChar <> vbBack Then
                tip.SetToolTip(Me, "")
                If e.KeyChar <> DelimitChar Then
                    ' A full value takes no more ordinary characters unless the whole text is
                    ' selected and about to be replaced.
                    If TextValLen >= MaxLen And SelectedText <> Text Then
                        e.Handled = True
                        Return
                    End If
                    ' Example: text "12/3" (length 4, delimiter at 2) plus a typed "4" gives
                    ' DgtPos 2, the size the second fraction will have. Without a delimiter, or
                    ' with one at index 0, the count just grows by one.
                    If DelPos > 0 Then
                        DgtPos = TextValLen - DelPos
                    Else
                        DgtPos += 1
                    End If
                End If 'No point to increase the chars count if the next char is a delimit 
                ' The fraction-length limits below apply only when typing at the end of the text;
                ' keys inserted mid-text are not checked against lengths here.
                If Me.SelectionStart = TextValLen Then
                    If FractionsCode(1, 1) = Nothing Then
                        If DgtPos > FractionsCode(0, 1) And DelimitNumber = 0 Then e.Handled = True
                    Else
                        ' Fills the first fraction and adds the delimiter. With lengths 2 and 3
                        ' and text "1", typing "2" makes DgtPos 2, so "2" and "/" are appended and
                        ' the key is suppressed so it is not inserted twice, giving "12/".
                        If DgtPos = FractionsCode(0, 1) And DelimitNumber = 0 AndAlso e.KeyChar <> DelimitChar Then
                            Me.AppendText(e.KeyChar.ToString) : Me.AppendText(DelimitChar) : e.Handled = True
                            DelimitNumber += 1
                        End If
                        If FractionsCode(2, 1) = Nothing Then
                            If DgtPos > FractionsCode(1, 1) And DelimitNumber = 1 Then e.Handled = True
                        Else
                            ' Later fractions also need an existing delimiter (DelPos > -1) before
                            ' the next one is added automatically.
                            If DelPos > -1 And DgtPos = FractionsCode(1, 1) And DelimitNumber = 1 AndAlso e.KeyChar <> DelimitChar Then
                                Me.AppendText(e.KeyChar.ToString) : Me.AppendText(DelimitChar) : e.Handled = True
                                DelimitNumber += 1
                            End If
                            If FractionsCode(3, 1) = Nothing Then
                                If DgtPos > FractionsCode(2, 1) And DelimitNumber = 2 Then e.Handled = True
                            Else
                                If DelPos > -1 And DgtPos = FractionsCode(2, 1) And DelimitNumber = 2 AndAlso e.KeyChar <> DelimitChar Then
                                    Me.AppendText(e.KeyChar.ToString) : Me.AppendText(DelimitChar) : e.Handled = True
                                    DelimitNumber += 1
                                End If
                                If FractionsCode(4, 1) = Nothing Then
                                    If DgtPos > FractionsCode(3, 1) And DelimitNumber = 3 Then e.Handled = True
                                Else
                                    If DelPos > -1 And DgtPos = FractionsCode(3, 1) And DelimitNumber = 3 AndAlso e.KeyChar <> DelimitChar Then
                                        Me.AppendText(e.KeyChar.ToString) : Me.AppendText(DelimitChar) : e.Handled = True
                                        DelimitNumber += 1
                                    End If
                                    ' The fifth fraction is the last one checked, so it only gets
                                    ' a length cap.
                                    If DgtPos > FractionsCode(4, 1) And DelimitNumber = 4 Then e.Handled = True
                                End If
                            End If
                        End If
                    End If
                End If 'end of the current caret position is not end
            Else 'else of e.KeyChar = vbBack
                e.Handled = False
                ' TextValLen - DelPos = 1 means the character that backspace removes is the
                ' delimiter, so the caret goes back into the previous fraction.
                If TextValLen - DelPos = 1 Then
                    DelimitNumber -= 1
                    If DelPos > -1 Then
                        DgtPos = TextValLen - DelPos
                    Else
                        DgtPos -= 1
                    End If
                ElseIf DelPos > -1 Then
                    DgtPos = TextValLen - DelPos - 1
                Else
                    DgtPos = TextValLen - 1
                End If
            End If
        Else
            e.Handled = True
            Me.ShowErrMessage("Please enter " & AllowedChars & " and '" & DelimitChar & "' only")

        End If
        Me.Update()
    End Sub
    Private Sub ShowErrMessage(ByVal msg As String)
        tip.SetToolTip(Me, msg)
        ' A tool tip appears on hover, so the mouse pointer is moved onto the box's left edge,
        ' halfway down, to bring the message up next to the field.
        Cursor.Position = Me.PointToScreen(New Point(1, Me.Height / 2))
    End Sub
End Class
