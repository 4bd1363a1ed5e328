' Button that stores the WParam of each key message it processes in PreProcessKey, then hands the
' message to the base button.
Option Strict On

Public Class RSButton
    Inherits System.Windows.Forms.Button

    ''' <summary>
    ''' Contains the pre-process key code
    ''' </summary>
    Public PreProcessKey As Integer = 0

    Protected Overrides Function ProcessKeyMessage(ByRef m As Message) As Boolean
        ' Saved before the base call, so the field is set whether or not the base handles the key.
        PreProcessKey = m.WParam.ToInt32
        Return MyBase.ProcessKeyMessage(m)
    End Function
End Class
