' Posts an approved packing note into sales order releases, builds production lot numbers, and
' draws group-packing materials out of stock. PackingNotePosting first folds the quantity of each
' removed release back into the blanket release and deletes it. It then creates, updates or
' deletes one SalesOrderRelease per packing note detail through an RKbaseDSManager, writes new
' release IDs back to the detail and its GroupPacking rows, and notifies one department.
' GetProductionLotNo picks a lot number layout from which component attributes exist and which
' pattern the source lot matches. GetGroupPacks turns each group-packing component of an operation
' into negative InventoryOperations taken from open stock in ascending ID order.
Option Compare Text
Imports System.ServiceModel
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports CustCommon.CustCommonRes
Imports System.Text.RegularExpressions
Imports System.Linq
Imports CustCommon.TransportHelper.TransportNote
Partial Public Class AlrenorCommon
   Inherits TelrariaCommon
   ''' <summary>
   ''' The release work runs only when the header status is APPR, and Option Compare Text makes that
   ''' check case-insensitive. UpdatePackingNoteStatus is called and True is returned on every path.
   ''' Deleted detail rows are read through their Original version, so ds must still hold its row
   ''' states.
   ''' </summary>
   Public Function PackingNotePosting(ds As RKbaseDataSet, deletedSORel As List(Of String)) As Boolean
      Dim m As New RKbaseDSManager(Connection, Transaction)
      m.Init("OrderProcessing", "SalesOrder", New CommonCalcs())
      Dim SHID As Integer
      ' first is True only for the first LoadRecord call in the loop and False for every later
      ' one.
      Dim first As Boolean = True
      If ds.SafeGet("PackingNoteHeader", "Status", 0) = "APPR" Then

         For Each d As String In deletedSORel
            ' A removed non-blanket release (a NULL IsBlanket counts as 0) adds its ReleaseQty to
            ' the blanket release of the same SalesOrderDetail, e.g. blanket 100 plus removed 30
            ' gives 130. The update must run before the delete because it reads the removed row.
            ' When there is no blanket row, nothing is updated and the quantity leaves with the
            ' delete.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update s1 set ReleaseQty=s1.ReleaseQty+s2.ReleaseQty  from 
                exact.SalesOrderRelease s1 join exact.SalesOrderRelease s2 on s1.SalesOrderDetailID=s2.SalesOrderDetailID
                where s2.SalesOrderReleaseID=@PARAM0 and s1.IsBlanket=1 and isnull(s2.IsBlanket,0)=0", d)
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("delete from SalesOrderRelease where SalesOrderReleaseID=@PARAM0", d)
         Next
         'push release and 
         For Each dr As DataRow In ds.Tables("PackingNoteDetail").Rows
            If dr.RowState <> DataRowState.Deleted Then
               ' GetStr turns a NULL release ID into an empty string, so an empty value marks a
               ' detail that is not yet tied to any release.
               If CommonRes.GetStr(dr("SalesOrderReleaseID")) = "" Then
                  'Add to new release
                  SHID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select SalesOrderHeaderID from SalesOrderDetail WHERE SalesOrderDetailID=@PARAM0", dr("SalesOrderDetailID")))
                  m.LoadRecord(CInt(SHID), first)
                  first = False
                  Dim rel As DataRow = m.DS.Tables("SalesOrderRelease").NewRow
                  rel("SalesOrderDetailID") = dr("SalesOrderDetailID")
                  rel("ReleaseQty") = dr("Qty")
                  rel("IsBlanket") = 0
                  rel("Priority") = 2
                  rel("EntityID") = dr("EntityID")
                  rel("ManufactStatus") = "M"
                  ' The price is copied only when it is positive; otherwise the new row keeps its
                  ' default.
                  If CommonRes.GetDbl(dr("UnitPrice")) > 0 Then rel("UnitPrice") = dr("UnitPrice")
                  m.DS.Tables("SalesOrderRelease").Rows.Add(rel)
                  m.Save()
                  ' The release ID is read from rel only after m.Save(), then written both to dr
                  ' and to the database row.
                  dr("SalesOrderReleaseID") = rel("SalesOrderReleaseID")
                  MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update PackingNoteDetail set SalesOrderReleaseID=@PARAM1 where ID=@PARAM0", dr("ID"), rel("SalesOrderReleaseID"))
                  ' The GroupPacking rows of this detail follow the same release ID that was just
                  ' set on dr.
                  MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update GroupPacking set SalesOrderReleaseID=@PARAM1 where PackingNoteDetailID=@PARAM0", dr("ID"), dr("SalesOrderReleaseID"))
               Else
                  SHID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select SalesOrderHeaderID from SalesOrderDetail WHERE SalesOrderDetailID=@PARAM0", dr("SalesOrderDetailID")))
                  m.LoadRecord(CInt(SHID), first)
                  first = False
                  ' The release is looked up only inside the order just loaded; unless exactly one
                  ' row matches, nothing is changed.
                  Dim rels = m.DS.Tables("SalesOrderRelease").Select(String.Format("SalesOrderReleaseID='{0}'", dr("SalesOrderReleaseID")))
                  If rels.Length = 1 Then
                     Dim rel As DataRow = rels(0)
                     rel("ReleaseQty") = dr("Qty")
                     rel("EntityID") = dr("EntityID")
                     ' Unlike a new release, a price that is not positive here clears UnitPrice to
                     ' NULL.
                     If CommonRes.GetDbl(dr("UnitPrice")) > 0 Then rel("UnitPrice") = dr("UnitPrice") Else rel("UnitPrice") = DBNull.Value
                     m.Save()
                     MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update GroupPacking set SalesOrderReleaseID=@PARAM1 where PackingNoteDetailID=@PARAM0", dr("ID"), dr("SalesOrderReleaseID"))
                  End If

               End If

            Else
               ' No LoadRecord runs in this branch, so the search uses whichever order an earlier
               ' detail row loaded last. The release is deleted only if it is found there.
               If CommonRes.GetStr(dr("SalesOrderReleaseID", DataRowVersion.Original)) <> "" Then
                  Dim rels = m.DS.Tables("SalesOrderRelease").Select(String.Format("SalesOrderReleaseID='{0}'", dr("SalesOrderReleaseID", DataRowVersion.Original)))
                  If rels.Length = 1 Then
                     Dim rel As DataRow = rels(0)
                     rel.Delete()
                     m.Save()
                  End If
               End If
            End If

         Next
         ' Each employee listed for department 3002 receives a View warning that carries the
         ' header ID in its text and as its link key.
         Dim tbc As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select EmployeeNo FROM DepartmentMOL WHERE DepartmentID=@PARAM0", False, 3002)
         For Each dr As DataRow In tbc.Rows
            WarningHelper.SendWarning(CommonDAL.WarningType.View, "PackingNote", "OrderProcessing", "PackingNoteHeader.ID", CommonRes.GetInt(dr("EmployeeNo")), 0, False, 0, String.Format("Заявка за заготовка № {0} е одобрена.", ds.SafeGet("PackingNoteHeader", "ID", 0)), ds.SafeGet("PackingNoteHeader", "ID", 0))
         Next
         ' The approver and time are stamped only while ApprovedBy is still empty, so a later
         ' posting keeps the first approver.
         If ds.SafeGet("PackingNoteHeader", "ApprovedBy", 0) = Nothing Then
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update PackingNoteHeader set ApprovedBy=@PARAM1,ApprovedOn=GETDATE() where ID=@PARAM0", ds.SafeGet("PackingNoteHeader", "ID", 0), CommonRes.CurrentUser.EmployeeID)
         End If
      End If
      UpdatePackingNoteStatus(Nothing, ds.SafeGet("PackingNoteHeader", "ID", 0))
      Return True
   End Function
   ''' <summary>
   ''' Starts from the warehouse's default lot number and replaces it only when a rule below
   ''' applies. A component with LOT_CODE and LC_CLIENT first reuses an existing packing-note
   ''' LotCode, then tries the SourceLotNo patterns. One with LOT_CODE but no LC_CLIENT gets a
   ''' day-of-year code. A component without LOT_CODE changes the result only when its category is
   ''' SEMI.
   ''' </summary>
   Public Shared Function GetProductionLotNo(CompID As String, MfgLotID As Long, MfgDate As DateTime,
                                             Shift As Integer, WarehouseID As Integer, SourceLotNo As String) As String
      Dim d1, d2 As Integer
      Dim retLN As String = CommonDAL.GetDefaultLotNo(WarehouseID)
      If CommonDAL.GetComponentAttributeValue(CompID, "LOT_CODE") <> Nothing Then
         If CommonDAL.GetComponentAttributeValue(CompID, "LC_CLIENT") <> Nothing Then
            ' Follows the lot to its manufacturing order, then to the release and the packing note
            ' detail. With no ORDER BY, any matching LotCode may be returned.
            Const selstr = "select top 1 p.LotCode from PackingNoteDetail p,MfgOrder2Release mr,MfgOrder2MfgLot ml 
                where p.SalesOrderReleaseID=mr.SalesOrderReleaseID  and mr.MfgOrderID=ml.MfgOrderID and ml.MfgLotID=@PARAM0"
            Dim RetVal = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(selstr, MfgLotID))
            If RetVal <> "" Then Return RetVal
            ' For "05/123-2", d1 = 5 from the first two characters and d2 = 123 from characters 3
            ' to 5, giving "L05.<LC_PRODUCT>.<LC_PACK>.<LC_CAP>.<LC_CLIENT>.<LC_YEAR>.123".
            If SourceLotNo <> Nothing AndAlso Regex.IsMatch(SourceLotNo, "^0\d/\d{3}(-\d+)?$") Then
               If Int32.TryParse(SourceLotNo.Substring(3, 3), d2) AndAlso Int32.TryParse(SourceLotNo.Substring(0, 2), d1) Then
                  retLN = "L" & d1.ToString("00") & "." & CommonDAL.GetComponentAttributeValue(CompID, "LC_PRODUCT") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_PACK") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_CAP") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_CLIENT") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR") & "." &
                                 d2.ToString("000")
               End If
            ElseIf SourceLotNo <> Nothing AndAlso
                  Regex.IsMatch(SourceLotNo, "^\d{2,4}\.\d{2}\.\d{2}\.\w\.\d{1,3}\.\d$") Then
               ' The three characters start five from the end: "2024.05.12.A.123.1" yields "123".
               ' A shorter middle group such as "A.7.1" yields "A.7", TryParse fails and the
               ' default lot number stays.
               If Int32.TryParse(SourceLotNo.Substring(SourceLotNo.Length - 5, 3), d2) Then
                  ' The leading two-digit part comes from GetDummyLotNo for LC_YEAR and d2, not
                  ' from the source lot.
                  Dim s = "L" & CInt(GetDummyLotNo(CompID, CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR"), d2)).ToString("00") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_PRODUCT") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_PACK") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_CAP") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_CLIENT") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR") & "." &
                              d2.ToString("000")
                  retLN = s
               End If
            ElseIf SourceLotNo <> Nothing AndAlso
                  Regex.IsMatch(SourceLotNo, "^\d{2}\.\d{2,4}\.\d{2}\.\d{2}\.\w\.\d{1,3}\.\d$") Then
               If Int32.TryParse(SourceLotNo.Substring(SourceLotNo.Length - 5, 3), d2) Then
                  ' The two-digit source prefix is copied as it stands, instead of being computed
                  ' by GetDummyLotNo.
                  retLN = "L" & SourceLotNo.Substring(0, 2) & "." & CommonDAL.GetComponentAttributeValue(CompID, "LC_PRODUCT") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_PACK") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_CAP") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_CLIENT") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR") & "." &
                                 d2.ToString("000")
               End If
            ElseIf SourceLotNo <> Nothing AndAlso
                  Regex.IsMatch(SourceLotNo, "^\d{2,4}\.\d{2}\.\w\.\d{1,3}\.\d$") Then
               If Int32.TryParse(SourceLotNo.Substring(SourceLotNo.Length - 5, 3), d2) Then
                  ' This layout and the next one leave out LC_CAP.
                  Dim s = "L" & CInt(GetDummyLotNo(CompID, CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR"), d2)).ToString("00") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_PRODUCT") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_PACK") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_CLIENT") & "." &
                              CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR") & "." &
                              d2.ToString("000")
                  retLN = s
               End If
            ElseIf SourceLotNo <> Nothing AndAlso
                  Regex.IsMatch(SourceLotNo, "^\d{2}\.\d{2,4}\.\d{2}\.\w\.\d{1,3}\.\d$") Then
               If Int32.TryParse(SourceLotNo.Substring(SourceLotNo.Length - 5, 3), d2) Then
                  retLN = "L" & SourceLotNo.Substring(0, 2) & "." & CommonDAL.GetComponentAttributeValue(CompID, "LC_PRODUCT") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_PACK") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_CLIENT") & "." &
                                 CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR") & "." &
                                 d2.ToString("000")
               End If
            End If
         Else
            ' Day-of-year layout: for day 45, shift 2 and LOT_CODE "X", the result is
            ' "<nn>.X.45.2", where nn comes from GetDummyLotNo.
            Dim s = CInt(GetDummyLotNo(CompID, CommonDAL.GetComponentAttributeValue(CompID, "LC_YEAR"), MfgDate.DayOfYear)).ToString("00") & "." &
                              (CommonDAL.GetComponentAttributeValue(CompID, "LOT_CODE") + "." + MfgDate.DayOfYear.ToString() + "." + Shift.ToString())

            retLN = s
         End If
      Else
         If CommonDAL.GetProductCategoryCode(CompID) = "SEMI" Then
            ' SEMI components pass the calendar year instead of LC_YEAR, and the result ends with
            ' the component ID and the day of year.
            Dim s = GetDummyLotNo(CompID, MfgDate.Year, MfgDate.DayOfYear).ToString("00") & "." + CompID + "." + MfgDate.DayOfYear.ToString()
            retLN = s
         End If
      End If

      ' An empty attribute leaves ".." behind, and a single pass collapses it. Three dots in a row
      ' become two, not one.
      Return retLN.Replace("..", ".")
   End Function
   ''' <summary>
   ''' Needs QtyPerComponent × ContainerQty of each component, taken from open positive receipts in
   ''' the department whose quality is at most NeededQuality and whose date is not after ManufacDate
   ''' (or the server date). On the first component that is not fully covered it sets InsuffMatl and
   ''' returns False, unless GetAvailableOnly is set. Rows saved for earlier components stay in
   ''' place.
   ''' </summary>
   Public Shared Function GetGroupPacks(OperationDetailID As Long, ContainerID As Integer, ContainerQty As Double, DepartmentID As Integer, NeededQuality As Integer,
                                       ByRef InsuffMatl As String, Optional GetAvailableOnly As Boolean = False, Optional ManufacDate As Date = Nothing) As Boolean
      Dim selstr As String
      Dim m As New RKbaseCommon.RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
      m.Init("Manufacturing", "InventoryOperations", New CommonCalcs())
      ' Loading record 0 gives an empty working set for the AddNew calls below.
      m.LoadRecord(0, True)
      selstr = "select distinct g.*,exact.GetEntityUnitCode(g.EntityType,g.EntityID) as UnitCode 
            from GroupPacking g join MfgOrder2Release mr on g.SalesOrderReleaseID=mr.SalesOrderReleaseID
            join MfgOrder2MfgLot ml on mr.MFgOrderID=ml.MfgOrderID 
            join OperationDetail o on ml.MfgLotID=o.MfgLotID and o.ID=@PARAM0
            left join ComponentAttr ca on ca.ComponentID=g.EntityID and ca.AttrID='TECH_TAG' where isnull(ca.Value,'')<>'01'"

      Dim gptb As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(selstr, False, OperationDetailID)
      For Each dr As DataRow In gptb.Rows
         Dim qty0 As Double = GetDbl(dr("QtyPerComponent")) * ContainerQty
         ' Quantities in this unit code are rounded up: 0.25 × 10 = 2.5 becomes 3.
         If GetStr(dr("UnitCode")) = "бр" Then qty0 = Math.Ceiling(qty0)
         selstr = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null 
                and isnull(Quality,0)<=@PARAM2 and Date<=@PARAM3 Order By [ID]"
         Dim tb As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(selstr, False, dr("EntityID"), DepartmentID, NeededQuality, If(ManufacDate <> Nothing, ManufacDate, GetServerDatePart))
         For Each dr1 As DataRow In tb.Rows
            Dim availableqty As Double = LotHelper.GetInvOperAvailableQty(dr1("ID"))
            ' Sources with no real quantity left are skipped; the small threshold absorbs
            ' floating-point remainders.
            If availableqty > 0.0000001 Then
               Dim QtyTaken As Double
               If qty0 <= availableqty Then
                  QtyTaken = qty0
               Else
                  QtyTaken = availableqty
               End If
               m.AddNew(True)
               m.DS.SafeSet(dr("EntityType"), "InventoryOperations", "EntityType", 0)
               m.DS.SafeSet(dr("EntityID"), "InventoryOperations", "EntityID", 0)
               m.DS.SafeSet(dr("UnitCode"), "InventoryOperations", "UnitCode", 0)
               m.DS.SafeSet("1", "InventoryOperations", "Status", 0)
               If ManufacDate <> Nothing Then
                  m.DS.SafeSet(ManufacDate, "InventoryOperations", "Date", 0)
               Else
                  m.DS.SafeSet(GetServerDatePart, "InventoryOperations", "Date", 0)
               End If
               m.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
               m.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
               m.DS.SafeSet(QtyTaken, "InventoryOperations", "Qty", 0)
               ' Qty is positive and SignQty negative, so the row is an issue that points back to
               ' its source through SourceOperID.
               m.DS.SafeSet(-QtyTaken, "InventoryOperations", "SignQty", 0)
               m.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
               m.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
               m.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
               m.DS.SafeSet(dr1("ID"), "InventoryOperations", "SourceOperID", 0)
               If ContainerID > 0 Then
                  m.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID", 0)
               End If
               m.Save()
               ' Called on the source after each draw, whether the draw took all of its quantity
               ' or only part.
               LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(dr1("ID")))
               ' Subtracting the full available quantity can drive qty0 below zero: need 3 with 5
               ' available takes 3 and leaves -2, and the check below then stops the loop.
               qty0 -= availableqty
            End If
            If qty0 < 0.000001 Then
               Exit For
            End If
         Next
         ' With GetAvailableOnly, a shortfall is ignored and the next component is handled.
         If qty0 > 0.0000001 And Not GetAvailableOnly Then
            InsuffMatl = dr("EntityID")
            Return False
         End If
      Next
      Return True
   End Function
   Public Shared Function HasLotCode(EntityID As String) As Boolean
      ' GetStr turns a missing row or NULL into an empty string, and Option Compare Text treats
      ' that as equal to Nothing, so only a non-empty LOT_CODE value returns True.
      If GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select Value from ComponentAttr where AttrID='LOT_CODE' and ComponentID=@PARAM0", EntityID)) <> Nothing Then Return True Else Return False
   End Function

End Class
