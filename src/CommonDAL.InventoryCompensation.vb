Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ExternalFunc
Imports RKbaseCommon.MSSqlHelper
Imports Itenso.TimePeriod

Partial Public Class CommonDAL

    ''' <summary>
    ''' ProcessQty is the divisor for each material's per-unit usage, so a zero ProcessQty gives a
    ''' zero ratio and no rows are written.
    ''' </summary>
    Public Shared Function CompensateOperDetlInventory(OperationDetailID As Long, ProcessQty As Double, ActualQty As Double, DepartmentID As Integer) As Boolean
        Dim dtInvOper As New DataTable
        Dim dr As DataRow
        Dim dt As DataTable

        ' ManufacUsed към ManufacComp може да не е до един residual 
        ' просто правя списъка от тези ManufacComp към ManufacUsed, които трябва да има за този OperationDetailID

        Dim q As Double
        ' qty and Qty are the same variable because VB identifiers ignore case; it holds the
        ' quantity still to compensate for the current material.
        Dim qty As Double
        Dim residualqty As Double
        Dim invoperID As Integer
        Dim Sign As Integer
        Dim SourceInvOper As DataRow
        Dim MfgLotID As Long
        Dim Qual As Integer

        ' The needed quality becomes @PARAM3 below, so stock rows whose Quality is higher are
        ' never picked.
        afFileLookUp("OperationDetail", MfgLotID, "MfgLotID", "ID", OperationDetailID)
        Dim stSQL As String = "select exact.fMfgLotNeededQuality(@PARAM0)"
        Qual = GetInt(GlobalMSSqlHelper.ExecuteScalar(stSQL, New Object() {MfgLotID}))

        Dim AlreadyComp As Double
        Dim currComp As Double

        ' Called with the ManufacComp code before any new row is built, so the rows written below
        ' come only from the current ProcessQty and ActualQty.
        ClearOperDetlInventory(OperationDetailID, "ManufacComp")

        'получено в производство от ManufacComp = ProcessQty- ActualQty !!!!
        currComp = ProcessQty - ActualQty

        ' Example: ProcessQty 10 and ActualQty 8 give Sign 1 and currComp 2; ActualQty 12 gives
        ' Sign -1 with the same currComp 2. When the two are equal, Sign is 0 and neither branch
        ' writes anything.
        Sign = Math.Sign(currComp)
        currComp = Math.Abs(currComp)

        ' Sums ManufacUsed quantity per material and entity type, and brings IsBasic from the
        ' detail's material list for the shortage check at the end.
        stSQL = "select EntityID,EntityType,Sum(i.Qty) as SumQty,m.IsBasic as IsBasic " &
                "from InventoryOperations i left join OperationDetailToMatl m on i.EntityID=m.MaterialCode " &
                "and i.OperationDetailID=m.OperationDetailID where i.OperationDetailID=@PARAM0 " &
                "and i.OperationCode='ManufacUsed' " &
               "group by i.EntityID,i.EntityType,m.IsBasic"

        dt = GlobalMSSqlHelper.LoadDataTable(stSQL, False, OperationDetailID)

        ' One manager on the helper's connection and transaction is reused, so each AddNew and
        ' Save pair below writes one record inside that transaction.
        Dim ds As New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
        ds.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
        ds.LoadRecord(0)

        For Each dr In dt.Rows
            If ProcessQty <> 0 Then
                ' Per-unit usage: SumQty 50 over ProcessQty 10 gives 5, so a difference of 2 needs
                ' 10.
                AlreadyComp = GetDbl(dr("SumQty")) / ProcessQty
            Else
                AlreadyComp = 0
            End If

            ' Option Compare Text makes this EntityType test case-insensitive.
            If dr("EntityType") = "Comp" Then
                ' Comp rounds the product, other types round the ratio first: with ratio 1/3 and
                ' currComp 3, Comp gets 1 while others get 0.99999999.
                qty = Math.Round(AlreadyComp * currComp, 8)
            Else
                AlreadyComp = Math.Round(AlreadyComp, 8)
                Qty = AlreadyComp * currComp
            End If

            If Sign > 0 Then
                'ManufacedComp към ManufacUsed е 1:1
                'минаваме по ManufacUsed записите и за всеки търсим residual от този продукт
                stSQL = "select i.*,0 as flag from InventoryOperations i where i.OperationDetailID=@PARAM0 and i.OperationCode='ManufacUsed' " &
                             " and i.EntityID=@PARAM1 " &
                            "union select i.*,1 as flag from InventoryOperations i " &
                             "where i.EntityID=@PARAM1 and isnull(i.Closed,'0')='0' and i.Status='1' " &
                             "and i.DepartmentID=@PARAM2 and i.SignQty>0 and i.SourceOperID is null and isnull(i.Quality,0)<=@PARAM3 " &
                            "order by flag,i.EntityID,i.Qty desc"
                ' Rows with flag 1 are loaded as well, but the loop below reads only flag 0 rows.
                dtInvOper = GlobalMSSqlHelper.LoadDataTable(stSQL, False, OperationDetailID, dr("EntityID"), DepartmentID, Qual)

                ' Takes the detail's ManufacUsed rows largest first, each capped by its own Qty
                ' until the need is spent.
                For Each r As DataRow In dtInvOper.Select("flag='0'", "EntityID,Qty Desc")
                    q = Math.Min(GetDbl(r("Qty")), Qty)
                    If q > 0 Then
                        ds.AddNew(True)
                        ds.DS.SafeSet(r("EntityType"), "InventoryOperations", "EntityType")
                        ds.DS.SafeSet(r("EntityID"), "InventoryOperations", "EntityID")
                        ds.DS.SafeSet(r("UnitCode"), "InventoryOperations", "UnitCode")
                        ds.DS.SafeSet("1", "InventoryOperations", "Status")
                        ds.DS.SafeSet(TelrariaCommon.GetServerDatePartCorrected, "InventoryOperations", "Date")
                        ds.DS.SafeSet(r("DepartmentID"), "InventoryOperations", "DepartmentID")
                        ds.DS.SafeSet("ManufacComp", "InventoryOperations", "OperationCode")
                        ds.DS.SafeSet(Sign * q, "InventoryOperations", "Qty")
                        ds.DS.SafeSet(Sign * q, "InventoryOperations", "SignQty")
                        ds.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID")
                        ds.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID")
                        ds.DS.SafeSet(CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy")
                        ds.DS.SafeSet(True, "InventoryOperations", "AutoGenerated")

                        ' Lot and quality come from the operation that the used row drew from;
                        ' when that lookup finds nothing, they stay unset.
                        afFileLookUp("InventoryOperations", SourceInvOper, "LotMasterID,MfgLotID,Quality", "ID", GetInt(r("SourceOperID")))
                        If SourceInvOper IsNot Nothing Then
                            ds.DS.SafeSet(SourceInvOper("LotMasterID"), "InventoryOperations", "LotMasterID")
                            ds.DS.SafeSet(SourceInvOper("MfgLotID"), "InventoryOperations", "MfgLotID")
                            ds.DS.SafeSet(SourceInvOper("Quality"), "InventoryOperations", "Quality")
                        End If
                        ds.Save()
                    End If
                    ' Runs for every visited row, including ones where q was zero and nothing was
                    ' saved.
                    LotHelper.SetInvOperClosedStatus(GetInt(r("SourceOperID")))
                    Qty = Qty - q
                    If Qty <= 0 Then
                        Exit For
                    End If
                Next
            ElseIf Sign < 0 Then
                'абстрахираме се от това 1:1
                stSQL = "select i.*,0 as flag from InventoryOperations i where i.OperationDetailID=@PARAM0 and i.OperationCode='ManufacUsed' " &
                             " and i.EntityID=@PARAM1 and isnull(i.Closed,'0')='0'" &
                            "union select i.*,1 as flag from InventoryOperations i " &
                             "where i.EntityID=@PARAM1 and isnull(i.Closed,'0')='0' and i.Status='1' " &
                             "and i.DepartmentID=@PARAM2 and i.SignQty>0 and i.SourceOperID is null and isnull(i.Quality,0)<=@PARAM3 " &
                            "order by flag,i.EntityID,i.Qty desc"
                dtInvOper = GlobalMSSqlHelper.LoadDataTable(stSQL, False, OperationDetailID, dr("EntityID"), DepartmentID, Qual)
                Dim qrow As DataRow
                ' Flag 0 rows, the detail's unclosed ManufacUsed rows, come before flag 1 rows,
                ' which are open department stock of the needed quality; within each group the
                ' larger Qty comes first.
                For Each qrow In dtInvOper.Rows
                    ' A used row is charged through the operation it drew from, while a stock row
                    ' is charged directly.
                    If qrow("flag") = 0 Then
                        invoperID = GetInt(qrow("SourceOperID"))
                    Else
                        invoperID = GetInt(qrow("ID"))
                    End If

                    ' q is capped by this available quantity and clamped at zero, so a source with
                    ' no stock left yields no row.
                    residualqty = GetDbl(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetInvOperAvailableQty2(@PARAM0,0)", New Object() {invoperID}))
                    q = Math.Min(residualqty, Qty)
                    q = Math.Max(q, 0)

                    If q > 0 Then
                        ds.AddNew(True)
                        ds.DS.SafeSet(qrow("EntityType"), "InventoryOperations", "EntityType")
                        ds.DS.SafeSet(qrow("EntityID"), "InventoryOperations", "EntityID")
                        ds.DS.SafeSet(qrow("UnitCode"), "InventoryOperations", "UnitCode")
                        ds.DS.SafeSet("1", "InventoryOperations", "Status")
                        ds.DS.SafeSet(TelrariaCommon.GetServerDatePartCorrected, "InventoryOperations", "Date")
                        ds.DS.SafeSet(qrow("DepartmentID"), "InventoryOperations", "DepartmentID")
                        ds.DS.SafeSet("ManufacComp", "InventoryOperations", "OperationCode")
                        ds.DS.SafeSet(Sign * q, "InventoryOperations", "Qty")
                        ds.DS.SafeSet(Sign * q, "InventoryOperations", "SignQty")
                        ds.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID")
                        ds.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID")
                        ds.DS.SafeSet(CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy")
                        ds.DS.SafeSet(True, "InventoryOperations", "AutoGenerated")

                        afFileLookUp("InventoryOperations", SourceInvOper, "LotMasterID,MfgLotID,Quality", "ID", invoperID)
                        ' Unlike the positive branch, this row records its source operation, so
                        ' the source's closed status can be updated on the next line.
                        ds.DS.SafeSet(invoperID, "InventoryOperations", "SourceOperID")
                        ds.DS.SafeSet(SourceInvOper("LotMasterID"), "InventoryOperations", "LotMasterID")
                        ds.DS.SafeSet(SourceInvOper("MfgLotID"), "InventoryOperations", "MfgLotID")
                        ds.DS.SafeSet(SourceInvOper("Quality"), "InventoryOperations", "Quality")
                        ds.Save()
                    End If
                    LotHelper.SetInvOperClosedStatus(invoperID)
                    Qty = Qty - q
                    If Qty <= 0 Then
                        Exit For
                    End If
                Next

                ' The 1e-7 tolerance absorbs rounding leftovers; shortages of materials that are
                ' neither basic nor Comp pass silently, and a throw stops work on any later
                ' materials.
                If qty > 0.0000001 And (GetBool(dr("IsBasic")) Or dr("EntityType") = "Comp") Then
                    Throw New Exception("Недостатъчно количество от продукт # " & dr("EntityID"))
                End If
            End If
        Next
    End Function

End Class
