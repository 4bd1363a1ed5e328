Public Class DataGridComboBoxColumn

    ''' <summary>
    ''' Groups a DataColumn's type name (without "System.") into the code that the columns' Edit
    ''' turns into a default value for a new row: below 2 text, 2 date, 3 number, 5 Boolean, and
    ''' above 5 any other type.
    ''' </summary>
    Public Shared Function ColumnDataType(ByVal TypeName As String) As Integer
        Select Case TypeName
            Case "String"
                Return 0
            Case "Char"
                Return 1
            Case "DateTime"
                Return 2
            Case "Byte", "SByte", "Int16", "Int32", "Int64", "UInt16", "UInt32", "UInt64", "Single", "Double", "Decimal"
                Return 3
            Case "Boolean"
                Return 5
            Case Else
                Return 6
        End Select
    End Function

End Class
