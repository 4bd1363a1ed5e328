''' <summary>
''' The date picker that DataGridDateTimePicker places over a grid cell while it is edited.
''' </summary>
Public Class RSDateTimePicker
    Inherits System.Windows.Forms.DateTimePicker
End Class
