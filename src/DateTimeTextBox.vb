' Restricts a text box to the date or time layout chosen by Stencil, shaping input key by key and
' checking it as it changes and when focus leaves. Enter fixes MaxLen for the layout; OnKeyPress
' passes each key to FormatTime, FormatDate or FormatDateYYYY, which pad single digits with 0, add
' delimiters and split too-large two-digit values across fields. At full length, each text change,
' also re-run from OnKeyUp, writes the delimiter into its fixed positions and reports bad parts
' through the tooltip. On losing focus, partial or invalid text reverts to the text held on
' arrival.
Imports System.ComponentModel

Public Class DateTimeTextBox

    ''' <summary>
    ''' Reset to False by the text-changed handler on every edit, including the delimiter rewrites
    ''' that handler makes itself.
    ''' </summary>
    Public forNavigation As Boolean = False

    ''' <summary>
    ''' Layouts the box accepts: three date orders with two- or four-digit years (year-first only
    ''' with four), and times with or without seconds in 24- or 12-hour form. Every field except a
    ''' four-digit year is two digits, and one delimiter separates fields; these facts fix the
    ''' lengths set on Enter and the character offsets used by the checks.
    ''' </summary>
    Public Enum Stencils As Integer
        MMDDYYYY
        MMDDYY
        DDMMYYYY
        DDMMYY
        YYYYMMDD
        HHMMSS24
        HHMMSS12
        HHMM24
        HHMM12
    End Enum


    ''' <summary>
    ''' Read by every handler on each call, so a change applies from the next key, but MaxLen only
    ''' follows it on the next Enter.
    ''' </summary>
    Private _Stencil As Stencils = Stencils.MMDDYYYY
    Public Property Stencil() As Stencils
        Get
            Return Me._Stencil
        End Get
        Set(ByVal Value As Stencils)
            Me._Stencil = Value
        End Set
    End Property
    ''' <summary>
    ''' Separator between fields. The key-press handler replaces an empty value with "/" for dates
    ''' or ":" for times, and the fixed field offsets elsewhere assume it is one character long.
    ''' </summary>
    Private DelimitChar As String = "/"
    Public Property DelimiterChar() As String
        Get
            Return Me.DelimitChar
        End Get
        Set(ByVal Value As String)
            Me.DelimitChar = Value
        End Set
    End Property
    Private DefVal As Object = Nothing
    Public Property DefaultValue() As Object
        Get
            Return Me.DefVal
        End Get
        Set(ByVal Value As Object)
            Me.DefVal = Value
        End Set
    End Property
    ''' <summary>
    ''' Position the next character takes in the current field, counted from 1: the caret index
    ''' minus the index of the last delimiter before it. In "12:3" with the caret at the end it is 4
    ''' - 2 = 2; in "12" with no delimiter it is 2 - (-1) = 3, meaning the field is full.
    ''' </summary>
    Private DgtPos As Integer = 0
    ''' <summary>
    ''' Recounted from the text on each key press as the number of delimiters left of the caret, so
    ''' 0 means the first field, 1 the second and 2 the third; the formatters then raise it as they
    ''' add delimiters.
    ''' </summary>
    Private DelimitNumber As Integer = 0
    ''' <summary>
    ''' Full text length for the layout, set only on Enter: 10 for four-digit-year dates, 8 for
    ''' two-digit-year dates and times with seconds, 5 for times without. It is 0 until the box is
    ''' first entered.
    ''' </summary>
    Private MaxLen As Integer = 0

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call
        If Me.DelimitChar.Length > 1 Then
            Me.DelimitChar = Microsoft.VisualBasic.Mid(Me.DelimitChar, 1, 1)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every entry, so a Stencil change between visits is picked up here. Date lengths are
    ''' set first and the time branches then overwrite them, e.g. HHMM24 gets 8 and then 5. Any
    ''' error, such as the parent not being a DateTimeBox, is swallowed and skips the remaining
    ''' lines.
    ''' </summary>
    Private Sub DateTimeTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Try
            If Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYYYY Or Me._Stencil = Stencils.YYYYMMDD Then
                MaxLen = 10
            Else
                MaxLen = 8
            End If
            If Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMMSS12 Then
                ' 12-hour layouts show the parent's AM/PM control; this handler only ever shows
                ' it.
                CType(Me.Parent, DateTimeBox).AMPM.Visible = True
            End If
            If Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12 Then
                MaxLen = 8
            ElseIf Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMM12 Then
                MaxLen = 5
            End If
        Catch objError As Exception

        End Try
    End Sub
    Private prevText As String = ""
    ''' <summary>
    ''' Text as it stood when focus arrived; OnLostFocus restores it whenever the edited text is
    ''' rejected.
    ''' </summary>
    Private startText As String = ""
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Captured on every focus arrival, so the value to fall back to is whatever was in the box
        ' at that moment.
        Me.startText = Me.Text
    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        ' Text that throws, such as CInt on a non-digit, reverts as well. Empty text is kept.
        Try
            ' A partly typed value reverts, e.g. "12/31/99" (8 characters) in an MMDDYYYY box
            ' whose MaxLen is 10.
            If Me.Text.Length < Me.MaxLen And Me.Text.Length > 0 Then
                Me.Text = Me.startText
                Exit Sub
            End If


            If Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMMSS12 Or Me._Stencil = Stencils.HHMMSS24 Then
                ' Hours may run from 00 up to 12 in 12-hour layouts and up to 24 in 24-hour ones;
                ' minutes then sit at offset 3.
                If CInt(Me.Text.Substring(0, 2)) > CInt(IIf(Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMMSS12, 12, 24)) Then
                    Me.Text = Me.startText
                    Exit Sub
                End If
                If CInt(Me.Text.Substring(3, 2)) > 59 Then
                    Me.Text = Me.startText
                    Exit Sub
                End If
            End If
            ' Seconds sit at offset 6 and are checked only for layouts that have them.
            If (Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12) AndAlso CInt(Me.Text.Substring(6, 2)) > 59 Then
                Me.Text = Me.startText
                Exit Sub
            End If
            ' The month is range-checked first at its offset for each order (0, 3 or 5); month 00
            ' passes here but fails in ValidMonthDay.
            If Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Or Me._Stencil = Stencils.YYYYMMDD Then
                If Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Then
                    If CInt(Me.Text.Substring(0, 2)) > 12 Then
                        Me.Text = Me.startText
                        Exit Sub
                    End If
                ElseIf Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Then
                    If CInt(Me.Text.Substring(3, 2)) > 12 Then
                        Me.Text = Me.startText
                        Exit Sub
                    End If
                ElseIf Me._Stencil = Stencils.YYYYMMDD Then
                    If CInt(Me.Text.Substring(5, 2)) > 12 Then
                        Me.Text = Me.startText
                        Exit Sub
                    End If
                End If
                ' Fields are read by fixed offset. For day/month orders the year is everything
                ' from offset 6, so two or four digits depending on the layout, and ValidMonthDay
                ' expands a two-digit year itself.
                Dim day As Integer, mon As Integer, yr As Integer
                If Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Then
                    mon = CInt(Me.Text.Substring(0, 2))
                    day = CInt(Me.Text.Substring(3, 2))
                    yr = CInt(Me.Text.Substring(6))
                ElseIf Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Then
                    mon = CInt(Me.Text.Substring(3, 2))
                    day = CInt(Me.Text.Substring(0, 2))
                    yr = CInt(Me.Text.Substring(6))
                ElseIf Me._Stencil = Stencils.YYYYMMDD Then
                    mon = CInt(Me.Text.Substring(5, 2))
                    day = CInt(Me.Text.Substring(8, 2))
                    yr = CInt(Me.Text.Substring(0, 4))
                End If
                ' The year is passed here, so 29 February is judged against the typed year:
                ' 02/29/23 reverts while 02/29/24 stays.
                If Not Me.ValidMonthDay(mon, day, yr) Then
                    Me.Text = Me.startText
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            If Me.Text <> "" Then Me.Text = Me.startText
        End Try
    End Sub

    ''' <summary>
    ''' Re-runs the full-length checks after every key release, so messages reappear even when a key
    ''' left the text unchanged and no TextChanged was raised.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        Me.DateTimeTextBox_TextChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Live check while typing: it only rewrites delimiters and shows tooltips, never reverting
    ''' text, which is left to OnLostFocus. Any exception, such as CInt on a non-digit, ends it
    ''' silently.
    ''' </summary>
    Private Sub DateTimeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        Me.forNavigation = False
        Try
            ' Shorter text is still being typed, so nothing is checked; reaching full length first
            ' clears any earlier message.
            If Me.Text.Length = Me.MaxLen Then
                Me.tip.SetToolTip(Me, "")
                ' Overwrites rather than inserts the character at the delimiter offset, so "12345"
                ' becomes "12:45". Assigning Text raises TextChanged again, and the nested run
                ' finds this position already correct, so the recursion stops once every delimiter
                ' position holds the delimiter.
                If ((Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMMSS12 Or Me._Stencil = Stencils.HHMMSS24) AndAlso Me.Text.Substring(2, 1) <> Me.DelimitChar) Then
                    Me.Text = Me.Text.Substring(0, 2) + Me.DelimitChar + Me.Text.Substring(3)
                End If
                If ((Me._Stencil = Stencils.HHMMSS12 Or Me._Stencil = Stencils.HHMMSS24) AndAlso Me.Text.Substring(5, 1) <> Me.DelimitChar) Then
                    Me.Text = Me.Text.Substring(0, 5) + Me.DelimitChar + Me.Text.Substring(6)
                End If

                If Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMMSS12 Or Me._Stencil = Stencils.HHMMSS24 Then
                    If CInt(Me.Text.Substring(0, 2)) > CInt(IIf(Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMMSS12, 12, 24)) Then
                        ' The limit shown matches the one OnLostFocus enforces; the text itself is
                        ' left for the user to correct.
                        Me.ShowErrMessage("Not more than " + CStr(IIf(Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMMSS12, "12", "24")) + "!")
                    End If
                    If CInt(Me.Text.Substring(3, 2)) > 59 Then
                        Me.ShowErrMessage("Not more than 59 minutes!")
                    End If
                End If
                If ((Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12) AndAlso CInt(Me.Text.Substring(6, 2)) > 59) Then
                    Me.ShowErrMessage("Not more than 59 seconds!")
                End If
                ' Date delimiters go at offsets 2 and 5 for day/month orders, and at 4 and 7 for
                ' year-first.
                If Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Or Me._Stencil = Stencils.YYYYMMDD Then
                    If Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Then
                        If ((Me.Text.Substring(2, 1) <> Me.DelimitChar)) Then
                            Me.Text = Me.Text.Substring(0, 2) + Me.DelimitChar + Me.Text.Substring(3)
                        End If
                    ElseIf Me._Stencil = Stencils.YYYYMMDD Then
                        If ((Me.Text.Substring(4, 1) <> Me.DelimitChar)) Then
                            Me.Text = Me.Text.Substring(0, 4) + Me.DelimitChar + Me.Text.Substring(5)
                        End If
                    End If
                    If Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Then
                        If ((Me.Text.Substring(5, 1) <> Me.DelimitChar)) Then
                            Me.Text = Me.Text.Substring(0, 5) + Me.DelimitChar + Me.Text.Substring(6)
                        End If
                    ElseIf Me._Stencil = Stencils.YYYYMMDD Then
                        If ((Me.Text.Substring(7, 1) <> Me.DelimitChar)) Then
                            Me.Text = Me.Text.Substring(0, 7) + Me.DelimitChar + Me.Text.Substring(8)
                        End If
                    End If

                    ' An out-of-range month ends the check here, so its day is not reported as
                    ' well.
                    If Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Then
                        If CInt(Me.Text.Substring(0, 2)) > 12 Then
                            Me.ShowErrMessage("Not more than 12!")
                            Exit Sub
                        End If
                    ElseIf Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Then
                        If CInt(Me.Text.Substring(3, 2)) > 12 Then
                            Me.ShowErrMessage("Not more than 12!")
                            Exit Sub
                        End If
                    ElseIf Me._Stencil = Stencils.YYYYMMDD Then
                        If CInt(Me.Text.Substring(5, 2)) > 12 Then
                            Me.ShowErrMessage("Not more than 12!")
                            Exit Sub
                        End If
                    End If
                    Dim day As Integer, mon As Integer, yr As Integer
                    If Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Then
                        mon = CInt(Me.Text.Substring(0, 2))
                        day = CInt(Me.Text.Substring(3, 2))
                        yr = CInt(Me.Text.Substring(6))
                    ElseIf Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Then
                        mon = CInt(Me.Text.Substring(3, 2))
                        day = CInt(Me.Text.Substring(0, 2))
                        yr = CInt(Me.Text.Substring(6))
                    ElseIf Me._Stencil = Stencils.YYYYMMDD Then
                        mon = CInt(Me.Text.Substring(5, 2))
                        day = CInt(Me.Text.Substring(8, 2))
                        yr = CInt(Me.Text.Substring(0, 4))
                    End If
                    ' Same day rule as on leaving, including the typed year for February.
                    If Not Me.ValidMonthDay(mon, day, yr) Then
                        Me.ShowErrMessage("Make sure this month has that day: " + CStr(day) + "!")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Routes each key by layout family. An empty delimiter is replaced with a default on the first
    ''' key, so DelimiterChar set to "" still formats. Any exception from the formatters is
    ''' swallowed, leaving the key handled as far as the formatter had got.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        Try
            If Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY Or Me._Stencil = Stencils.YYYYMMDD Then
                If (Me.DelimitChar = "") Then Me.DelimitChar = "/"
                If Me._Stencil = Stencils.YYYYMMDD Then
                    Me.FormatDateYYYY(e)
                Else
                    Me.FormatDate(e)
                End If

            End If
            If Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMMSS12 Or Me._Stencil = Stencils.HHMMSS24 Then
                If (Me.DelimitChar = "") Then Me.DelimitChar = ":"
                Me.FormatTime(e)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shapes time input one key at a time. Digits and delimiters are shaped only with the caret at
    ''' the end of the text: the method works out which field the caret is in and how many digits it
    ''' holds, then pads, inserts delimiters or swallows the key through e.Handled. Keys left
    ''' unhandled are inserted by the text box as usual.
    ''' </summary>
    Private Sub FormatTime(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim dgtd As Integer, newPos As Integer
        Dim tL As Integer = Me.Text.Length
        ' Here lastDlmtr looks only left of the caret, and is -1 while typing the hours.
        Dim lastDlmtr As Integer = Me.Text.Substring(0, Me.SelectionStart).LastIndexOf(Me.DelimitChar)
        Me.DgtPos = Me.SelectionStart - Me.Text.Substring(0, Me.SelectionStart).LastIndexOf(Me.DelimitChar)
        Me.DelimitNumber = 0
        Dim sel As String = Microsoft.VisualBasic.Mid(Me.Text, 1, Me.SelectionStart)
        dgtd = 1
        newPos = 0
        ' Counts delimiters left of the caret: InStr gives a 1-based hit in the rest of sel and
        ' dgtd moves just past it, so "12:34:5" yields 2.
        While True
            newPos = InStr(Microsoft.VisualBasic.Mid(sel, dgtd), Me.DelimitChar)
            If newPos > 0 Then
                Me.DelimitNumber += 1
                dgtd = dgtd + newPos
            Else : Exit While
            End If
        End While

        ' Typing over a full selection starts afresh; letters leave the selection alone, so
        ' toggling AM/PM does not erase the time.
        If (Me.SelectedText = Me.Text) And Not Char.IsLetter(e.KeyChar) Then
            lastDlmtr = -1
            Me.DgtPos = 0
            Me.DelimitNumber = 0
            Me.Text = ""
            tL = 0
        End If

        If (Char.IsDigit(e.KeyChar) Or e.KeyChar.ToString = Me.DelimitChar Or e.KeyChar = vbBack) Then
            If e.KeyChar <> vbBack Then
                If Not (e.KeyChar.ToString = Me.DelimitChar) Then
                    ' A digit into a full box is dropped. In 12-hour layouts, when the caret sits
                    ' one digit into a field after the hours, it also flips AM/PM.
                    If tL >= Me.MaxLen And Not (Me.SelectedText = Me.Text) Then
                        If lastDlmtr > 1 And Me.DgtPos = 2 And (Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMMSS12) Then
                            CType(Me.Parent, DateTimeBox).AMPM.Text = CType(IIf(CType(Me.Parent, DateTimeBox).AMPM.Text = "AM", "PM", "AM"), String)
                        End If
                        e.Handled = True
                        Exit Sub
                    End If
                    ' Digits typed with the caret before the end get no shaping and are inserted
                    ' normally, subject to the length guard further down.
                    If Me.SelectionStart = tL Then
                        ' When a field already holds two digits, the delimiter is appended before
                        ' the new digit is handled, which then starts the next field. There are at
                        ' most two delimiters.
                        If Me.DgtPos = 3 And Me.DelimitNumber < 2 AndAlso e.KeyChar.ToString <> Me.DelimitChar Then
                            Me.DelimitNumber += 1
                            Me.AppendText(Me.DelimitChar)
                            Me.DgtPos = 1
                        End If
                        Me.tip.SetToolTip(Me, "")
                        Dim r1 As String
                        ' Shaping starts when the digit completes a field (DgtPos 2) or is a first
                        ' hour digit above 2. r1 is the field text plus the new digit: for "12:5"
                        ' and key 9 it is "59".
                        If Me.DgtPos = 2 Or (CInt(e.KeyChar.ToString) > 2 And Me.DelimitNumber = 0) Then
                            r1 = CType(IIf(lastDlmtr = -1, e.KeyChar.ToString, Me.Text.Substring(lastDlmtr + 1) + e.KeyChar.ToString), String)
                            If Me.DelimitNumber < 2 Then
                                If (Me.SelectionStart = tL) Then
                                    ' A lone first digit is padded: 7 in an empty 24-hour box
                                    ' becomes "07", and "07:" once the delimiter is added below.
                                    If Me.DgtPos = 1 Then Me.AppendText("0")
                                    Me.AppendText(e.KeyChar.ToString)
                                End If
                                If (lastDlmtr < 0 And Me.Text.Length < 3) Then
                                    ' An hour over the limit, or a first digit over 2 (24-hour) or
                                    ' 1 (12-hour), means the first digit alone is the hour and the
                                    ' second belongs to the minutes.
                                    If (CInt(Me.Text) > CInt(IIf((Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMM24), 24, 12)) Or CInt(Me.Text.Substring(0, 1)) > CInt(IIf((Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMM24), 2, 1))) And Me.Text.Length < 3 Then
                                        Dim r2 As String = Me.Text.Insert(0, "0")
                                        Dim rm As Boolean
                                        Try
                                            rm = (CInt(Me.Text.Substring(1, 1))) > 5
                                        Catch objError As Exception
                                            rm = False
                                        End Try
                                        ' rm says the second digit cannot start a minute (above
                                        ' 5), so it becomes a whole minute padded with 0. In
                                        ' 12-hour, "17" becomes "01:07" and "15" becomes "01:5";
                                        ' in 24-hour, "27" becomes "02:07" and "25" becomes
                                        ' "02:5". Layouts with seconds also get the next
                                        ' delimiter.
                                        If CInt(Me.Text) > CInt(IIf((Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMM24), 25, 15)) And rm Then
                                            Me.Text = r2.Insert(2, Me.DelimitChar + "0")
                                            Me.DelimitNumber += 1
                                            If (Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12) Then Me.AppendText(Me.DelimitChar)
                                        Else
                                            Me.Text = r2.Insert(2, Me.DelimitChar)
                                            Me.AppendText("")
                                        End If
                                        Me.DelimitNumber += 1
                                    Else
                                        Me.AppendText(Me.DelimitChar)
                                        Me.DelimitNumber += 1
                                    End If
                                    e.Handled = True
                                ElseIf Me.DelimitNumber = 1 Then
                                    ' Minutes over 59 are split the same way: a 0 goes before the
                                    ' first minute digit and the second moves on, so "12:6" plus 5
                                    ' becomes "12:06:5" with seconds. Otherwise a seconds layout
                                    ' simply gets its next delimiter, e.g. "12:3" plus 4 gives
                                    ' "12:34:".
                                    If CInt(r1) > 59 Then
                                        Dim r2 As String = Me.Text.Insert(3, "0")
                                        If Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12 Then
                                            Me.Text = r2.Insert(5, Me.DelimitChar)
                                        ElseIf Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMM12 Then
                                            Me.Text = r2.Insert(5, "")
                                        End If
                                        Me.AppendText("")
                                    ElseIf Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12 Then
                                        Me.AppendText(Me.DelimitChar)
                                    End If
                                    Me.DelimitNumber += 1
                                    e.Handled = True
                                End If
                            End If
                        ElseIf Me.DgtPos = 1 And CInt(e.KeyChar.ToString) > 5 And Me.DelimitNumber < 3 Then
                            If Me.DgtPos = 1 Then Me.AppendText("0")
                            Me.AppendText(e.KeyChar.ToString)
                            If (Me.DelimitNumber < 2 And (Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12)) Or _
                            (Me.DelimitNumber < 1 And (Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMM12)) Then
                                Me.AppendText(Me.DelimitChar)
                            End If
                            Me.DelimitNumber += 1
                            e.Handled = True
                        ElseIf Me.DelimitNumber = 2 And (Me._Stencil = Stencils.HHMM24 Or Me._Stencil = Stencils.HHMM12) Then
                            e.Handled = True
                        ElseIf Me.DgtPos > 2 Then
                            e.Handled = True
                        End If
                    End If
                Else
                    Dim r As String = CType(IIf(lastDlmtr = -1, Me.Text.Substring(lastDlmtr + 1), Me.Text), String)

                    ' DgtPos = 2 means the current field holds one digit. A delimiter typed there,
                    ' before the last field, pads it with "0" and then adds the delimiter. In an
                    ' empty field it is dropped.
                    If Me.DgtPos = 2 And Me.DelimitNumber < CInt(IIf(Me._Stencil = Stencils.HHMMSS24 Or Me._Stencil = Stencils.HHMMSS12, 2, 1)) Then
                        ' Example: "12:5" followed by the delimiter in a seconds layout becomes
                        ' "12:05:".
                        Me.Text = r.Insert(lastDlmtr + 1, "0")
                        Me.AppendText(Me.DelimitChar)
                        Me.DelimitNumber += 1
                        e.Handled = True
                    ElseIf Me.DgtPos = 1 Then
                        e.Handled = True
                    End If
                End If
                ' Whatever path ran, no key is accepted with the caret at or past MaxLen.
                If Me.SelectionStart >= Me.MaxLen Then e.Handled = True
            Else
                ' Backspace is always let through; DgtPos and DelimitNumber are adjusted for the
                ' character about to go, though the next key press recounts both from the text.
                e.Handled = False
                If Me.Text.Length - lastDlmtr = 1 Then
                    Me.DelimitNumber -= 1
                    If lastDlmtr > -1 Then
                        Me.DgtPos = 2
                    Else : Me.DgtPos -= 1
                    End If
                Else
                    If lastDlmtr > -1 Then
                        Me.DgtPos = Me.Text.Length - lastDlmtr - 1
                    Else
                        Me.DgtPos = Me.Text.Length - 1
                    End If
                End If
            End If
        Else
            ' In 12-hour layouts every other key, letters included, flips AM/PM instead of being
            ' typed; in 24-hour layouts it is refused with a tooltip.
            If Not (Char.IsDigit(e.KeyChar)) And (Me._Stencil = Stencils.HHMM12 Or Me._Stencil = Stencils.HHMMSS12) Then
                CType(Me.Parent, DateTimeBox).AMPM.Text = CType(IIf(CType(Me.Parent, DateTimeBox).AMPM.Text = "AM", "PM", "AM"), String)
                e.Handled = True
                Exit Sub
            End If
            e.Handled = True
            Me.ShowErrMessage("Please enter numbers and '" + Me.DelimitChar + "' only")
        End If
    End Sub
    ''' <summary>
    ''' Shapes year-first input: the four year digits are typed normally, then month and day are
    ''' padded, delimited and split like the other formatters. A delimiter typed inside a short year
    ''' expands it to four digits. Backspace passes straight through with no counter updates.
    ''' </summary>
    Private Sub FormatDateYYYY(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim dgtd As Integer, newPos As Integer
        Dim tL As Integer = Me.Text.Length
        Dim lastDlmtr As Integer = Me.Text.LastIndexOf(Me.DelimitChar)
        Me.DgtPos = Me.SelectionStart - Microsoft.VisualBasic.Mid(Me.Text, 1, Me.SelectionStart).LastIndexOf(Me.DelimitChar)
        Me.DelimitNumber = 0

        Dim sel As String = Microsoft.VisualBasic.Mid(Me.Text, 1, Me.SelectionStart)
        dgtd = 1
        newPos = 0
        While True
            newPos = InStr(Microsoft.VisualBasic.Mid(sel, dgtd), Me.DelimitChar)
            If newPos > 0 Then
                Me.DelimitNumber += 1
                dgtd = dgtd + newPos
            Else : Exit While
            End If
        End While

        ' Typing over a full selection starts afresh for any key.
        If (Me.SelectedText = Me.Text) Then
            lastDlmtr = -1
            Me.DgtPos = 0
            Me.DelimitNumber = 0
            Me.Text = ""
            tL = 0
        End If
        If (Char.IsDigit(e.KeyChar) Or e.KeyChar.ToString = Me.DelimitChar Or e.KeyChar = vbBack) Then
            If e.KeyChar <> vbBack Then
                If tL >= Me.MaxLen And Not (Me.SelectedText = Me.Text) Then
                    e.Handled = True
                Else
                    If (Me.SelectionStart = tL) Then
                        If e.KeyChar.ToString <> Me.DelimitChar Then
                            ' After four year digits or two month digits the delimiter is added
                            ' before the new digit. DgtPos is not reset, so 0 or 1 is then
                            ' inserted as typed ("2024" plus 1 gives "2024/1"), while a higher
                            ' digit is padded through the branch below ("2024" plus 3 gives
                            ' "2024/03/").
                            If (Me.DgtPos = 5 And Me.DelimitNumber < 1 Or Me.DgtPos = 3 And Me.DelimitNumber = 1) AndAlso e.KeyChar.ToString <> Me.DelimitChar Then
                                Me.DelimitNumber += 1
                                Me.AppendText(Me.DelimitChar)
                            End If
                            Me.tip.SetToolTip(Me, "")
                            Dim r1 As String
                            ' A month or day digit is shaped when it completes its field or, as a
                            ' first digit, is above 1; r1 is the field text plus the new digit.
                            If (Me.DgtPos = 2 Or CInt(e.KeyChar.ToString) > 1) And (Me.DelimitNumber = 1 Or Me.DelimitNumber = 2) Then
                                r1 = CType(IIf(lastDlmtr = -1, e.KeyChar.ToString, Me.Text.Substring(lastDlmtr + 1) + e.KeyChar.ToString), String)
                                If (Me.DgtPos = 1 Or Me.DgtPos = 5) And Me.DelimitNumber < 2 Then
                                    Me.AppendText("0")
                                    Me.AppendText(e.KeyChar.ToString)
                                ElseIf Me.DgtPos < 3 Then
                                    Me.AppendText(e.KeyChar.ToString)
                                End If
                                ' Month field. A value above 12 keeps its first digit as month 0x
                                ' and carries the second into the day, padded when above 3:
                                ' "2024/1" plus 3 gives "2024/01/3", plus 5 gives "2024/01/05".
                                If lastDlmtr < 0 Or lastDlmtr = 4 Then
                                    If CInt(r1) > 12 Then
                                        Dim r2 As String = Me.Text.Insert(5, "0")
                                        If CInt(r1.Substring(1, 1)) > 3 Then
                                            Me.Text = r2.Insert(7, Me.DelimitChar + "0")
                                            Me.DelimitNumber += 1
                                            Me.AppendText("")
                                        Else
                                            Me.Text = r2.Insert(7, Me.DelimitChar)
                                            Me.DelimitNumber += 1
                                            Me.AppendText("")
                                        End If
                                    Else
                                        Me.AppendText(Me.DelimitChar)
                                        Me.DelimitNumber += 1
                                    End If
                                    e.Handled = True
                                ElseIf Me.DelimitNumber = 2 Then
                                    'day
                                    If CInt(Microsoft.VisualBasic.Mid(r1, 1, 1)) > 3 Then
                                        Dim r2 As String = Me.Text.Insert(8, "0")
                                        Me.Text = r2.Insert(8, "")
                                        Me.DelimitNumber += 1
                                    End If
                                    If Not Me.ValidMonthDay(CInt(Replace(Me.Text.Substring(5, 2), Me.DelimitChar, "")), CInt(r1)) Then
                                        Me.ShowErrMessage("Make sure this month has that day")
                                    ElseIf Me.DgtPos = 2 Then
                                        Me.DelimitNumber += 1
                                    End If
                                    e.Handled = True
                                Else
                                    Me.AppendText(Me.DelimitChar)
                                    Me.DelimitNumber += 1
                                    e.Handled = True
                                End If
                            ElseIf Me.DgtPos = 1 And CInt(e.KeyChar.ToString) > 1 And (Me.DelimitNumber = 1 Or Me.DelimitNumber = 2) Then
                                If Me.DgtPos = 1 Then Me.AppendText("0")
                                Me.AppendText(e.KeyChar.ToString)
                                If Me.DelimitNumber < 2 Then
                                    Me.AppendText(Me.DelimitChar)
                                    Me.DelimitNumber += 1
                                End If
                                e.Handled = True
                            ElseIf Me.DgtPos > 2 And Me.DelimitNumber = 3 Then
                                e.Handled = True
                            ElseIf Me.DgtPos = 1 And Me.DelimitNumber = 3 Then
                                If CInt(e.KeyChar.ToString) > 3 Then
                                    Me.AppendText("0")
                                    Me.AppendText(e.KeyChar.ToString)
                                    e.Handled = True
                                End If
                            End If
                        ElseIf Me.DelimitNumber = 0 And Me.DgtPos > 1 And Me.DgtPos < 5 Then
                            Dim r As String = CType(IIf(lastDlmtr = -1, Me.Text.Substring(lastDlmtr + 1), Me.Text), String)
                            If Me.DgtPos = 2 Then
                                Me.Text = r.Insert(lastDlmtr + 1, "200")
                            ElseIf Me.DgtPos = 3 Then
                                Me.Text = r.Insert(lastDlmtr + 1, CType(IIf(CInt(r) > 29, "19", "20"), String))
                            ElseIf Me.DgtPos = 4 Then
                                Me.Text = r.Insert(lastDlmtr + 1, CType(IIf(CInt(r) > 300, "1", "2"), String))
                            End If
                            Me.AppendText(Me.DelimitChar)
                            Me.DelimitNumber += 1
                            e.Handled = True
                        End If
                    End If
                    If Me.SelectionStart >= Me.MaxLen Then e.Handled = True
                End If
            End If
        Else
            e.Handled = True
            Me.ShowErrMessage("Please enter numbers and '" + Me.DelimitChar + "' only")
        End If
    End Sub
    ''' <summary>
    ''' Shapes day/month and month/day input with two- or four-digit years. Month and day fields are
    ''' padded and delimited as typed, over-large values are split between fields, and each
    ''' completed second field is checked with ValidMonthDay; the year field is only limited in
    ''' length. Which field holds the month depends on the layout, so most branches test the stencil
    ''' as well as the caret position.
    ''' </summary>
    Private Sub FormatDate(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim dgtd As Integer, newPos As Integer
        Dim tL As Integer = Me.Text.Length
        Dim lastDlmtr As Integer = Me.Text.LastIndexOf(Me.DelimitChar)
        Me.DgtPos = Me.SelectionStart - Microsoft.VisualBasic.Mid(Me.Text, 1, Me.SelectionStart).LastIndexOf(Me.DelimitChar)
        Me.DelimitNumber = 0

        Dim sel As String = Microsoft.VisualBasic.Mid(Me.Text, 1, Me.SelectionStart)
        dgtd = 1
        newPos = 0
        While True
            newPos = InStr(Microsoft.VisualBasic.Mid(sel, dgtd), Me.DelimitChar)
            If newPos > 0 Then
                Me.DelimitNumber += 1
                dgtd = dgtd + newPos
            Else : Exit While
            End If
        End While

        If (Me.SelectedText = Me.Text) Then
            lastDlmtr = -1
            Me.DgtPos = 0
            Me.DelimitNumber = 0
            Me.Text = ""
            tL = 0
        End If

        If (Char.IsDigit(e.KeyChar) Or e.KeyChar.ToString = Me.DelimitChar Or e.KeyChar = vbBack) Then
            If e.KeyChar <> vbBack Then
                If tL >= Me.MaxLen And Not (Me.SelectedText = Me.Text) Then
                    e.Handled = True
                Else
                    If (Me.SelectionStart = tL) Then
                        If e.KeyChar.ToString <> Me.DelimitChar Then
                            ' A full first or second field gets its delimiter before the new
                            ' digit, and DgtPos is reset to 1 so the digit is then shaped as the
                            ' first of the next field.
                            If Me.DgtPos = 3 And Me.DelimitNumber < 2 AndAlso e.KeyChar.ToString <> Me.DelimitChar Then
                                Me.DelimitNumber += 1
                                Me.AppendText(Me.DelimitChar)
                                Me.DgtPos = 1
                            End If
                            Me.tip.SetToolTip(Me, "")
                            Dim r1 As String
                            ' And binds tighter than Or: this runs when the digit completes a
                            ' field, or when it is a first month digit above 1 in month-first
                            ' layouts, so 2 in an empty box gives "02/".
                            If Me.DgtPos = 2 Or CInt(e.KeyChar.ToString) > 1 And Me.DelimitNumber = 0 And (Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY) Then
                                r1 = CType(IIf(lastDlmtr = -1, e.KeyChar.ToString, Me.Text.Substring(lastDlmtr + 1) + e.KeyChar.ToString), String)
                                If Me.DelimitNumber < 2 Then
                                    If (Me.DgtPos = 1) Then Me.AppendText("0")
                                    Me.AppendText(e.KeyChar.ToString)
                                    If (lastDlmtr < 0 And Me.Text.Length < 3) Then
                                        If (Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY) Then
                                            ' Month-first: "1" plus 3 is over 12, so it becomes
                                            ' "01/3"; "1" plus 5 also moves the 5 into the day and
                                            ' completes it as "01/05/", since rm says a day cannot
                                            ' start with it.
                                            If CInt(Me.Text) > 12 Or CInt(Me.Text.Substring(0, 1)) > 1 Then
                                                Dim r2 As String = Me.Text.Insert(0, "0")
                                                Dim rm As Boolean
                                                Try
                                                    rm = (CInt(Me.Text.Substring(1, 1))) > 3
                                                Catch objError As Exception
                                                    rm = False
                                                End Try
                                                If CInt(Me.Text) > 13 And rm Then
                                                    Me.Text = r2.Insert(2, Me.DelimitChar + "0")
                                                    Me.DelimitNumber += 1
                                                    Me.AppendText(Me.DelimitChar)
                                                Else
                                                    Me.Text = r2.Insert(2, Me.DelimitChar)
                                                    Me.AppendText("")
                                                End If
                                                Me.DelimitNumber += 1
                                            Else
                                                Me.AppendText(Me.DelimitChar)
                                                Me.DelimitNumber += 1
                                            End If
                                        ElseIf Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Then
                                            ' Day-first: a value above 31 keeps its first digit as
                                            ' the day, so "3" plus 5 gives "03/5".
                                            If CInt(Me.Text) > 31 Or CInt(Me.Text.Substring(0, 1)) > 3 Then
                                                Dim r2 As String = Me.Text.Insert(0, "0")
                                                Me.Text = r2.Insert(2, Me.DelimitChar)
                                                Me.AppendText("")
                                                Me.DelimitNumber += 1
                                            Else
                                                Me.AppendText(Me.DelimitChar)
                                                Me.DelimitNumber += 1
                                            End If
                                        End If
                                        e.Handled = True
                                    ElseIf Me.DelimitNumber = 1 Then
                                        If (Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY) Then
                                            ' Month-first second field: the day is checked against
                                            ' the month before the delimiter is added; an
                                            ' impossible pair such as "02/30" stays with a tooltip
                                            ' and no delimiter. No year is passed, so February
                                            ' uses the current year.
                                            If Not Me.ValidMonthDay(CInt(Me.Text.Substring(0, lastDlmtr)), CInt(r1)) Then
                                                Me.ShowErrMessage("Make sure this month has that day")
                                            Else
                                                Me.AppendText(Me.DelimitChar)
                                                Me.DelimitNumber += 1
                                            End If
                                        ElseIf Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY Then
                                            ' Day-first second field is the month: over 12 keeps
                                            ' its first digit and carries the second into the
                                            ' year, "03/1" plus 4 giving "03/01/4"; otherwise the
                                            ' day is checked against the month.
                                            If CInt(r1) > 12 Then
                                                Dim r2 As String = Me.Text.Insert(3, "0")
                                                Me.Text = r2.Insert(5, Me.DelimitChar)
                                                Me.AppendText("")
                                                Me.DelimitNumber += 1
                                            ElseIf Not Me.ValidMonthDay(CInt(r1), CInt(Me.Text.Substring(0, lastDlmtr))) Then
                                                Me.ShowErrMessage("Make sure this month has that day")
                                            Else
                                                Me.AppendText(Me.DelimitChar)
                                                Me.DelimitNumber += 1
                                            End If
                                        End If
                                        e.Handled = True
                                    End If
                                End If
                            ElseIf Me.DgtPos = 1 And CInt(e.KeyChar.ToString) > 3 And Me.DelimitNumber < 2 And (Me._Stencil = Stencils.MMDDYY Or Me._Stencil = Stencils.MMDDYYYY) Then
                                If Me.DgtPos = 1 Then Me.AppendText("0")
                                Me.AppendText(e.KeyChar.ToString)
                                Me.AppendText(Me.DelimitChar)
                                Me.DelimitNumber += 1
                                e.Handled = True
                            ElseIf Me.DgtPos = 1 And CInt(e.KeyChar.ToString) > 3 And Me.DelimitNumber < 1 And (Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY) Then
                                If Me.DgtPos = 1 Then Me.AppendText("0")
                                Me.AppendText(e.KeyChar.ToString)
                                Me.AppendText(Me.DelimitChar)
                                Me.DelimitNumber += 1
                                e.Handled = True
                            ElseIf Me.DgtPos = 1 And CInt(e.KeyChar.ToString) > 1 And Me.DelimitNumber = 1 And (Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.DDMMYYYY) Then
                                If Me.DgtPos = 1 Then Me.AppendText("0")
                                Me.AppendText(e.KeyChar.ToString)
                                Me.AppendText(Me.DelimitChar)
                                Me.DelimitNumber += 1
                                e.Handled = True
                            ElseIf Me._Stencil = Stencils.DDMMYYYY Or Me._Stencil = Stencils.MMDDYYYY Then
                                ' In a four-digit year a first digit above 2 gets a warning
                                ' tooltip but is still inserted; a fifth year digit is refused.
                                If Me.DgtPos = 1 And Me.DelimitNumber = 2 And CInt(e.KeyChar.ToString) > 2 Then Me.ShowErrMessage("Years start with 1 or 2")
                                If Me.DgtPos > 4 Then e.Handled = True
                            ElseIf (Me._Stencil = Stencils.DDMMYY Or Me._Stencil = Stencils.MMDDYY) AndAlso Me.DgtPos > 2 Then
                                e.Handled = True
                            End If
                        Else
                            Dim r As String = CType(IIf(lastDlmtr = -1, Me.Text.Substring(lastDlmtr + 1), Me.Text), String)
                            ' A delimiter pads a one-digit day or month field and is dropped in an
                            ' empty field.
                            If Me.DgtPos = 2 And Me.DelimitNumber < 2 Then
                                ' Example: "12/5" plus the delimiter gives "12/05/".
                                Me.Text = r.Insert(lastDlmtr + 1, "0")
                                Me.AppendText(Me.DelimitChar)
                                Me.DelimitNumber += 1
                                e.Handled = True
                            ElseIf Me.DgtPos = 1 Then
                                e.Handled = True
                            End If
                        End If
                    End If
                    If Me.SelectionStart >= Me.MaxLen Then e.Handled = True
                End If
            Else
                ' Backspace is handled as in FormatTime.
                e.Handled = False
                If Me.Text.Length - lastDlmtr = 1 Then
                    Me.DelimitNumber -= 1
                    If lastDlmtr > -1 Then
                        Me.DgtPos = 2
                    Else : Me.DgtPos -= 1
                    End If
                Else
                    If lastDlmtr > -1 Then
                        Me.DgtPos = Me.Text.Length - lastDlmtr - 1
                    Else
                        Me.DgtPos = Me.Text.Length - 1
                    End If
                End If
            End If
        Else
            e.Handled = True
            Me.ShowErrMessage("Please enter numbers and '" + Me.DelimitChar + "' only")
        End If
    End Sub
    ''' <summary>
    ''' Decides whether day exists in month, with February depending on the year. Day 0 and months
    ''' outside 1 to 12 are invalid; the optional year defaults to -1.
    ''' </summary>
    Private Function ValidMonthDay(ByVal mon As Integer, ByVal day As Integer, Optional ByVal yr As Integer = -1) As Boolean
        Try
            If day = 0 Then
                Return False
            ElseIf mon = 1 Or mon = 3 Or mon = 5 Or mon = 7 Or mon = 8 Or mon = 10 Or mon = 12 Then
                If day > 31 Then Return False
            ElseIf mon = 2 Then
                ' Years below 100 are expanded: -1 (no year given) means the current year, 30 to
                ' 99 become 19xx and 0 to 29 become 20xx, e.g. 5 becomes 2005 through the "00"
                ' format.
                If yr < 100 Then
                    If yr = -1 Then
                        yr = Date.Now.Year
                    Else
                        yr = CInt(IIf(yr > 29, "19", "20") + yr.ToString("00"))
                    End If
                End If
                ' Leap rule: divisible by 4 and not by 100, or divisible by 400. yr / 4 is a
                ' Double and CInt rounds it, so the difference is zero only when the division is
                ' exact; 2000 gives 29 days, 1900 gives 28.
                Dim februaryDays As Integer = CInt(IIf(CInt(yr / 4) - yr / 4 = 0 And (CInt(yr / 100) - yr / 100 <> 0 Or CInt(yr / 400) - yr / 400 = 0), 29, 28))
                If day > februaryDays Then Return False
            ElseIf mon = 4 Or mon = 6 Or mon = 9 Or mon = 11 Then
                If day > 30 Then Return False
            Else
                Return False
            End If
            Return True
        Catch objError As Exception
            ' Any exception counts as a valid date.
            Return True
        End Try
    End Function
    Private Sub ShowErrMessage(ByVal msg As String)
        Me.tip.SetToolTip(Me, msg)
        ' Moves the mouse pointer onto the control, one pixel in from the left edge and halfway
        ' down, where the tooltip shows on hover.
        System.Windows.Forms.Cursor.Position = Me.PointToScreen(New System.Drawing.Point(1, CInt(Me.Height / 2)))
    End Sub
End Class
