' Two form actions. One exports cooperated operations for a period to a spreadsheet file; the
' other asks for a date and writes it as the company's closed period.
Imports RKbaseCommon
Imports RKbaseControlLib

Public Class Postings

    ''' <summary>
    ''' Runs procCoopOpers2 with the dates from dp(0) and dp(1) and the texts of lk(2) and lk(3). It
    ''' copies the result, ordered by FolderName then EntityID, into a nine-column table for export.
    ''' </summary>
    Public Sub CoopOpersByAttributeShortToExcell(tb() As TextBox, dp() As RKbaseControlLib.RKbaseDatePicker, lk() As RKbaseControlLib.RKbaseLookup)
        Try
            Dim prm = "EXEC procCoopOpers2 @PARAM0, @PARAM1, @PARAM2, @PARAM3"
            Dim dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(prm, True, dp(0).Value, dp(1).Value, lk(2).Text, lk(3).Text)
            Dim dv As New DataView(dt, "", "FolderName,EntityID", DataViewRowState.CurrentRows)
            Dim xls As New DataTable
            xls.Columns.Add("Папка", GetType(String))
            xls.Columns.Add("Операция", GetType(String))
            xls.Columns.Add("Изделие", GetType(String))
            xls.Columns.Add("Код", GetType(String))
            xls.Columns.Add("Описание", GetType(String))
            xls.Columns.Add("Количество", GetType(Double))
            xls.Columns.Add("Цена", GetType(Double))
            xls.Columns.Add("Сума", GetType(Double))
            xls.Columns.Add("Валута", GetType(String))
            Dim partName As String
            ' The partner name comes from the first result row only; with no rows, partName stays
            ' Nothing and the title row shows nothing after the label.
            If dt.Rows.Count > 0 Then
                partName = dt.Rows(0).Item("PartnerName")
            End If
            ' The first two rows fill only the first column, with the period title and the partner
            ' title, ahead of the data rows.
            Dim row = xls.NewRow
            row.Item("Папка") = String.Format("Кооперирани операции за периода от {0:d} до {1:d}", dp(0).Value, dp(1).Value)
            xls.Rows.Add(row)
            row = xls.NewRow
            row.Item("Папка") = String.Format("Кооперант: {0}", partName)
            xls.Rows.Add(row)
            For Each drv As DataRowView In dv
                row = xls.NewRow
                row.Item("Папка") = drv.Item("FolderName")
                row.Item("Операция") = drv.Item("OperName")
                row.Item("Изделие") = drv.Item("EntityID")
                row.Item("Код") = drv.Item("CompName")
                row.Item("Описание") = drv.Item("CompDesc")
                row.Item("Количество") = drv.Item("Qty")
                row.Item("Цена") = drv.Item("UnitPrice")
                row.Item("Сума") = drv.Item("Total")
                row.Item("Валута") = drv.Item("CurrencyID")
                xls.Rows.Add(row)
            Next
            Dim d As New SaveFileDialog
            d.Filter = "Excell File (*.xls)|*.xls"
            If d.ShowDialog() = DialogResult.OK Then
                ' An existing file at the chosen path is deleted before ShowInExcel writes the new
                ' one.
                If IO.File.Exists(d.FileName) Then
                    IO.File.Delete(d.FileName)
                End If
                SpreadsheetML.ShowInExcel(xls, d.FileName, String.Empty, String.Empty, String.Empty, SpreadsheetML.OrientationEnum.Portrait)
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Public Sub UpdCls_Posting(it As CommonRes.PostingItem)
        Dim inp As New RKbaseControlLib.frmInputBox
        inp.InputDataType = "DateTime"
        inp.Text = "Промяна на приключен период"
        ' The dialog opens prefilled with CompanyAccInfo.ClosedPeriod(1); Cancel changes nothing.
        inp.InputValue = CompanyAccInfo.ClosedPeriod(1)
        If inp.ShowDialog = DialogResult.OK Then
            ' The statement has no WHERE clause, so the date is written to every row of Company.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update Company set ClosedPeriod=@PARAM0", inp.InputValue)
        End If
    End Sub

End Class
