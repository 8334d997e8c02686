' Shared data-access helpers on CommonDAL. They recompute payment and interest statuses from
' balance functions on the server, store files in table columns and open them again, and build the
' next year-prefixed lot number or master system ID by incrementing the current maximum. They also
' read attribute, discount, price-group and rate data, and evaluate component formulas through
' BaseFormulaCalc, which FindGroupPackingID and GetGroupPackQty build on. Most calls go through
' MSSqlHelper.GlobalMSSqlHelper, and several overloads accept another helper instead. Option
' Compare Text makes VB string comparisons such as Invtype = "K" or SettingStr("Company") =
' "alrenor" case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ExternalFunc
Imports System.Text.RegularExpressions
Imports System.IO
Imports Renci.SshNet
Imports RKbaseCommon
Imports RKbaseControlLib

Partial Public Class CommonDAL

    ''' <summary>
    ''' Sets a supplier invoice OPEN or CLOSE from its balance rounded to 2 decimals, and never
    ''' touches rows marked CLOSEUSR. If no invoice matches, nothing happens.
    ''' </summary>
    Public Shared Sub UpdatePaidStatus(ByVal SIID As Integer)
        Dim sqlText As String
        sqlText = "SELECT exact.fGetSIBalDue(@PARAM0,0,NULL) AS BalDue, InvoiceType,InvAmtPlusDisc FROM SupplierInvoiceMaster WHERE SupplierInvoiceID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, SIID)
        If dt.Rows.Count = 0 Then Exit Sub
        Dim BalDue As Double = Math.Round(GetDbl(dt.Rows(0)("BalDue")), 2)
        Dim Invtype As String = GetStr(dt.Rows(0)("InvoiceType"))
        ' Normalises the balance's sign so that an amount still owed is positive. For type K the
        ' sign is flipped. Otherwise it is multiplied by the sign of InvAmtPlusDisc, with zero
        ' treated as 1. Example: InvAmtPlusDisc -100 with BalDue -40 gives 40, which is OPEN.
        If Invtype = "K" Then BalDue *= -1 Else BalDue *= IIf(Math.Sign(dt.Rows(0)("InvAmtPlusDisc")) = 0, 1, Math.Sign(dt.Rows(0)("InvAmtPlusDisc")))
        ' Anything below one cent after rounding counts as paid. For example, 0.004 rounds to 0
        ' and gives CLOSE.
        If BalDue >= 0.01 Then
            sqlText = "UPDATE SupplierInvoiceMaster SET PaymentStatus='OPEN' WHERE SupplierInvoiceID=@PARAM0 and PaymentStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, SIID)
        Else
            sqlText = "UPDATE SupplierInvoiceMaster SET PaymentStatus='CLOSE' WHERE SupplierInvoiceID=@PARAM0 and PaymentStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, SIID)
        End If
    End Sub

    Public Shared Sub UpdateInvoiceStatus(ByVal InvID As Long, ByVal InvType As String)
        Dim sqlText As String
        ' Comparing to Nothing is also true for an empty string, so an empty type triggers the
        ' InvoiceMaster lookup as well.
        If InvType = Nothing Then
            afFileLookUp("InvoiceMaster", InvType, "InvoiceType", "InvoiceID", InvID)
        End If
        sqlText = "SELECT exact.fGetInvBalDue(@PARAM0,0,NULL,@PARAM1)"
        Dim BalDue As Double = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, InvID, InvType))
        ' Credit notes store their balance with the opposite sign, so it is negated before the
        ' checks.
        If InvType = "C" Then BalDue *= -1
        ' For ordinary invoice types, any non-zero remaining balance of either sign keeps the
        ' invoice OPEN. CLOSEUSR and STALE statuses are preserved.
        If InList(InvType, "C", "I", "A", "D", "S") AndAlso InvID > 0 Then
            If Math.Abs(Math.Round(BalDue, 5)) > 0.001 Then
                sqlText = "UPDATE InvoiceMaster SET PaymentStatus='OPEN' WHERE InvoiceID=@PARAM0 and PaymentStatus not in ('CLOSEUSR','STALE')"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, InvID)
            Else
                sqlText = "UPDATE InvoiceMaster SET PaymentStatus='CLOSE' WHERE InvoiceID=@PARAM0 and PaymentStatus not in ('CLOSEUSR','STALE')"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, InvID)
            End If
        ElseIf InvType = "N" Then
            If Math.Round(BalDue, 5) > 0 Then
                sqlText = "UPDATE InvInterest SET PaymentStatus='OPEN' WHERE InvInterestID=@PARAM0 and PaymentStatus<>'CLOSEUSR'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, InvID)
            Else
                sqlText = "UPDATE InvInterest SET PaymentStatus='CLOSE' WHERE InvInterestID=@PARAM0 and PaymentStatus<>'CLOSEUSR'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, InvID)
            End If
            UpdateInvoiceInterestStatus(InvID)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes InterestStatus for every invoice listed in the interest document's detail rows,
    ''' using interest computed as of the server's current date. CLOSEUSR is left alone.
    ''' </summary>
    Public Shared Sub UpdateInvoiceInterestStatus(ByVal InterestID As Integer)
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim sqlText As String
        sqlText = "SELECT * FROM InvInterestDetl WHERE InvInterestID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sqlText, False, InterestID)
        For Each dr In dt.Rows
            sqlText = "SELECT exact.fGetInvInterest(@PARAM0,GetDate())"
            Dim amount As Double = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, GetInt(dr("InvoiceID"))))
            If Math.Round(amount, 5) > 0 Then
                sqlText = "UPDATE InvoiceMaster SET InterestStatus='OPEN' WHERE InvoiceID=@PARAM0 and InterestStatus<>'CLOSEUSR'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, GetInt(dr("InvoiceID")))
            Else
                sqlText = "UPDATE InvoiceMaster SET InterestStatus='CLOSE' WHERE InvoiceID=@PARAM0 and InterestStatus<>'CLOSEUSR'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, GetInt(dr("InvoiceID")))
            End If
        Next dr
    End Sub

    ''' <summary>
    ''' Turns user wildcards into SQL LIKE wildcards. If no wildcard remains, a trailing % makes it
    ''' a prefix search. Example: "AB*" becomes "AB%", "A?C" becomes "A_C", and plain "AB" also
    ''' becomes "AB%".
    ''' </summary>
    Public Shared Function ProcessWildChars(ByVal input As String) As String
        input = input.Replace("*", "%")
        input = input.Replace("?", "_")
        If Not input.Contains("%") And Not input.Contains("_") Then input &= "%"
        Return input
    End Function

    ''' <summary>
    ''' Checks for another formula in the same folder that has the same name or the same text; the
    ''' formula's own id is excluded. Parameters map positionally: folderID to PARAM0, name to
    ''' PARAM1, text to PARAM2, id to PARAM3.
    ''' </summary>
    Public Shared Function FindSimilarFormula(ByVal id As Integer, ByVal folderID As Integer, ByVal formulaName As String, ByVal formulaText As String)
        Dim sqlText As String = "SELECT * FROM FormulaDef WHERE NOT ID=@PARAM3 AND FolderID=@PARAM0 AND (Name=@PARAM1 OR Text=@PARAM2)"
        Return MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, folderID, formulaName, formulaText, id) > 0
    End Function

    Public Shared Function SaveFileIntoDB(ByVal TableName As String, ByVal FieldName As String, ByVal IDField As String, ByVal id As String, ByVal [file] As String) As Boolean
        Dim fi As New FileInfo([file])
        ' Files over 3,000,000 bytes are refused with a message, and the function then returns its
        ' default False.
        If fi.Length > 3000000 Then
            MsgBox(My.Resources.CustCommon.strCanNotSaveLarge, , "DraroVo")
        Else
            Dim fs As New FileStream([file], FileMode.Open, FileAccess.Read)
            Dim br As New BinaryReader(fs)
            Dim imgdata() As Byte = br.ReadBytes(fi.Length)
            br.Close()
            Dim sqlText As String
            ' The table and column names are concatenated into the SQL, so each is bracket-quoted
            ' with any ] doubled. The id is bound to PARAM0 and the bytes to PARAM1.
            sqlText = "update [" & Replace(TableName, "]", "]]") & "] set [" & Replace(FieldName, "]", "]]") & "]=@PARAM1  where [" & Replace(IDField, "]", "]]") & "]=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlText, id, imgdata)
            SaveFileIntoDB = True
        End If
    End Function

    ''' <summary>
    ''' Writes the stored bytes to the temp folder under the file name held in FileNameField, then
    ''' opens the file with its associated program. Any failure is reported in a message box instead
    ''' of being thrown.
    ''' </summary>
    Public Shared Sub LoadFileFromDB(ByVal TableName As String, ByVal FieldName As String, ByVal IDField As String, ByVal id As String, ByVal FileNameField As String)
        Dim FileName As String

        FileName = System.IO.Path.GetTempPath
        Try
            Dim sqlText As String
            Dim imgdata() As Byte
            Dim dt As DataTable
            sqlText = "select * from " & TableName & " where [" & Replace(IDField, "]", "]]") & "]=@PARAM0"
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, id)
            If dt.Rows.Count > 0 Then
                FileName &= GetFileName(GetStr(dt.Rows(0)(FileNameField)))
                imgdata = GetObject(dt.Rows(0)(FieldName))
                If Not imgdata Is Nothing Then
                    ' FileMode.OpenOrCreate does not truncate, so the old file is deleted first.
                    ' Otherwise a shorter new file would keep the trailing bytes of the older one.
                    If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
                    Using fs As New FileStream(FileName, FileMode.OpenOrCreate, FileAccess.Write)
                        Using bw As New BinaryWriter(fs)
                            bw.Write(imgdata)
                        End Using
                    End Using
                    Process.Start(FileName)
                End If
            End If
        Catch ex As Exception
            MsgBox(My.Resources.CustCommon.strCanNotOpenFile & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "DraroVo")
        End Try

    End Sub


    Public Shared Function GetOTKStatus(ByVal EType As String, ByVal EID As String, Optional ByVal WarehouseMasterID As Integer = 0) As Integer
        Return GetOTKStatus(MSSqlHelper.GlobalMSSqlHelper, EType, EID, WarehouseMasterID)
    End Function

    ''' <summary>
    ''' Reads the entity's OTK control value from the server function. When a warehouse ID above
    ''' zero is given and that warehouse is virtual, the result is overridden to 0.
    ''' </summary>
    Public Shared Function GetOTKStatus(ByVal sqlHelper As RKbaseCommon.MSSqlHelper, ByVal EType As String, ByVal EID As String, Optional ByVal WarehouseMasterID As Integer = 0) As Integer
        Dim sqlText As String
        Dim res As Integer
        sqlText = "SELECT exact.GetEntityOTKControl(@PARAM0,@PARAM1)"
        res = GetInt(sqlHelper.ExecuteScalar(sqlText, EType, EID))
        If WarehouseMasterID > 0 Then
            Dim IsVirtual As Boolean = GetBool(sqlHelper.ExecuteScalar("select IsVirtual from WarehouseMaster where WarehouseMasterID=@PARAM0", WarehouseMasterID))
            If IsVirtual Then Return 0
        End If
        Return res
    End Function

    ''' <summary>
    ''' Lot numbers have the form yy/NNNNN. Because the digits are fixed-width, the string MAX also
    ''' gives the highest number. Example in year 24: a max of "24/00041" has Substring(3,5)
    ''' "00041", which becomes 42 and returns "24/00042".
    ''' </summary>
    Public Shared Function GetDefaultLotNo() As String
        Dim sqlText As String
        Dim res As String
        sqlText = "SELECT MAX(LotNo) FROM LotMaster WHERE LotNo LIKE @PARAM0"
        Dim paramVal = GetServerDatePart.ToString("yy") & "/[0-9][0-9][0-9][0-9][0-9]"
        Dim myregexp = New Regex(paramVal)
        Dim lotNoobj As Object = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, paramVal)
        res = lotNoobj.ToString

        ' An empty result means no lot exists yet for this year, so numbering starts at 00001.
        If res = "" Then
            Return GetServerDatePart.ToString("yy") & "/00001"
        Else
            Dim intExpression As Integer = CType(res.Substring(3, 5), Integer)
            intExpression += 1
            res = GetServerDatePart.ToString("yy") & "/" & intExpression.ToString("00000")
            Return res
        End If
    End Function

    Public Shared Function GetDefaultLotNo(WarehouseMasterID As Integer) As String
        Return GetDefaultLotNo(MSSqlHelper.GlobalMSSqlHelper, WarehouseMasterID)
    End Function

    ''' <summary>
    ''' Warehouse-specific lot numbers are yy/, then the warehouse ID zero-padded to WrhNumDigits
    ''' (default 2), then five digits. Example: warehouse 7 in year 24 matches "24/07" plus five
    ''' digits. A max of "24/0700012" is read at offset 3+2, giving "00012", so the result is
    ''' "24/0700013".
    ''' </summary>
    Public Shared Function GetDefaultLotNo(ByVal sqlHelper As RKbaseCommon.MSSqlHelper, WarehouseMasterID As Integer) As String
        Dim myFormat = New String("0"c, SettingInt("WrhNumDigits", 2))
        Dim intExpression As Integer
        Dim sqlText As String
        Dim res As String
        sqlText = "SELECT MAX(LotNo) FROM LotMaster WHERE LotNo LIKE @PARAM0 and WarehouseMasterID=@PARAM1 "
        Dim paramVal = GetServerDatePart.ToString("yy") & "/" & WarehouseMasterID.ToString(myFormat) & "[0-9][0-9][0-9][0-9][0-9]"
        Dim myregexp = New Regex(paramVal)
        Dim lotNoobj As Object = sqlHelper.ExecuteScalar(sqlText, paramVal, WarehouseMasterID)
        res = lotNoobj.ToString

        If res = "" Then
            Return GetServerDatePart.ToString("yy") & "/" & WarehouseMasterID.ToString(myFormat) & "00001"
        Else
            ' The offset must use the same WrhNumDigits as the padding format, otherwise the wrong
            ' characters are parsed as the counter.
            intExpression = CType(res.Substring(3 + SettingInt("WrhNumDigits", 2), 5), Integer)
            intExpression += 1
            res = GetServerDatePart.ToString("yy") & "/" & WarehouseMasterID.ToString(myFormat) & intExpression.ToString("00000")
            Return res
        End If
    End Function

    ''' <summary>
    ''' Master system IDs are two year digits plus a three-digit counter, and the % allows trailing
    ''' characters. Example: a max of "24017" gives Substring(2,3) "017", so the result is "24018".
    ''' An empty result starts the year at "24001".
    ''' </summary>
    Public Shared Function GetMasterSystemID() As String
        Dim sqlText As String
        Dim res As String

        Dim intExpression As Integer
        sqlText = "SELECT MAX(MasterSystemID) FROM SalesOrderHeader WHERE MasterSystemID LIKE @PARAM0"
        Dim paramVal = GetServerDatePart.ToString("yy") & "[0-9][0-9][0-9]%"
        Dim myRegExp = New Regex(paramVal)
        Dim obj As Object = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, paramVal)
        res = obj.ToString

        If res = "" Then
            Return GetServerDatePart.ToString("yy") & "001"
        Else
            intExpression = CType(res.Substring(2, 3), Integer)
            intExpression += 1
            res = GetServerDatePart.ToString("yy") & intExpression.ToString("000")
            Return res
        End If
    End Function

    ''' <summary>
    ''' Returns the DiscountPerCent of the first discount row, in the order the rows come back,
    ''' whose component folder contains the component and whose range covers Qty. Returns Nothing
    ''' when no row matches. Each row costs one folder query.
    ''' </summary>
    Public Shared Function GetComponentDiscount(ByVal ComponentID As String, ByVal Qty As Double, ByVal CustGroupID As Integer)
        Dim sqlText As String = "select * from CustGroupsByDiscDetl where CustGroupsByDiscID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, CustGroupID)
        For Each dr As DataRow In dt.Rows
            Dim flag As Boolean = GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.ContainedInFolder(@PARAM0,@PARAM1)", dr("ComponentFolderID"), ComponentID))
            ' Both range bounds are inclusive, and a ToQty of 0 means no upper limit. Example:
            ' FromQty 10, ToQty 0 and Qty 25 match.
            If flag And (GetInt(dr("FromQty")) <= Qty And GetInt(dr("ToQty")) >= Qty Or GetInt(dr("FromQty")) <= Qty And GetInt(dr("ToQty")) = 0) Then Return GetDbl(dr("DiscountPerCent"))
        Next
        Return Nothing
    End Function

    Public Shared Function GetComponentPriceGroup(ByVal componentID As String, cacheTimeout As Integer) As String
        Return GetComponentPriceGroup(MSSqlHelper.GlobalMSSqlHelper, componentID, cacheTimeout)
    End Function

    ''' <summary>
    ''' For the Alrenor client, the lookup goes through LoadDataTable, and caching is enabled
    ''' whenever cacheTimeout is non-zero; only that flag is passed on, not the value. Other clients
    ''' call the strict function directly with no caching, so cacheTimeout has no effect there.
    ''' </summary>
    Public Shared Function GetComponentPriceGroup(ByVal sqlHelper As RKbaseCommon.MSSqlHelper, ByVal componentID As String, cacheTimeout As Integer) As String
        If CurrentClient.Client = RKBaseClients.Alrenor Then
            Dim res = sqlHelper.LoadDataTable("SELECT dbo.GetComponentPriceGroup(@PARAM0) PriceGroupID", cacheTimeout <> 0, componentID)
            If res.Rows.Count > 0 Then
                Return GetStr(res.Rows(0)("PriceGroupID"))
            Else
                Return String.Empty
            End If
        Else
            Return GetStr(sqlHelper.ExecuteScalar("SELECT dbo.GetComponentPriceGroupStrict(@PARAM0)", componentID))
        End If
    End Function

    Public Shared Function GetCurrencyRate(ByVal CurrencyID As String, ByVal DateRequired As Date) As Double
        Dim sqlText As String = "SELECT exact.fGetCurencyRate(@PARAM0,@PARAM1)"
        Return GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, CurrencyID, DateRequired))
    End Function

    Public Shared Function CheckSystemAttribute(AttrID As String) As Boolean
        Return GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select IsSystem from Attributes where [ID]=@PARAM0", AttrID))
    End Function

    ''' <summary>
    ''' Copies the lookup definition stored on a system attribute into the lookup column and clears
    ''' its filter. This happens only when the attribute has a RowMember; otherwise the column is
    ''' left unchanged.
    ''' </summary>
    Public Shared Sub UpdateSystemAttrLookup(AttrID As String, ByVal lc As RKbaseLookupColumn)
        Dim sqlText As String
        sqlText = "select * from Attributes where [ID]=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, AttrID)
        If dt.Rows.Count > 0 Then
            Dim dr As DataRow = dt.Rows(0)
            If GetStr(dr("RowMember")) <> Nothing Then
                lc.RowMember = GetStr(dr("RowMember"))
                lc.DisplayedFields = GetStr(dr("DisplayedFields"))
                lc.BoundColumn = GetStr(dr("BoundColumn"))
                lc.ColumnHeaders = GetStr(dr("ColumnHeaders"))
                lc.ParentChildRelation = GetStr(dr("ParentChildRelation"))
                lc.Mode = GetInt(dr("Mode"))
                lc.Filter = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the two description outputs for an attribute value. They stay untouched when the
    ''' attribute, its RowMember or the matching row is missing, and each is set only when its field
    ''' name is present.
    ''' </summary>
    Public Shared Sub GetAttrDescriptions(AttrID As String, Value As String, ByRef Description As Object, ByRef Description2 As Object)
        Dim sqlText As String
        sqlText = "select * from Attributes where [ID]=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, AttrID)
        If dt.Rows.Count > 0 Then
            Dim dr As DataRow = dt.Rows(0)
            Dim Mode As Integer = GetInt(dr("Mode"))
            Dim RowMember As String = GetStr(dr("RowMember"))
            Dim BoundColumn As String = GetStr(dr("BoundColumn"))
            Dim DescField As String = GetStr(dr("DescField"))
            Dim DescField2 As String = GetStr(dr("DescField2"))
            ' In mode 2, DescField and DescField2 hold complete SQL statements, each run with
            ' Value as its only parameter, instead of column names.
            If Mode = 2 Then
                Description = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(DescField, Value))
                Description2 = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(DescField2, Value))
            Else
                If RowMember = Nothing Then Exit Sub
                ' Otherwise the value is looked up in the RowMember table by BoundColumn, and the
                ' descriptions are read from the columns that DescField and DescField2 name.
                sqlText = "select * from [" & Replace(RowMember, "]", "]]") & "] where [" & Replace(BoundColumn, "]", "]]") & "]=@PARAM0"
                dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, Value)
                If dt.Rows.Count > 0 Then
                    dr = dt.Rows(0)
                    If DescField <> Nothing Then Description = GetStr(dr(DescField))
                    If DescField2 <> Nothing Then Description2 = GetStr(dr(DescField2))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the formula text by ID and evaluates it for the component. Returns Nothing when the
    ''' formula does not exist.
    ''' </summary>
    Public Shared Function CalcFormula(ByVal componentID As String, ByVal formulaID As Integer)
        Dim dt As DataTable = GetFormula(formulaID, False)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim dr As DataRow = dt.Rows(0)
        Return CalcFormula(componentID, dr("Text"))
    End Function

    ''' <summary>
    ''' Gives the calculator the component's attributes, attribute details, code, descriptions and
    ''' type, then evaluates the formula text. Returns Nothing when the component does not exist.
    ''' </summary>
    Public Shared Function CalcFormula(ByVal componentID As String, ByVal formulaText As String)
        Dim dt As DataTable = GetComponent(componentID, False)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim bfc As New BaseFormulaCalc(MSSqlHelper.GlobalMSSqlHelper)
        bfc.AttrData = GetCompAttributes(componentID, False)
        bfc.AttrDetails = GetCompAttributesDetails(componentID)
        bfc.Value_ComponentCode = dt.Rows(0)("Name")
        bfc.Value_ComponentDesription = dt.Rows(0)("Description")
        bfc.Value_ComponentDesription2 = dt.Rows(0)("DescriptionEng")
        bfc.Value_ComponentType = dt.Rows(0)("Type")
        Return bfc.evaluate(formulaText)
    End Function

    ''' <summary>
    ''' Each counted day moves one day forward and then skips past a weekend it lands on; the start
    ''' date itself is never counted. Example: Friday plus 1 lands on Saturday, moves 2 more days
    ''' and gives Monday. A DaysToAdd of zero or less returns the date unchanged.
    ''' </summary>
    Public Shared Function AddWorkingDays(ByVal TheDate As Date, ByVal DaysToAdd As Integer) As Date
        For i As Integer = 0 To DaysToAdd - 1
            TheDate = TheDate.AddDays(1)
            If TheDate.DayOfWeek = DayOfWeek.Sunday Then
                TheDate = TheDate.AddDays(1)
            ElseIf TheDate.DayOfWeek = DayOfWeek.Saturday Then
                TheDate = TheDate.AddDays(2)
            End If
        Next
        Return TheDate
    End Function

    ''' <summary>
    ''' Scans every component that has a packing-use formula and returns the ID of the first one
    ''' whose formula evaluates true for ComponentID, or Nothing if none does. Inactive components
    ''' are included only when the Company setting is alrenor. The query has no ORDER BY, so when
    ''' several formulas match, which one wins depends on row order.
    ''' </summary>
    Public Shared Function FindGroupPackingID(ByVal ComponentID As String) As String
        Dim dt As DataTable
        Dim sqlText As String
        If SettingStr("Company") = "alrenor" Then
            sqlText = "select * from component where PackingUse_FormulaID is not null"
        Else
            sqlText = "select * from component where PackingUse_FormulaID is not null and [Status]=0"
        End If
        dt = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False)
        For Each dr As DataRow In dt.Rows
            Dim b As Boolean = GetBool(CalcFormula(ComponentID, GetInt(dr("PackingUse_FormulaID"))))
            If b Then
                Return dr("ID")
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetGroupPackingQtyFormula(ByVal GroupPackingID As String) As Integer
        Dim sqlText As String = "select PackingQty_FormulaID from Component where [ID]=@PARAM0"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, GroupPackingID))
    End Function

    ''' <summary>
    ''' Qty first holds the group packing's quantity formula ID, then that formula's result for the
    ''' component.
    ''' </summary>
    Public Shared Function GetGroupPackQty(ByVal ComponentID As String, ByVal GroupPackID As String) As Integer
        Dim Qty As Integer
        Qty = GetGroupPackingQtyFormula(GroupPackID)
        Qty = GetInt(CalcFormula(ComponentID, Qty))
        Return Qty
    End Function


End Class
