''' <summary>
''' frmDG, frmMemoBox, frmRegister and RSButton on real forms.
''' </summary>
Public Class DialogTests

    Private Shared Function Headers(ByVal f As frmDG) As String
        Dim names As New List(Of String)
        For Each column As DataGridColumnStyle In f.DataGrid1.TableStyles(0).GridColumnStyles
            names.Add(column.HeaderText)
        Next
        Return String.Join(",", names)
    End Function

    Private Shared Function Cities() As DataTable
        Dim t As DataTable = Names("Amsterdam", "Berlin", "Bern", "Lisbon")
        t.Columns.Add("CountryId", GetType(Integer))
        t.Columns.Add("Note", GetType(String))
        Return t
    End Function

    <Fact>
    Public Sub PickListOkReturnsTheCurrentRow()
        Dim f As New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Id", .StartRow = 1}
        Ui.ShowDialog(f, Sub()
                             Assert.Equal(1, f.DataGrid1.CurrentRowIndex)
                             Assert.Equal("Id,Name", Headers(f))
                             Assert.NotNull(f.btnOk.Image)
                             Assert.NotNull(f.btnCancel.Image)
                             f.DataGrid1.Focus()
                             Application.DoEvents()
                             Assert.Equal("2 of 4", f.lbl.Text)
                             f.DataGrid1.CurrentRowIndex = 2
                             Assert.Equal("3 of 4", f.lbl.Text)
                             Ui.Click(f.btnOk)
                         End Sub)
        Assert.Equal(2, f.ReturnRow)
    End Sub

    <Fact>
    Public Sub PickListCancelAndEscapeReturnTheStartRow()
        Dim f As New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Id", .StartRow = 1, .ReturnRow = 3}
        Ui.ShowDialog(f, Sub()
                             f.DataGrid1.CurrentRowIndex = 2
                             Ui.Click(f.btnCancel)
                         End Sub)
        Assert.Equal(1, f.ReturnRow)
        f = New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Id", .StartRow = 1, .ReturnRow = 3}
        Ui.ShowDialog(f, Sub()
                             f.DataGrid1.CurrentRowIndex = 2
                             Ui.Invoke(f.DataGrid1, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                             Assert.False(f.Visible)
                         End Sub)
        Assert.Equal(1, f.ReturnRow)
    End Sub

    <Fact>
    Public Sub PickListBuildsItsGridFourWays()
        Dim f As New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Name"}
        Ui.ShowDialog(f, Sub() Assert.Equal("Name", Headers(f)))
        f = New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Id", .allDictionaryColumns = 1}
        Ui.ShowDialog(f, Sub() Assert.Equal("Id,Name,CountryId,Note", Headers(f)))
        f = New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Id", .allDictionaryColumns = 2}
        f.ChildFields(0) = "CountryId"
        f.ChildFields(1) = "Note"
        Ui.ShowDialog(f, Sub() Assert.Equal("Id,Name", Headers(f)))
        Dim columns As New DataGridTableStyle
        columns.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "Note", .HeaderText = "Note", .Width = 80})
        f = New frmDG With {.Tbl = Cities(), .DisplayMember = "Name", .ValueMember = "Id", .DGColumns = columns.GridColumnStyles,
                            .DGBackgroundColor = Color.Lavender, .DGForeColor = Color.Black, .DGParentRowsBackColor = Color.Lavender, .DGParentRowsForeColor = Color.SlateBlue,
                            .DGRowsBackColor = Color.Honeydew, .DGRowsForeColor = Color.Black, .DGGridLineColor = Color.Gray, .DGColumnsHeaderBackColor = Color.Lavender,
                            .DGColumnsHeaderForeColor = Color.Black, .DGAlternatingBackColor = Color.White, .DGCaptionVisible = True, .DGCaptionText = "Pick", .DGEnabled = True, .DGWidth = 200}
        Ui.ShowDialog(f, Sub()
                             Assert.Equal("Note", Headers(f))
                             Assert.Equal(Color.Honeydew, f.DataGrid1.TableStyles(0).BackColor)
                             Assert.Equal("Pick", f.DataGrid1.CaptionText)
                             Assert.Equal(200, f.Width)
                         End Sub)
    End Sub

    <Fact>
    Public Sub MemoBoxEditsTextAndKeepsItsPanelFillingTheForm()
        Dim f As New frmMemoBox With {.Text = "Note"}
        f.rchtbMemo.Text = "Gift"
        Ui.ShowDialog(f, Sub()
                             Ui.Activate(f)
                             f.rchtbMemo.Focus()
                             f.rchtbMemo.SelectionStart = 4
                             Ui.Type(" wrap")
                             Dim before As Integer = f.Panel1.Height
                             f.Height += 100
                             Application.DoEvents()
                             Assert.Equal(before + 100, f.Panel1.Height)
                             Ui.Click(f.btnOk)
                             Assert.False(f.Visible)
                         End Sub)
        Assert.Equal("Gift wrap", f.rchtbMemo.Text)
    End Sub

    <Fact>
    Public Sub RegisterNoticeNamesTheAppAndCloses()
        Dim f As New frmRegister With {.curAppName = "Orders", .frmNumber = "42"}
        Ui.ShowDialog(f, Sub()
                             Assert.StartsWith("Sorry, your evaluation version of DrareRen Orders is expired.", f.Label1.Text)
                             Ui.Click(f.Button1)
                             Assert.False(f.Visible)
                         End Sub)
    End Sub

    <Fact>
    Public Sub RegisterLinkThatCannotBeHandedOverWarnsAndStays()
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        Dim warning As String = Nothing
        Dim f As New frmRegister With {.curAppName = "Orders"}
        Try
            ' With no program on the PATH to open it, the system cannot take the link.
            Environment.SetEnvironmentVariable("PATH", "/nonexistent")
            Ui.ShowDialog(f, Sub()
                                 For Each link As LinkLabel In {f.lnkLabel, f.LinkLabel1, f.LinkLabel2}
                                     warning = Nothing
                                     Ui.WhenShown(Of Form)(Sub(box)
                                                               warning = box.Text & ": " & CStr(Ui.GetField(box, "msgbox_text"))
                                                               box.Close()
                                                           End Sub)
                                     Ui.Invoke(link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
                                     Assert.Equal("Orders: Internet connection problem!", warning)
                                     Assert.True(f.Visible)
                                 Next
                             End Sub)
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
    End Sub

    <Fact>
    Public Sub ButtonKeepsTheLatestKeyCode()
        Dim b As New RSButton With {.Text = "Go"}
        Dim clicked As Boolean = False
        AddHandler b.Click, Sub() clicked = True
        Ui.Host(b, Sub()
                       Ui.Type("{F5}")
                       Assert.Equal(CInt(Keys.F5), b.PreProcessKey)
                       Ui.Type(" ")
                       Assert.True(clicked)
                   End Sub)
    End Sub

End Class
