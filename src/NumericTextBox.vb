''' <summary>
''' Restricts a borderless text box to numeric input and checks its value against optional limits; a
''' zero MinValue, MaxValue or DecimalLength means that limit is not applied. OnKeyPress filters
''' each character before it lands and saves prevText. TextChanged, which also reruns on every key
''' release, reports values under the minimum and rolls values over the maximum back to prevText.
''' OnLostFocus restores the text captured in OnGotFocus when the value is out of range, or trims
''' surplus decimals. Messages appear in a tooltip, and every text change clears the public
''' forNavigation flag.
''' </summary>
Public Class NumericTextBox
	Public forNavigation As Boolean = False
	Private DelimitChar As String = "."
	Private Intgr As Boolean = False
	Private Positive As Boolean = False
	Private DefVal As Double = 0
	Private MaxVal As Double = 0
	Private MinVal As Double = 0
	Private DecLen As Integer = 0
	Private prevText As String = ""
	Private startText As String = ""

	Public Property DelimiterChar() As String
		Get
			Return DelimitChar
		End Get
		Set(ByVal Value As String)
			DelimitChar = Value
		End Set
	End Property
	Public Property IntegerOnly() As Boolean
		Get
			Return Intgr
		End Get
		Set(ByVal Value As Boolean)
			Intgr = Value
		End Set
	End Property
	Public Property PositiveOnly() As Boolean
		Get
			Return Positive
		End Get
		Set(ByVal Value As Boolean)
			Positive = Value
		End Set
	End Property
	Public Property DefaultValue() As Double
		Get
			Return DefVal
		End Get
		Set(ByVal Value As Double)
			DefVal = Value
		End Set
	End Property
	Public Property MaxValue() As Double
		Get
			Return MaxVal
		End Get
		Set(ByVal Value As Double)
			MaxVal = Value
		End Set
	End Property
	Public Property MinValue() As Double
		Get
			Return MinVal
		End Get
		Set(ByVal Value As Double)
			MinVal = Value
		End Set
	End Property
	Public Property DecimalLength() As Integer
		Get
			Return DecLen
		End Get
		Set(ByVal Value As Integer)
			DecLen = Value
		End Set
	End Property

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' Only the value present at construction is cut to one character; the DelimiterChar setter
		' stores a string of any length.
		If Len(DelimitChar) > 1 Then DelimitChar = Mid(DelimitChar, 1, 1)
		MyBase.BorderStyle = BorderStyle.None
	End Sub

	Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
		MyBase.OnGotFocus(e)
		' Saved copy that OnLostFocus restores when the value left in the box is below MinValue or
		' above MaxValue.
		startText = Text
	End Sub

	Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
		MyBase.OnLostFocus(e)
		Try
			If MinVal <> 0 Then
				' The text is converted after the delimiter is swapped for a dot. Text that does
				' not convert, such as an empty box, throws, and the catch keeps it unchanged.
				If CType(IIf(DelimitChar = ".", Text, Replace(Text, DelimitChar, ".")), Double) < MinVal Then
					Text = startText
					Exit Sub
				End If
			End If
			If MaxVal <> 0 Then
				If CType(IIf(DelimitChar = ".", Text, Replace(Text, DelimitChar, ".")), Double) > MaxVal Then
					Text = startText
					Exit Sub
				End If
			End If
			If DecimalLength <> 0 Then
				Dim pos As Integer = InStr(Text, DelimitChar)
				If pos > 0 = True Then
					' InStr is 1-based. For "3.14159" with two decimals, pos is 2 and 7 - 2 = 5
					' exceeds 2, so Substring(0, 4) leaves "3.14".
					If Text.Length - pos > DecimalLength = True Then
						Text = Text.Substring(0, pos + DecimalLength)
						Exit Sub
					End If
				End If

			End If
		Catch exc As Exception
		End Try
	End Sub
	Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
		MyBase.OnKeyUp(e)
		' Reruns the limit checks after each key release, even one that changed no text.
		NumericTextBox_TextChanged(Me, e)
	End Sub
	Private Sub NumericTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
		Try
			If MinVal <> 0 Then
				' The minimum is only reported, not enforced. It is checked only once the text is
				' as long as CStr(MinVal), so typing "5" towards a minimum of 100 is not flagged.
				If CType(IIf(DelimitChar = ".", Text, Replace(Text, DelimitChar, ".")), Double) < MinVal And Len(Text) >= Len(CStr(MinVal)) Then
					ShowErrMessage("Min value is " & CStr(MinVal))
				End If
			End If
			If MaxVal <> 0 Then
				If CType(IIf(DelimitChar = ".", Text, Replace(Text, DelimitChar, ".")), Double) > MaxVal Then
					' prevText is the text before the last accepted key, so the key that crossed
					' the maximum is undone.
					Text = prevText
					ShowErrMessage("Max value is " & CStr(MaxVal))
				End If
			End If
		Catch exc As Exception
		End Try
		forNavigation = False
	End Sub

	Private Sub NumericTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
		tip.SetToolTip(Me, "")
	End Sub

	Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
		MyBase.OnKeyPress(e)
		Try
			tip.SetToolTip(Me, "")
			' Backspace passes before any check, so a refused value can always be shortened.
			If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Back) Then
				e.Handled = False
				Exit Sub
			End If
			If DelimitChar = "" Then DelimitChar = "."
			Dim decLen As Integer = 0
			Dim pos As Integer = -1
			Try
				' decLen counts the characters after the last delimiter left of the caret. For
				' "12.34" with the caret at 5, it is 5 - 2 - 1 = 2; with no such delimiter, it is
				' the full length. pos is the 1-based position of the delimiter, or 0 if there is
				' none.
				decLen = TextLength - Mid(Text, 1, SelectionStart).LastIndexOf(DelimitChar) - 1
				pos = InStr(Text, DelimitChar)
			Catch exc As Exception
				decLen = -1 : pos = 0
			End Try
			If Intgr = True And e.KeyChar = DelimitChar Then
				e.Handled = True : ShowErrMessage("Please enter an integer value only")
				Exit Sub
			ElseIf Positive = True And e.KeyChar = "-"c Then
				e.Handled = True : ShowErrMessage("Please enter a positive value only")
				Exit Sub
			End If
			' Saved before the key applies, and only when a limit exists, so TextChanged has a
			' value to roll back to.
			If MinVal <> 0 Or MaxVal <> 0 Then prevText = Text
			If e.KeyChar <> DelimitChar Then
				If DecimalLength <> 0 = True And pos > 0 = True Then
					' Extra decimals are refused only when the caret is after the delimiter.
					If decLen >= DecimalLength = True And SelectionStart >= pos = True Then
						e.Handled = True : ShowErrMessage("Please enter " & CStr(DecimalLength) & " digits after dot only")
						Exit Sub
					End If
				End If
				' cr is true unless the text already starts with a minus, so at most one leading
				' sign can be typed.
				Dim cr As Boolean = False
				Try
					If Text = "" Then
						cr = True
					ElseIf Text <> "" And Text.Substring(0, 1) <> "-" Then
						cr = True
					Else
						cr = False
					End If
				Catch exc As Exception
					cr = True
				End Try
				' And binds tighter than Or. A digit is accepted anywhere, and a minus only with
				' the caret at position 0 and cr true.
				If Char.IsDigit(e.KeyChar) = True Or e.KeyChar = "-"c And SelectionStart = 0 And cr = True = True Then
					e.Handled = False
				Else
					e.Handled = True
					ShowErrMessage("Please enter numbers and '" & DelimitChar & "' only")
				End If
			Else
				' A delimiter is accepted only when none exists yet. With a decimal limit, it is
				' also refused if more than DecimalLength characters would follow it: for "12345"
				' with a limit of 2, position 2 is refused (5 - 2 = 3) and position 3 is accepted.
				If InStr(Text, DelimitChar) = 0 Then
					If DecimalLength <> 0 Then
						If TextLength - SelectionStart > DecimalLength Then
							e.Handled = True : ShowErrMessage("Please enter " & CStr(DecimalLength) & " digits after dot only")
							Exit Sub
						End If
					End If
					e.Handled = False
				Else
					e.Handled = True
				End If
			End If
		Catch exc As Exception
		End Try
	End Sub

	Private Sub ShowErrMessage(ByVal msg As String)
		tip.SetToolTip(Me, msg)
		' Places the mouse pointer just inside the box's left edge, halfway down, converted to
		' screen coordinates, so it rests over the control that carries the message.
		System.Windows.Forms.Cursor.Position = PointToScreen(New Point(1, CInt(Me.Height / 2)))
	End Sub

End Class
