' Posts monthly fixed-asset depreciation journals and provides account-key, journal-cleanup,
' lot-ordering and purchase-request posting helpers. AmortCounting loads the month's amortization
' rows and splits each asset's amount across its weighted expense accounts. It sums the amounts
' per account and dimension key and saves balanced MEAMO journals, after DeleteAmortCounting has
' removed the month's earlier ones. Every Delete* helper matches headers by journal code and an
' "MM-YY" reference built the same way AmortCounting builds its own. Option Compare Text makes the
' string = and <> comparisons here case-insensitive, and comparing a string to Nothing treats ""
' as equal to it.
Option Compare Text

Imports RKbaseCommon

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Reposts fixed-asset depreciation for the month of amortDate. In a closed period nothing is
    ''' deleted or posted. Otherwise the month's earlier MEAMO journals are deleted before posting, so
    ''' running it again replaces them rather than adding to them.
    ''' </summary>
    Public Shared Sub AmortCounting(amortDate As Date)
        Dim s As String
        Dim tbAct As DataTable
        ' Maps (expense account, dimension key) to a map of amortization account → summed amount.
        ' The dimension key is an Integer group ID, a String of dimensions, or Nothing. Tuple
        ' compares its items structurally, so rows with equal keys share one entry, but Integer 5
        ' and String "5" stay distinct.
        Dim dCredit As New Dictionary(Of Tuple(Of String, Object), Dictionary(Of String, Double))
        Dim dAcc As Dictionary(Of String, Double)
        Dim bNoAcc As Boolean
        Dim mtbAct As JournalHeader
        Dim ValAmt As Double
        ' Same shape as dCredit but keyed by (end account, dimension key), with inner keys that
        ' are expense accounts. It feeds the second set of journals.
        Dim dDebit As New Dictionary(Of Tuple(Of String, Object), Dictionary(Of String, Double))
        ' Groups the loaded rows by asset ID so that each asset's weighted split can be worked out
        ' over all of its rows together.
        Dim dDMA As New Dictionary(Of Integer, List(Of DataRow))
        Dim dr_l As List(Of DataRow)

        If IsYPClosed(amortDate) Then
            Return
        End If

        ' The first half gives one row per amortization entry, with accounts from fGetDMAAccKey
        ' and HasAllAccounts derived from all three being non-empty. The second half adds one row
        ' per weighted expense account, with HasAllAccounts forced to 1. In SQL Server NULLs sort
        ' last under DESC, so each asset's unweighted row follows its weighted rows.
        s = "SELECT ISNULL(v.HasAllAccounts,CASE WHEN v.AmtAccKey<>'' AND v.ExpAccKey<>'' AND v.EndAccKey<>'' THEN 1 ELSE 0 END) AS HasAllAccounts, 
        v.* FROM (SELECT NULL AS HasAllAccounts,d.Number,
        a.*,exact.fGetDMAAccKey(a.DMAID,'Amort') as AmtAccKey,
        exact.fGetDMAAccKey(a.DMAID,'Exp') as ExpAccKey,exact.fGetDMAAccKey(a.DMAID,'End') as EndAccKey,null as Weight,
        exact.fGetDMADimensions(d.FolderID) as Dimensions, exact.fGetDMADimGroupID(d.FolderID) as DimGroupID 
        FROM exact.DMAAmort a JOIN exact.DMA d ON a.DMAID=d.ID
        WHERE a.Date=@PARAM0 and a.Type='A'
        UNION ALL 
        SELECT 1 AS HasAllAccounts,d.Number,
        a.*,exact.fGetDMAAccKey(a.DMAID,'Amort') as AmtAccKey,f.AccKey as ExpAccKey,f.AccKey2 as EndAccKey,f.Weight,
        exact.fGetDMADimensions(d.FolderID) as Dimensions, exact.fGetDMADimGroupID(d.FolderID) as DimGroupID  
        FROM exact.DMAAmort a JOIN exact.DMA d ON a.DMAID=d.ID
        CROSS APPLY exact.fGetDMAExpAccKeys(a.DMAID) f 
        WHERE a.Date=@PARAM0 And a.Type='A') v
        ORDER BY v.[Weight] DESC"

        tbAct = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(s, False, amortDate)

        ' CorrAmount holds the share of Amount that is actually posted for each row, filled in by
        ' the split loop below.
        tbAct.Columns.Add("CorrAmount", GetType(Double))

        ' Every asset lacking an account is collected before throwing, so a single message lists
        ' them all. The month's postings are deleted only after this check, so a throw leaves the
        ' month's earlier MEAMO journals in place.
        Dim svals As String = ""
        For Each dr As DataRow In tbAct.Rows
            If CommonRes.GetBool(dr("HasAllAccounts")) = False Then
                svals &= If(svals <> "", ",", "") & CommonRes.GetStr(dr("Number"))
            End If

            ' Grouping happens in the same pass as the account check, so dDMA is complete before
            ' anything is deleted.
            If dDMA.ContainsKey(CommonRes.GetInt(dr("DMAID"))) Then
                dDMA(CommonRes.GetInt(dr("DMAID"))).Add(dr)
            Else
                dr_l = New List(Of DataRow)()
                dr_l.Add(dr)
                dDMA.Add(CommonRes.GetInt(dr("DMAID")), dr_l)
            End If
        Next

        If svals <> "" Then
            Throw New Exception($"За активи № {svals} не са дефинирани всички счетоводни сметки. Осчетоводяването не може да продължи!")
        End If

        DeleteAmortCounting(amortDate.Year, amortDate.Month)


        For Each iDMAID In dDMA.Keys
            dr_l = dDMA(iDMAID)
            ' An asset with a single row posts its whole Amount unchanged.
            If dr_l.Count = 1 Then
                dr_l(0)("CorrAmount") = dr_l(0)("Amount")
            ElseIf dr_l.Count > 1 Then
                ' Starts from the first row's Amount. Each weighted row's rounded share is
                ' subtracted from it, and a row whose weight reads as zero takes what remains.
                ' Because that row comes last, it gets the remainder. For example, Amount 100 with
                ' weights 70 and 20 gives 70, 20 and 10 to the unweighted row.
                Dim afterSubAmt As Double = CommonRes.GetDbl(dr_l(0)("Amount"))
                For Each dr In dr_l
                    If CommonRes.GetDbl(dr("Weight")) <> 0 Then
                        dr("CorrAmount") = ExternalFunc.afRound(CommonRes.GetDbl(dr("Amount")) * CommonRes.GetDbl(dr("Weight")) / 100.0, 2)
                        afterSubAmt -= dr("CorrAmount")
                    Else
                        dr("CorrAmount") = afterSubAmt
                    End If

                Next

            End If
        Next

        For Each rData As DataRow In tbAct.Rows
            ' Comparing with Nothing also rejects empty strings, so any row without all three
            ' accounts is left out of both journals.
            If CommonRes.GetStr(rData("AmtAccKey")) <> Nothing And CommonRes.GetStr(rData("ExpAccKey")) <> Nothing And CommonRes.GetStr(rData("EndAccKey")) <> Nothing Then
                Dim tpCredit As Tuple(Of String, Object), tpDebit As Tuple(Of String, Object)

                ' A dimension group ID takes precedence over the dimensions string. The key's
                ' runtime type (Integer or String) later decides whether FromDimensionGroup or
                ' FromXML builds the attributes.
                If CommonRes.GetInt(rData("DimGroupID")) <> 0 Then
                    tpCredit = New Tuple(Of String, Object)(CommonRes.GetStr(rData("ExpAccKey")), CommonRes.GetInt(rData("DimGroupID")))
                    tpDebit = New Tuple(Of String, Object)(CommonRes.GetStr(rData("EndAccKey")), CommonRes.GetInt(rData("DimGroupID")))
                ElseIf CommonRes.GetStr(rData("Dimensions")) <> Nothing Then
                    tpCredit = New Tuple(Of String, Object)(CommonRes.GetStr(rData("ExpAccKey")), CommonRes.GetStr(rData("Dimensions")))
                    tpDebit = New Tuple(Of String, Object)(CommonRes.GetStr(rData("EndAccKey")), CommonRes.GetStr(rData("Dimensions")))
                Else
                    tpCredit = New Tuple(Of String, Object)(CommonRes.GetStr(rData("ExpAccKey")), Nothing)
                    tpDebit = New Tuple(Of String, Object)(CommonRes.GetStr(rData("EndAccKey")), Nothing)
                End If

                ' Amounts for the same amortization account under the same key are summed, so
                ' several assets post as one line.
                If dCredit.ContainsKey(tpCredit) Then
                    If dCredit(tpCredit).ContainsKey(rData("AmtAccKey")) Then
                        dCredit(tpCredit)(rData("AmtAccKey")) += rData("CorrAmount")
                    Else
                        dCredit(tpCredit).Add(rData("AmtAccKey"), rData("CorrAmount"))
                    End If
                Else
                    dAcc = New Dictionary(Of String, Double)
                    dAcc.Add(rData("AmtAccKey"), rData("CorrAmount"))
                    dCredit.Add(tpCredit, dAcc)
                End If

                If dDebit.ContainsKey(tpDebit) Then
                    If dDebit(tpDebit).ContainsKey(rData("ExpAccKey")) Then
                        dDebit(tpDebit)(rData("ExpAccKey")) += rData("CorrAmount")
                    Else
                        dDebit(tpDebit).Add(rData("ExpAccKey"), rData("CorrAmount"))
                    End If
                Else
                    dAcc = New Dictionary(Of String, Double)
                    dAcc.Add(rData("ExpAccKey"), rData("CorrAmount"))
                    dDebit.Add(tpDebit, dAcc)
                End If
            End If

        Next

        Dim jdAttr As JournalDetailAttributeCollection
        ' Saves one journal per (expense account, dimension) key. Each amortization account is
        ' credited with its sum and the expense account is debited with the total, so the journal
        ' balances. Example: A1=30 and A2=20 under expense E gives credits of 30 and 20 and a
        ' debit of 50 to E.
        For Each t In dCredit.Keys
            jdAttr = New JournalDetailAttributeCollection()
            If t.Item2 IsNot Nothing Then
                If TypeOf t.Item2 Is Integer Then
                    jdAttr = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(t.Item2))
                Else
                    jdAttr = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(t.Item2))
                End If
            End If
            ValAmt = 0
            ' The header is dated the first of the month. Its reference is the two-digit month, a
            ' dash and the last two digits of the year, e.g. month 3 of a year ending in 24 gives
            ' "03-24", the value DeleteAmortCounting deletes by.
            mtbAct = New JournalHeader("MEAMO", Nothing, New Date(amortDate.Year, amortDate.Month, 1), "амортизации", amortDate.Month.ToString("00") & "-" & amortDate.Year.ToString().Substring(2), "1")

            For Each s1 In dCredit(t).Keys
                mtbAct.AddDetail(AccountHelper.CreditStr, s1, dCredit(t)(s1), dCredit(t)(s1), Nothing, 0, Nothing, jdAttr)
                ValAmt += dCredit(t)(s1)
            Next
            mtbAct.AddDetail(AccountHelper.DebitStr, t.Item1, ValAmt, ValAmt, Nothing, 0, Nothing, jdAttr)
            mtbAct.Save()

        Next

        ' The second pass works the same way, one journal per (end account, dimension) key. It
        ' credits each expense account with its sum and debits the end account with the total.
        For Each t In dDebit.Keys
            jdAttr = New JournalDetailAttributeCollection()
            If t.Item2 IsNot Nothing Then
                If TypeOf t.Item2 Is Integer Then
                    jdAttr = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(t.Item2))
                Else
                    jdAttr = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(t.Item2))
                End If
            End If
            ValAmt = 0
            mtbAct = New JournalHeader("MEAMO", Nothing, New Date(amortDate.Year, amortDate.Month, 1), "амортизации", amortDate.Month.ToString("00") & "-" & amortDate.Year.ToString().Substring(2), "1")

            For Each s1 In dDebit(t).Keys
                mtbAct.AddDetail(AccountHelper.CreditStr, s1, dDebit(t)(s1), dDebit(t)(s1), Nothing, 0, Nothing, jdAttr)
                ValAmt += dDebit(t)(s1)
            Next
            mtbAct.AddDetail(AccountHelper.DebitStr, t.Item1, ValAmt, ValAmt, Nothing, 0, Nothing, jdAttr)
            mtbAct.Save()
        Next
    End Sub
    Public Shared Function GetAccDescription(AccKey As String, yr As Integer, companyID As Integer) As String
        Dim tbAcc As DataTable
        ' A company ID of 0 is read as company 1. When no account row is found, Nothing is
        ' returned.
        If companyID = 0 Then companyID = 1
        tbAcc = AccountDAL.GetAccount(yr, AccKey, companyID)
        If tbAcc.Rows.Count > 0 Then
            Return CommonRes.GetStr(tbAcc.Rows(0)("AccountDescription"))
        End If
        Return Nothing
    End Function
    Public Shared Function GetAccGroupDescription(AccGroupID As Integer) As String
        ' Returns whatever CommonRes.GetStr makes of the scalar result, including when no
        ' AccGroups row matches.
        Return CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select Name from AccGroups where ID=@PARAM0", AccGroupID))
    End Function
    Public Shared Function GetAccKeyWithWrhNumber(AccKey As String, WrhNumber As Integer) As String
        ' Matches keys that already end in "/" plus two digits after at least eleven characters;
        ' such keys are returned unchanged.
        Dim rxAcc As New System.Text.RegularExpressions.Regex(".{11}/\d\d$")
        Select Case AccKey
            ' Under text comparison this case also catches "", so null and empty keys are returned
            ' as they are.
            Case Nothing

            Case Else
                If Not rxAcc.IsMatch(AccKey) Then
                    If WrhNumber > 0 Then
                        If WrhNumber > 0 Then
                            ' The warehouse number is padded to two digits, e.g. key "302" with
                            ' warehouse 5 becomes "302/05". Non-positive numbers add nothing.
                            AccKey &= "/" & WrhNumber.ToString("00")
                        End If
                    End If
                End If
        End Select

        Return AccKey
    End Function
    ''' <summary>
    ''' Tries the Materials key first, then Production, then Stock. Only Production and Stock keys
    ''' get the warehouse suffix, and a Materials key is returned as found.
    ''' </summary>
    Public Shared Function GetEntityMaterialKey(EntityType As String, EntityID As String, Optional WrhNum As Integer = 1) As String
        GetEntityMaterialKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Materials")
        If GetEntityMaterialKey = Nothing Then
            GetEntityMaterialKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Production")
            GetEntityMaterialKey = GetAccKeyWithWrhNumber(GetEntityMaterialKey, WrhNum)
        End If
        ' GetAccKeyWithWrhNumber passes Nothing through, so a missing Production key still leads
        ' on to the Stock lookup.
        If GetEntityMaterialKey = Nothing Then
            GetEntityMaterialKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Stock")
            GetEntityMaterialKey = GetAccKeyWithWrhNumber(GetEntityMaterialKey, WrhNum)
        End If

    End Function
    ''' <summary>
    ''' Uses the same Materials → Production → Stock fallback for a given company, without any
    ''' warehouse suffix.
    ''' </summary>
    Public Shared Function GetEntityMaterialKey2(EntityType As String, EntityID As String, CompanyID As Integer) As String
        GetEntityMaterialKey2 = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Materials", CompanyID)
        If GetEntityMaterialKey2 = Nothing Then GetEntityMaterialKey2 = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Production", CompanyID)
        If GetEntityMaterialKey2 = Nothing Then GetEntityMaterialKey2 = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Stock", CompanyID)
    End Function
    Public Shared Sub ShowProgress(msg As String, total As Integer, ByRef n As Integer)
        ' Raises the progress event with no sender. n is passed ByRef, but this method does not
        ' change it.
        CommonRes.OnProgresFeedBack(Nothing, New CommonRes.ProgressFeedBackEventArgs(msg, total, n))
    End Sub
    Public Shared Sub DeleteMECostCounting(yr As Integer, mn As Integer)
        Dim s As String
        ' Deletes every MECOS header for the "MM-YY" reference. Only the last two year digits are
        ' used, the same format the journals are saved with.
        s = "delete from GLJournalHeader where JournalCode='MECOS' and Reference='" & mn.ToString("00") & "-" & yr.ToString().Substring(2) & "'"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s)
    End Sub
    Public Shared Sub DeleteMEScrapCounting(yr As Integer, mn As Integer)
        Dim s As String
        s = "delete from GLJournalHeader where JournalCode='MESCR' and Reference='" & mn.ToString("00") & "-" & yr.ToString().Substring(2) & "'"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s)
    End Sub
    Public Shared Sub DeleteMESupCounting(yr As Integer, mn As Integer)
        Dim s As String
        s = "delete from GLJournalHeader where JournalCode='MESUP' and Reference='" & mn.ToString("00") & "-" & yr.ToString().Substring(2) & "'"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s)
    End Sub
    Public Shared Sub DeleteMEInprocCounting(yr As Integer, mn As Integer)
        Dim s As String
        s = "delete from GLJournalHeader where JournalCode='MEINP' and Reference='" & mn.ToString("00") & "-" & yr.ToString().Substring(2) & "'"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s)
    End Sub
    Public Shared Sub DeleteAmortCounting(yr As Integer, mn As Integer)
        Dim s As String
        s = "delete from GLJournalHeader where JournalCode='MEAMO' and Reference='" & mn.ToString("00") & "-" & yr.ToString().Substring(2) & "'"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s)
    End Sub
    Public Shared Sub DeleteReEvalCurrCounting(yr As Integer, mn As Integer)
        Dim s As String
        ' The same reference format applied to REEVC currency revaluation journals.
        s = "delete from GLJournalHeader where JournalCode='REEVC' and Reference='" & mn.ToString("00") & "-" & yr.ToString().Substring(2) & "'"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s)
    End Sub
    Public Shared Function WeightedPriceMonth(AccKey As String, year As Integer, month As Integer, companyID As Integer) As Double
        ' These overloads pass the global SQL helper through to AccountDAL and add no logic of
        ' their own.
        Return AccountDAL.WeightedPriceMonth(MSSqlHelper.GlobalMSSqlHelper, AccKey, year, month, companyID)
    End Function
    Public Shared Function WeightedPriceMonth(AccKey As String, EntityID As String, year As Integer, month As Integer, companyID As Integer) As Double
        Return AccountDAL.WeightedPriceMonth(MSSqlHelper.GlobalMSSqlHelper, AccKey, EntityID, year, month, companyID)
    End Function
    Public Shared Function WeightedPricePeriod(AccKey As String, EntityID As String, dtFirst As Date, dtLast As Date, companyID As Integer) As Double
        Return AccountDAL.WeightedPricePeriod(MSSqlHelper.GlobalMSSqlHelper, AccKey, EntityID, dtFirst, dtLast, companyID)
    End Function
    ''' <summary>
    ''' Orders manufacturing lots for sorting. Lots with the same entity type and ID are equal. A
    ''' lot whose entity appears in the other's MData sorts before it, and RunNo settles every other
    ''' case. Only the first test compares EntityType.
    ''' </summary>
    Public Shared Function CompareMfgLot(a As MfgLotData, b As MfgLotData) As Integer
        If a.EntityType = b.EntityType And a.EntityID = b.EntityID Then
            Return 0
        End If
        For Each mlt1 In b.MData
            If mlt1.EntityID = a.EntityID Then Return -1
        Next
        For Each mlt1 In a.MData
            If mlt1.EntityID = b.EntityID Then Return 1
        Next
        Return a.RunNo.CompareTo(b.RunNo)
    End Function
    Public Function WarehouseOperPost(ds As RKbaseDataSet) As Boolean
        ' Always reports success and posts nothing.
        Return True
    End Function
    ''' <summary>
    ''' Spreads each received quantity over the open, approved purchase-request lines for the same
    ''' entity. Every allocation is recorded in the instance transaction table with the detail ID as
    ''' SourceID.
    ''' </summary>
    Public Function ReceiptToPORequestPost(ds As RKbaseDataSet) As Boolean
        Dim s As String
        Dim cmd As New System.Data.SqlClient.SqlCommand()
        Dim drR As DataRow, drD As DataRow, drTD As DataRow
        Dim dMatl1, QtyRecRel As Double
        Dim dQtyReq As Double
        Dim tbReq As New DataTable
        cmd.Connection = mConn
        cmd.Transaction = mTrans

        Try

            InitTrans()
            ' Called with the receipt ID before any new POReq records are added for that receipt.
            UndoTrans("POReq", ds.SafeGet("Receipt", "ReceiptID", 0), Nothing)

            For Each drR In ds.Tables("ReceiptToRelease").Rows
                If drR.RowState = DataRowState.Deleted Then Continue For
                ' Deleted and rejected receipt lines allocate nothing.
                If CommonRes.GetBool(drR("Rejected")) Then Continue For
                tbReq.Rows.Clear()
                ' Lines with status 'Y' come before 'N'. Only lines with ReceivedQty below Qty
                ' (rounded to five places) are candidates.
                s = "SELECT pd.* FROM PORequestDetail  as pd" &
                        " JOIN PORequestMaster as pm ON pd.PORequestMasterID=pm.PORequestMasterID" &
                        " WHERE EntityID=@PARAM0 and not pm.ApprovedOn is null and (pd.Status='N' or pd.Status='Y') and round(isnull(pd.ReceivedQty,0),5)<round(pd.Qty,5)" &
                        " ORDER BY pd.Status DESC"
                MSSqlHelper.GlobalMSSqlHelper.FillDataTable(tbReq, s, False, ds.SafeGet("EntityID", drR))
                dMatl1 = ds.SafeGet("Qty", drR)
                For Each drD In tbReq.Rows
                    QtyRecRel = CommonRes.GetDbl(drD("Qty")) - CommonRes.GetDbl(drD("ReceivedQty"))
                    ' Greedy allocation: each line takes the smaller of its outstanding quantity
                    ' and what is left of the receipt. Example: a receipt of 8 against outstanding
                    ' 5 and 10 gives 5, then 3, then stops.
                    dQtyReq = Math.Min(QtyRecRel, dMatl1)

                    s = "UPDATE PORequestDetail SET ReceivedQty=isnull(ReceivedQty,0) + @PARAM0 WHERE PORequestDetailID=@PARAM1"
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, dQtyReq, CommonRes.GetInt(drD("PORequestDetailID")))
                    drTD = mtbTrans.NewRow
                    drTD("Tran ID") = "POReq"
                    drTD("MasterID") = ds.SafeGet("Receipt", "ReceiptID", 0)
                    drTD("Quantity") = dQtyReq
                    drTD("SourceID") = CommonRes.GetInt(drD("PORequestDetailID"))
                    drTD("Process Date") = Date.Now
                    AddTrans(drTD)
                    dMatl1 -= dQtyReq

                    ' Rounding to five places stops floating residue from driving allocations of
                    ' near-zero amounts.
                    If ExternalFunc.afRound(dMatl1, 5) <= 0 Then Exit For

                Next


            Next

        Catch ex As Exception
            ' Any error is shown to the user and reported as False; no rollback happens in this
            ' method.
            ErrHandler.ShowErr(ex, "")
            Return False
        End Try
        Return True
    End Function
    Public Function CheckLotForMfgFinished(LotMasterID As Integer) As Boolean
        Dim s As String
        ' Counts the lot's mandatory, non-QC operations that are still blank, Active, Ready or
        ' Started; a count of zero means manufacturing is finished.
        s = "select count(*) from OperationDetail o,LotMaster l,OperationDef d where l.MfgLotID=o.MfgLotID and o.OperationID=d.OperationID and 
            isnull(o.Status,'') in ('','Active','Ready','Started') and isnull(o.IsOptional,0)=0  and isnull(d.IsQC,0)=0 
            and l.LotMasterID=@PARAM0"
        If CommonRes.GetInt(LocalSqlHelper.ExecuteScalar(s, LotMasterID)) > 0 Then Return False
        Return True
    End Function
    Public Shared Function CheckMfgLotCompBegin(ds As RKbaseDataSet) As Boolean
        ' When there is no begin component or no previous lot, there is nothing to check and the
        ' lot passes.
        If ds.SafeGet("MfgLot", "ComponentBegin", 0) = Nothing OrElse
            ds.SafeGet("MfgLot", "PrevMfgLotID", 0) = Nothing Then
            Return True
        Else
            Dim tb As DataTable
            Dim s As String
            s = "select * from MfgLot where MfgLotID=@PARAM0"
            tb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(s, False, ds.SafeGet("MfgLot", "PrevMfgLotID", 0))
            If tb.Rows.Count > 0 Then
                ' The begin component must match the previous lot's ComponentFinish unless that
                ' lot is in status CloseUsr or InCompStop. A missing previous lot row also passes.
                If ds.SafeGet("MfgLot", "ComponentBegin", 0) <> CommonRes.GetStr(tb.Rows(0)("ComponentFinish")) AndAlso
                    Not CommonRes.InList(CommonRes.GetStr(tb.Rows(0)("LotStatus")), "CloseUsr", "InCompStop") Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function
End Class
