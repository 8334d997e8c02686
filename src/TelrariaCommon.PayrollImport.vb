' Imports a month of payroll figures from a spreadsheet into the general ledger, in two variants
' that share one shape: ImportTERES reads a wide sheet with one column per amount kind, and
' ImportPOLICONT reads a narrow sheet with one amount per row. Each asks for a period and a group,
' loads the sheet through frmImportExcel and refuses closed periods. Inside one database
' transaction it then deletes earlier IMPPR journal headers with the same reference and posts the
' new amounts. For every sheet row it finds code rows in ImportTERESCodes, resolves four accounts
' and their dimension codes from ImportTERESPattern, and hands each amount of at least one cent to
' ImportTeresCounting. Any exception rolls back the whole run, delete included, and text
' comparison makes string equality here case-insensitive.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib

Partial Public Class TelrariaCommon

    Public Shared Sub ImportTERES()
        Dim pf As New ParamPrompt
        pf.Text = "Импорт ТЕРЕС"
        Dim par_KDatePeriod As New Parameter(Of Date)("Импорт за месец", PromptType.KDatePeriod)
        pf.Parameters.Add(par_KDatePeriod)
        Dim par_Group As New Parameter(Of String)("Група", PromptType.DropDown)
        par_Group.DropDownItems.Add(New DropDownItem("1", "I"))
        par_Group.DropDownItems.Add(New DropDownItem("2", "II"))
        par_Group.DropDownItems.Add(New DropDownItem("3", "III"))
        ' The String parameter receives the integer 1, converted to "1", so the default group
        ' yields the product code PC1.
        par_Group.Value = 1
        pf.Parameters.Add(par_Group)

        ' Cancelling the prompt ends the import before any sheet is read or any data is touched.
        If pf.ShowDialog <> DialogResult.OK Then Exit Sub

        Dim fe As New frmImportExcel
        fe.RowOffset = 2
        Dim prodcode = "PC" & par_Group.Value
        ' The last argument is the sheet column index, and each ColN name is that index plus one
        ' (Col7 at 6, Col35 at 34). This is what lets the loop below find an amount by the column
        ' number stored in ImportTERESCodes.
        fe.ColumnDefinitions.Add(New ColumnDefinition("DepartmentID", MappingColumnType.Integer, "Шиф/зв.", 0))
        fe.ColumnDefinitions.Add(New ColumnDefinition("IndexHFM", MappingColumnType.Integer, "Служ.индекс", 1))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Selector1", MappingColumnType.VARCHAR, "Текст на признака", 3))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Selector2", MappingColumnType.VARCHAR, "НР. Наименование", 4))
        fe.ColumnDefinitions.Add(New ColumnDefinition("NRCode", MappingColumnType.VARCHAR, "НР. За Фонд", 5))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col7", MappingColumnType.Integer, "НР. Нач.суми", 6))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col8", MappingColumnType.Integer, "НР. Осг.вн.", 7))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col19", MappingColumnType.Integer, "Ваучери", 18))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col20", MappingColumnType.Integer, "Л.вн.Фонд пенсии", 19))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col21", MappingColumnType.Integer, "Л.вн.об.забол.и майч.", 20))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col22", MappingColumnType.Integer, "Л.вн.безработица", 21))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col23", MappingColumnType.Integer, "Л.вн.ДЗПО", 22))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col24", MappingColumnType.Integer, "Л.вн.ЗОК", 23))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col25", MappingColumnType.Integer, "Л.вн.ЗОК непл.отп.", 24))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Col35", MappingColumnType.Integer, "ДОД", 34))

        If fe.ShowDialog = DialogResult.OK Then
            Dim jper As Date = par_KDatePeriod.Value

            ' The closed-period check runs before the confirmation and before the transaction, so
            ' a closed period leaves the ledger untouched.
            If IsYPClosed(jper) Then
                MsgBox("Избраният счетоводен период е приключен. Импорта не може да продължи.", MsgBoxStyle.Exclamation, "RedKey")
                Exit Sub
            End If

            If MsgBox(String.Format("Ще бъдат импортирани работните заплати за м. {0:MM.yy}. Сигурни ли сте че желаете да продължите?", jper), MsgBoxStyle.YesNo, "RedKey") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            ' Slots 1 to 4 hold the dimension codes found for the EXP, FIN, ACC and ACCP accounts;
            ' slot 0 is never filled here.
            Dim subcodes(4) As String

            ' Both lookup tables are read once, before the transaction, and are then filtered in
            ' memory with DataTable.Select for each row. ExternalID comes from the joined
            ' Departments row.
            Dim dtimportcodes As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from ImportTERESCodes WHERE ProductCode='TERES'", False)
            Dim dtpat As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select p.*,d.ExternalID from ImportTERESPattern p 
            JOIN Departments d on d.DepartmentID=p.DepartmentID WHERE p.ProductCode='TERES'", False)
            ' Everything from the delete to the last posting runs in one transaction, so a failure
            ' on any row also restores the previously imported journals.
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Try
                Dim javsql = "delete from GLJournalHeader where JournalCode=@PARAM0 and Reference=@PARAM1"
                ' The reference is the two-digit month, a dash, the last two digits of the year, a
                ' dash and the product code. For example, month 7 with year digits yy and group 2
                ' gives 07-yy-PC2, so other groups of the same month keep their journals.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(javsql, "IMPPR", jper.Month.ToString("00") & "-" & jper.Year.ToString.Substring(2) + "-" & prodcode)
                ' rowno counts every sheet row read, skipped ones included; it numbers the error
                ' suffix and is the count shown in the final message.
                Dim rowno = 0
                For Each dr As DataRow In fe.Result.Rows
                    rowno += 1


                    ' Every validation error ends with the file name and this row number, so the
                    ' user can locate the offending line after the rollback.
                    Dim errsuf = System.IO.Path.GetFileName(fe.FileName) & String.Format(" - Ред: {0}", rowno)
                    ' A department number that reads as 0 skips the row silently, unlike
                    ' ImportPOLICONT, where it is an error.
                    If CommonRes.GetInt(dr("DepartmentID")) = 0 Then Continue For
                    Dim depno = CommonRes.GetInt(dr("DepartmentID"))
                    If CommonRes.GetInt(dr("IndexHFM")) = 0 Then Throw New Exception("Невалиден HFM код." & vbCrLf & errsuf)
                    Dim hfmno = CommonRes.GetInt(dr("IndexHFM"))
                    ' Under text comparison an empty string also equals Nothing, so blank
                    ' selectors fail here just like missing ones.
                    If CommonRes.GetStr(dr("Selector1")) = Nothing OrElse CommonRes.GetStr(dr("Selector2")) = Nothing Then Throw New Exception("Невалиден селектор за подразделение." & vbCrLf & errsuf)
                    ' Apostrophes are doubled because the values are placed inside quoted literals
                    ' of the DataTable.Select filter expressions below; otherwise a selector
                    ' containing an apostrophe would break the filter.
                    Dim DimSelector1 = CommonRes.GetStr(dr("Selector1")).Trim.Replace("'", "''")
                    Dim DimSelector2 = CommonRes.GetStr(dr("Selector2")).Trim.Replace("'", "''")
                    If CommonRes.GetStr(dr("NRCode")) = Nothing Then Throw New Exception("Невалиден код - начисления." & vbCrLf & errsuf)
                    Dim NRCode = CommonRes.GetStr(dr("NRCode")).Trim.Replace("'", "''")
                    ' Each code row found for the NRCode yields one posting; an NRCode with no
                    ' code rows is not an error, and the sheet row contributes nothing.
                    Dim dtcodes = dtimportcodes.Select(String.Format("NRCode='{0}'", NRCode))
                    If dtcodes.Length = 0 Then Continue For

                    For Each dc In dtcodes
                        Dim jsmetka As String = Nothing
                        Dim pjsmetka As String = Nothing
                        Dim rsmetka As String = Nothing
                        Dim persmetka As String = Nothing
                        ' Clearing slots 1 to 4 for every code row stops a dimension code from an
                        ' earlier code row from leaking into this posting when a lookup below
                        ' finds nothing.
                        Array.Clear(subcodes, 1, 4)

                        ' PersonalColumnNo chooses which ColN value is posted, so it must be one
                        ' of the numbers defined above (7, 8, 19 to 25 or 35). Any other nonzero
                        ' number makes the dr("Col…") lookup throw, and the run rolls back.
                        If CommonRes.GetInt(dc("PersonalColumnNo")) = 0 Then Throw New Exception("Невалиден номер на колона." & vbCrLf & errsuf)
                        Dim colno = CommonRes.GetInt(dc("PersonalColumnNo"))

                        ' A pattern row matches on its department's ExternalID (or its
                        ' DepartmentID when ExternalID is null), the HFM index, the first selector
                        ' and the account group named by the code row; a blank DimSelector2 in the
                        ' pattern acts as a wildcard. Only the first match is used. If none
                        ' matches, the account stays Nothing and its slot stays empty, and both
                        ' are still passed on.
                        Dim drp = dtpat.Select(String.Format("isnull(ExternalID,DepartmentID)='{0}' and IndexHFM={1} and DimSelector1='{2}' 
                                and (DimSelector2='{3}' or isnull(DimSelector2,'')='') and AccountType='EXP' and AccountGroupNo={4}", depno, hfmno, DimSelector1, DimSelector2, CommonRes.GetInt(dc("ExpAccountGroup"))))
                        ' A match with an empty AccountKey is an error, while no match at all is
                        ' tolerated.
                        If drp.Length > 0 Then
                            jsmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If jsmetka = Nothing Then Throw New Exception("Невалиднa сметка - разходи." & vbCrLf & errsuf)
                            subcodes(1) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        ' This is the same lookup for the FIN account type, keyed by
                        ' FinAccountGroup, with its dimension code going into slot 2.
                        drp = dtpat.Select(String.Format("isnull(ExternalID,DepartmentID)='{0}' and IndexHFM={1} and DimSelector1='{2}' 
                                and (DimSelector2='{3}' or isnull(DimSelector2,'')='') and AccountType='FIN' and AccountGroupNo={4}", depno, hfmno, DimSelector1, DimSelector2, CommonRes.GetInt(dc("FinAccountGroup"))))
                        If drp.Length > 0 Then
                            pjsmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If pjsmetka = Nothing Then Throw New Exception("Невалиднa сметка - приключвателна." & vbCrLf & errsuf)
                            subcodes(2) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        ' This is the same lookup for ACC with AccAccountGroup into slot 3; the
                        ' ACCP lookup below uses AccPersAccountGroup into slot 4.
                        drp = dtpat.Select(String.Format("isnull(ExternalID,DepartmentID)={0} and IndexHFM={1} and DimSelector1='{2}' 
                                and (DimSelector2='{3}' or isnull(DimSelector2,'')='') and AccountType='ACC' and AccountGroupNo={4}", depno, hfmno, DimSelector1, DimSelector2, CommonRes.GetInt(dc("AccAccountGroup"))))
                        If drp.Length > 0 Then
                            rsmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If rsmetka = Nothing Then Throw New Exception("Невалиднa сметка - разчетна." & vbCrLf & errsuf)
                            subcodes(3) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        drp = dtpat.Select(String.Format("isnull(ExternalID,DepartmentID)={0} and IndexHFM={1} and DimSelector1='{2}' 
                                and (DimSelector2='{3}' or isnull(DimSelector2,'')='') and AccountType='ACCP' and AccountGroupNo={4}", depno, hfmno, DimSelector1, DimSelector2, CommonRes.GetInt(dc("AccPersAccountGroup"))))
                        If drp.Length > 0 Then
                            persmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If persmetka = Nothing Then Throw New Exception("Невалиднa сметка - персонал." & vbCrLf & errsuf)
                            subcodes(4) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        ' For example, a code row with PersonalColumnNo 20 posts the value read
                        ' from sheet column index 19.
                        Dim amount As Decimal = CommonRes.GetDecimal(dr("Col" & colno.ToString))
                        ' Amounts under one cent in absolute value are skipped, so 0.004 posts
                        ' nothing while -0.01 is posted.
                        If Math.Abs(amount) < 0.01 Then Continue For
                        ' The posting date is the last day of the chosen month, found with
                        ' DaysInMonth, so February gives the 28th, or the 29th in a leap year.
                        ImportTeresCounting(jsmetka, pjsmetka, rsmetka, persmetka, amount, subcodes, New Date(jper.Year, jper.Month, Date.DaysInMonth(jper.Year, jper.Month)), errsuf, prodcode)
                    Next
                Next

                ' The commit is reached only after every row has been processed without an
                ' exception.
                MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
                MsgBox(String.Format("Бяха импортирани успешно {0} реда.", rowno), MsgBoxStyle.OkOnly, "RedKey")
            Catch ex As Exception
                ' Rolling back before showing the error means no partial import remains and the
                ' deleted journal headers are restored.
                MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
                ErrHandler.ShowErr(ex, "")
            End Try
        End If
    End Sub

    Public Shared Sub ImportPOLICONT()
        Dim pf As New ParamPrompt
        pf.Text = "Импорт ТЕРЕС"
        Dim par_KDatePeriod As New Parameter(Of Date)("Импорт за месец", PromptType.KDatePeriod)
        ' Unlike ImportTERES, the period defaults to today.
        par_KDatePeriod.Value = Date.Today
        pf.Parameters.Add(par_KDatePeriod)
        Dim par_Group As New Parameter(Of String)("Група", PromptType.DropDown)
        par_Group.DropDownItems.Add(New DropDownItem("1", "I"))
        par_Group.DropDownItems.Add(New DropDownItem("2", "II"))
        par_Group.DropDownItems.Add(New DropDownItem("3", "III"))
        par_Group.Value = 1
        pf.Parameters.Add(par_Group)

        If pf.ShowDialog <> DialogResult.OK Then Exit Sub

        Dim fe As New frmImportExcel
        fe.RowOffset = 0
        Dim prodcode = "PC" & par_Group.Value
        fe.ColumnDefinitions.Add(New ColumnDefinition("DepartmentID", MappingColumnType.Integer, "Код сметка", 0))
        fe.ColumnDefinitions.Add(New ColumnDefinition("IndexHFM", MappingColumnType.Integer, "РЦ сметка", 1))
        fe.ColumnDefinitions.Add(New ColumnDefinition("Selector1", MappingColumnType.VARCHAR, "РЦ аналитичност", 3))
        fe.ColumnDefinitions.Add(New ColumnDefinition("NRCode", MappingColumnType.VARCHAR, "Код перо", 4))
        ' A single Amount column replaces the ColN set, so PersonalColumnNo is not read in this
        ' variant.
        fe.ColumnDefinitions.Add(New ColumnDefinition("Amount", MappingColumnType.Integer, "Стойност", 5))

        If fe.ShowDialog = DialogResult.OK Then
            Dim jper As Date = par_KDatePeriod.Value

            If IsYPClosed(jper) Then
                MsgBox("Избраният счетоводен период е приключен. Импорта не може да продължи.", MsgBoxStyle.Exclamation, "RedKey")
                Exit Sub
            End If

            If MsgBox(String.Format("Ще бъдат импортирани работните заплати за м. {0:MM.yy}. Сигурни ли сте че желаете да продължите?", jper), MsgBoxStyle.YesNo, "RedKey") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            Dim subcodes(4) As String

            Dim dtimportcodes As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from ImportTERESCodes WHERE ProductCode='POLICONT'", False)
            Dim dtpat As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select p.*,d.ExternalID from ImportTERESPattern p 
            JOIN Departments d on d.DepartmentID=p.DepartmentID WHERE p.ProductCode='POLICONT'", False)
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            ' The progress form is shown after the transaction begins and is closed on both the
            ' success path and the error path.
            Dim fpw As New frmProgressForm
            fpw.Maximum = fe.Result.Rows.Count
            ' Hiding the cancel button leaves no way to stop mid-loop, so a run either reaches the
            ' commit or fails and rolls back.
            fpw.CancelButtonVisible = False
            fpw.Show()
            Try
                Dim javsql = "delete from GLJournalHeader where JournalCode=@PARAM0 and Reference=@PARAM1"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(javsql, "IMPPR", jper.Month.ToString("00") & "-" & jper.Year.ToString.Substring(2) + "-" & prodcode)
                Dim rowno = 0
                For Each dr As DataRow In fe.Result.Rows
                    rowno += 1
                    fpw.Value = rowno
                    ' DoEvents lets the progress form repaint during the loop; it also processes
                    ' any other pending UI messages while the transaction is open.
                    Application.DoEvents()

                    Dim errsuf = System.IO.Path.GetFileName(fe.FileName) & String.Format(" - Ред: {0}", rowno)
                    ' Here a department reading as 0 aborts the whole import instead of skipping
                    ' the row.
                    If CommonRes.GetInt(dr("DepartmentID")) = 0 Then Throw New Exception("Невалиден код на отдел." & vbCrLf & errsuf)
                    Dim depid = CommonRes.GetInt(dr("DepartmentID"))
                    ' The HFM index is not validated; a 0 here matches only pattern rows whose
                    ' IndexHFM is empty or 0.
                    Dim hfmno = CommonRes.GetInt(dr("IndexHFM"))
                    Dim DimSelector1 = CommonRes.GetStr(dr("Selector1")).Trim.Replace("'", "''")
                    If CommonRes.GetStr(dr("NRCode")) = Nothing Then Throw New Exception("Невалиден код - начисления." & vbCrLf & errsuf)
                    Dim NRCode = CommonRes.GetStr(dr("NRCode")).Trim.Replace("'", "''")
                    ' Department-specific code rows take precedence, and only when none exist are
                    ' rows with an empty or zero DepartmentID used. For example, an NRCode on a
                    ' department 12 row uses code rows with DepartmentID 12 if any exist, and the
                    ' generic ones otherwise.
                    Dim dtcodes = dtimportcodes.Select(String.Format("NRCode='{0}' AND DepartmentID={1}", NRCode, depid))
                    If dtcodes.Length = 0 Then
                        dtcodes = dtimportcodes.Select(String.Format("NRCode='{0}' AND ISNULL(DepartmentID,0)=0", NRCode))
                        If dtcodes.Length = 0 Then Continue For
                    End If

                    For Each dc In dtcodes
                        Dim jsmetka As String = Nothing
                        Dim pjsmetka As String = Nothing
                        Dim rsmetka As String = Nothing
                        Dim persmetka As String = Nothing
                        Array.Clear(subcodes, 1, 4)

                        ' Matching uses the pattern's own DepartmentID rather than ExternalID, and
                        ' an empty IndexHFM or DimSelector1 in a pattern row acts as a wildcard;
                        ' no second selector is involved. As in ImportTERES, the first match is
                        ' used, and no match leaves the account Nothing.
                        Dim drp = dtpat.Select(String.Format("DepartmentID='{0}' and (IndexHFM={1} or isnull(indexHFM,0)=0) 
                                and (DimSelector1='{2}' or isnull(DimSelector1,'')='') and AccountType='EXP' and AccountGroupNo={3}", depid, hfmno, DimSelector1, CommonRes.GetInt(dc("ExpAccountGroup"))))
                        If drp.Length > 0 Then
                            jsmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If jsmetka = Nothing Then Throw New Exception("Невалиднa сметка - разходи." & vbCrLf & errsuf)
                            subcodes(1) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        drp = dtpat.Select(String.Format("DepartmentID='{0}' and (IndexHFM={1} or isnull(indexHFM,0)=0) 
                                and (DimSelector1='{2}' or isnull(DimSelector1,'')='') and AccountType='FIN' and AccountGroupNo={3}", depid, hfmno, DimSelector1, CommonRes.GetInt(dc("FinAccountGroup"))))
                        If drp.Length > 0 Then
                            pjsmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If pjsmetka = Nothing Then Throw New Exception("Невалиднa сметка - приключвателна." & vbCrLf & errsuf)
                            subcodes(2) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        drp = dtpat.Select(String.Format("DepartmentID='{0}' and (IndexHFM={1} or isnull(indexHFM,0)=0) 
                                and (DimSelector1='{2}' or isnull(DimSelector1,'')='') and AccountType='ACC' and AccountGroupNo={3}", depid, hfmno, DimSelector1, CommonRes.GetInt(dc("AccAccountGroup"))))
                        If drp.Length > 0 Then
                            rsmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If rsmetka = Nothing Then Throw New Exception("Невалиднa сметка - разчетна." & vbCrLf & errsuf)
                            subcodes(3) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        drp = dtpat.Select(String.Format("DepartmentID='{0}' and (IndexHFM={1} or isnull(indexHFM,0)=0) 
                                and (DimSelector1='{2}' or isnull(DimSelector1,'')='') and AccountType='ACCP' and AccountGroupNo={3}", depid, hfmno, DimSelector1, CommonRes.GetInt(dc("AccPersAccountGroup"))))
                        If drp.Length > 0 Then
                            persmetka = CommonRes.GetStr(drp(0)("AccountKey"))
                            If persmetka = Nothing Then Throw New Exception("Невалиднa сметка - персонал." & vbCrLf & errsuf)
                            subcodes(4) = CommonRes.GetStr(drp(0)("DimensionCode"))
                        End If

                        ' Every code row for this sheet row posts the same Amount, each with its
                        ' own resolved accounts.
                        Dim amount As Decimal = CommonRes.GetDecimal(dr("Amount"))
                        If Math.Abs(amount) < 0.01 Then Continue For
                        ImportTeresCounting(jsmetka, pjsmetka, rsmetka, persmetka, amount, subcodes, New Date(jper.Year, jper.Month, Date.DaysInMonth(jper.Year, jper.Month)), errsuf, prodcode)
                    Next
                Next

                ' The progress form closes only after the commit, so it stays visible until the
                ' transaction is finalised.
                MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
                fpw.Close()
                MsgBox(String.Format("Бяха импортирани успешно {0} реда.", rowno), MsgBoxStyle.OkOnly, "RedKey")
            Catch ex As Exception
                MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
                ErrHandler.ShowErr(ex, "")
                fpw.Close()
            End Try
        End If
    End Sub

End Class
