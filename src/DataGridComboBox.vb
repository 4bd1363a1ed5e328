' A ComboBox subclass, meant to sit inside a DataGrid, that autocompletes typed text against its
' bound DataTable and opens a modal frmDG popup to pick a row when Insert is pressed. The Enter
' handler captures the DataSource table into Tbl. The TextChanged search and the popup both read
' Tbl, so Enter must have run before either one works. The public DictionaryGrid* fields style
' each new popup. After the popup closes, changed rows can be stamped with key values from the
' grid's current master row, and the box text is set from the row the popup returns.
Option Strict On
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing
Imports Microsoft.Win32
Public Class DataGridComboBox
    Inherits ComboBox

    ''' <summary>
    ''' When False, TextChanged returns at once and the typed text is left as it is.
    ''' </summary>
    Public SearchInList As Boolean = True
    ''' <summary>
    ''' When True, prefixes are compared exactly. Otherwise both sides are upper-cased with UCase
    ''' before they are compared.
    ''' </summary>
    Public CaseSensitiveSearch As Boolean = False

    Public CallDictionary As Boolean = True
    ''' <summary>
    ''' Passed to the popup. When it is 0, the popup width is also set to the box width plus 15
    ''' pixels.
    ''' </summary>
    Public allDictionaryColumns As Integer = 0
    ''' <summary>
    ''' Paired by index: after a dictionary edit, column ChildFields(i) of each row of Tbl receives
    ''' the master row's MasterFields(i). Entries are read from index 0 up to the first empty one,
    ''' and only up to index 255. An unset array holds Nothing, which equals "" in a VB string
    ''' comparison, so in that case the copy is skipped.
    ''' </summary>
    Public ChildFields(256), MasterFields(256) As String


    'Properties to edit form properties	
    Public DictionaryDataGridForm As frmDG
    ''' <summary>
    ''' Each DictionaryGrid* value is copied onto the matching DG* property of a fresh frmDG every
    ''' time the popup opens, so a change takes effect on the next open.
    ''' </summary>
    Public DictionaryGridColumns As GridColumnStylesCollection
    Public DictionaryGridWidth As Integer=0
    Public DictionaryGridHeight As Integer=0
    Public DictionaryGridBackgroundColor As Color = Color.Lavender
    Public DictionaryGridForeColor As Color = Color.White
    Public DictionaryGridCaptionVisible As Boolean = False
    Public DictionaryGridCaptionText As String = ""
    Public DictionaryGridCaptionBackColor As Color = Color.Empty
    Public DictionaryGridCaptionFont As Font = Nothing
    Public DictionaryGridCaptionForeColor As Color = Color.Empty
    Public DictionaryGridAllowSorting As Boolean = True
    Public DictionaryGridBorderStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.None
    Public DictionaryGridColumnHeadersVisible As Boolean = True
    Public DictionaryGridRowHeadersVisible As Boolean = True
    Public DictionaryGridGridLineStyle As System.Windows.Forms.DataGridLineStyle = System.Windows.Forms.DataGridLineStyle.None
    Public DictionaryGridHeaderFont As Font = Nothing
    Public DictionaryGridFont As Font = Nothing
    Public DictionaryGridEnabled As Boolean = True
    Public DictionaryGridReadOnly As Boolean = False
    Public DictionaryGridSelectionBackColor As Color = Color.Empty
    Public DictionaryGridSelectionForeColor As Color = Color.Empty
    Public DictionaryGridParentRowsBackColor As Color = Color.Lavender
    Public DictionaryGridParentRowsForeColor As Color = Color.SlateBlue
    Public DictionaryGridRowsBackColor As Color = Color.White
    Public DictionaryGridRowsForeColor As Color = Color.DarkSlateBlue
    Public DictionaryGridGridLineColor As Color = Color.MediumSlateBlue
    Public DictionaryGridColumnsHeaderBackColor As Color = Color.Lavender
    Public DictionaryGridColumnsHeaderForeColor As Color = Color.MediumSlateBlue
    Public DictionaryGridAlternatingBackColor As Color = Color.LightGray
    Public DictionaryGridRowHeaderWidth As Integer = 10

    Private MeSearchInList As Boolean = True
    Private MeText As String
    Private MeValue As Object
    ''' <summary>
    ''' The box's DataSource table, taken once on the first Enter and never refreshed, so a later
    ''' DataSource change is not seen here.
    ''' </summary>
    Private Tbl As DataTable
    Private MainTbl As DataTable
    Private RestTbl As DataTable
    Private TblActivated As Boolean = false
    Private Sub DataGridComboBox_Enter(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles MyBase.Enter
        Dim cmb As ComboBox = CType(sender, ComboBox)
        ' TblActivated makes the DataSource capture happen only on the first Enter.
        If Not TblActivated Then
            TblActivated = True
            Tbl = CType(cmb.DataSource, DataTable)
        End If
        ' MainTbl gets a full copy and RestTbl only the schema, and both are rebuilt on every
        ' Enter.
        MainTbl = Tbl.Copy
        RestTbl = Tbl.Clone
    End Sub

    Private Sub DataGridComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        If Not SearchInList Then Exit Sub

        Dim i As Integer
        Dim Box As ComboBox = CType(sender, ComboBox)
        Dim CurVal As String
        Dim PosVal As Integer
        Dim IsPresent As Boolean

        With Box
            CurVal = .Text
            PosVal = .SelectionStart
            ' A caret at 0 leaves no typed prefix to match.
            If PosVal = 0 Then Exit Sub

            IsPresent = False
            ' The first row whose display value starts with the first PosVal typed characters
            ' wins. For example, with a row "Banana", typing "ba" (caret 2, case-insensitive) sets
            ' Text to "Banana" and puts the caret back at 2.
            For i = 0 To Tbl.Rows.Count - 1
                ' IIf evaluates both comparisons every time and returns the chosen one as Object,
                ' hence the CBool.
                If CBool(IIf(CaseSensitiveSearch, _
                            Mid(Tbl.Rows(i)(.DisplayMember).ToString, 1, PosVal) = Mid(CurVal, 1, PosVal), _
                            UCase(Mid(Tbl.Rows(i)(.DisplayMember).ToString, 1, PosVal)) = UCase(Mid(CurVal, 1, PosVal))) _
                            ) Then
                    .Text = Tbl.Rows(i)(.DisplayMember).ToString
                    .SelectionStart = PosVal
                    IsPresent = True
                    Exit For
                End If
            Next
            ' When no row matches, the character just left of the caret is dropped. For example,
            ' "Bx" with caret 2 becomes "B" with caret 1, so only text that prefixes some row can
            ' stay.
            If Not IsPresent Then
                .Text = Mid(CurVal, 1, PosVal - 1) & Mid(CurVal, PosVal + 1)
                .SelectionStart = PosVal - 1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens the modal dictionary popup over box and writes the chosen row back into it. It is
    ''' called from KeyDown on Insert and is public, so it can also be called from outside.
    ''' </summary>
    Public Sub DataGridComboBoxCallDictionary(ByVal box As ComboBox)
        ' Any exception inside ends the method with no message. This includes the case where Tbl
        ' is still unset because Enter has not run.
        Try
            Dim r As Integer
            ' Finds the row whose display text equals the box text. With no match, the For loop
            ' ends with r equal to Rows.Count, and that value is passed on as StartRow.
            For r = 0 To Tbl.Rows.Count - 1
                If Tbl.Rows(r)(BOX.DisplayMember).ToString = BOX.Text Then Exit For
            Next

            DictionaryDataGridForm = New frmDG()
            With DictionaryDataGridForm
                .DGColumns = DictionaryGridColumns
                .DGHeight = DictionaryGridHeight
                .DGWidth = DictionaryGridWidth
                .DGBackgroundColor = DictionaryGridBackgroundColor
                .DGForeColor = DictionaryGridForeColor
                .DGCaptionVisible = DictionaryGridCaptionVisible
                .DGCaptionText = DictionaryGridCaptionText
                .DGCaptionBackColor = DictionaryGridCaptionBackColor
                .DGCaptionFont = DictionaryGridCaptionFont
                .DGCaptionForeColor = DictionaryGridCaptionForeColor
                .DGAllowSorting = DictionaryGridAllowSorting
                .DGBorderStyle = DictionaryGridBorderStyle
                .DGColumnHeadersVisible = DictionaryGridColumnHeadersVisible
                .DGRowHeadersVisible = DictionaryGridRowHeadersVisible
                .DGGridLineStyle = DictionaryGridGridLineStyle
                .DGHeaderFont = DictionaryGridHeaderFont
                .DGFont = DictionaryGridFont
                .DGEnabled = DictionaryGridEnabled
                .DGReadOnly = DictionaryGridReadOnly
                .DGSelectionBackColor = DictionaryGridSelectionBackColor
                .DGSelectionForeColor = DictionaryGridSelectionForeColor
                .DGParentRowsBackColor = DictionaryGridParentRowsBackColor
                .DGParentRowsForeColor = DictionaryGridParentRowsForeColor
                .DGRowsBackColor = DictionaryGridRowsBackColor
                .DGRowsForeColor = DictionaryGridRowsForeColor
                .DGGridLineColor = DictionaryGridGridLineColor
                .DGColumnsHeaderBackColor = DictionaryGridColumnsHeaderBackColor
                .DGColumnsHeaderForeColor = DictionaryGridColumnsHeaderForeColor
                .DGAlternatingBackColor = DictionaryGridAlternatingBackColor
                .DGRowHeaderWidth = DictionaryGridRowHeaderWidth
                .DisplayMember = BOX.DisplayMember
                .ValueMember = BOX.ValueMember

                .allDictionaryColumns = allDictionaryColumns
                .ChildFields = ChildFields

                ' Popup height is 250 unless the virtual screen is shorter than 550. In that case
                ' it is half the screen height less 50, so 480 gives 190.
                Dim h As Integer = 250
                Dim bounds As Rectangle = SystemInformation.VirtualScreen
                If bounds.Height < 550 Then
                    h = CInt(bounds.Height / 2 - 50)
                End If
                Dim pDG As Point = BOX.Location
                ' PointToScreen(Location) minus Top gives the screen Y of the box's top edge, and
                ' adding Height places the popup just below the box. When no more than h remains
                ' below, the popup is moved so it ends at the box's top edge.
                .Top = BOX.PointToScreen(pDG).Y - BOX.Top + BOX.Height
                If bounds.Height - .Top <= h Then
                    .Top = BOX.PointToScreen(pDG).Y - BOX.Top - h
                End If
                .Left = BOX.PointToScreen(pDG).X - BOX.Left
                If allDictionaryColumns = 0 Then
                    .Width = BOX.Width + 15
                End If
                .Height = h
                .Tbl = Tbl
                .StartRow = r
                ' ShowDialog blocks until the popup closes, so the steps after it read the state
                ' the user left in Tbl and ReturnRow.
                .ShowDialog()
                If ChildFields(0) <> "" Then
                    Dim changedRows As DataRowCollection
                    Try
                        ' GetChanges returns Nothing when Tbl has no pending changes. The
                        ' exception that follows is caught by the inner Catch, and the child-field
                        ' copy is skipped.
                        changedRows = Tbl.GetChanges.Rows
                        If changedRows.Count > 0 Then
                            ' Accepting changes before writing the master values, and again after,
                            ' leaves those writes unmarked as changes. The loop writes to every
                            ' row of Tbl, not only to the changed ones.
                            Tbl.AcceptChanges()
                            ' The box's parent must be a DataGrid bound to a DataSet. Master
                            ' values come from the row current in the grid, as it is sorted.
                            Dim DG As DataGrid = CType(BOX.Parent, DataGrid)
                            Dim ds As DataSet = CType(DG.DataSource, DataSet)
                            Dim master As DataRowView = CType(DG.BindingContext(ds, DG.DataMember).Current, DataRowView)
                            Dim tRow As DataRow
                            Dim i As Integer
                            For Each tRow In Tbl.Rows
                                For i = 0 To 255
                                    If ChildFields(i) <> "" Then
                                        tRow.Item(ChildFields(i)) = master(MasterFields(i))
                                    Else
                                        Exit For
                                    End If
                                Next i
                            Next tRow
                            Tbl.AcceptChanges()
                        End If
                    Catch ex As Exception

                    End Try
                End If
                ' The box shows the display value of the row the popup reports in ReturnRow.
                BOX.Text = Tbl.Rows(.ReturnRow)(BOX.DisplayMember).ToString
                BOX.Refresh()
                .Dispose()
            End With
        Catch ex As Exception

        End Try

    End Sub


    Private Sub DataGridComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim BOX As ComboBox
        BOX = CType(sender, ComboBox)
        ' Only Insert opens the popup. Other keys reach the ComboBox unchanged, since e.Handled is
        ' not set.
        If e.KeyCode = Keys.Insert Then
            DataGridComboBoxCallDictionary(BOX)
        End If
    End Sub

End Class
