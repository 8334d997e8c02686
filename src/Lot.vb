' Models one warehouse lot: it loads the lot's fields either by ID from the vLotMasterQty view or
' from a caller's DataRow, holds them in settable properties, and writes selected properties back
' through the Update methods. Every database call goes through LocalSqlHelper, which falls back to
' the global helper when none was given. ChangeStore moves stock by creating a copy of the lot and
' recording a WHSent/WHRecv pair of warehouse operations. Option Compare Text makes all string
' comparisons here case-insensitive, including the status matching in GetSatusExplanation.
Option Compare Text

Public Class Lot
    Private mLotID As Integer
    Private mLotNo As String
    Private mQty As Double
    Private mLocation As String
    Private mEntityID As String
    Private mEntityType As String
    ''' <summary>
    ''' Holds '0' (open) or '1' (closed) as written by UpdateStatus; UpdateStatus never touches rows
    ''' holding '2', and GetSatusExplanation treats any value other than '0' or '1' as a separate
    ''' closed state.
    ''' </summary>
    Private mClosed As String
    Private mStatus As String
    Private mQuality As Integer
    Private mWHMasterID As Integer
    Private mApprovedBy As Integer
    Private mApprovedOn As DateTime
    Private mIncompatibilityID As String
    Private mCreatedBy As Integer
    Private mOTKNotes As String
    Private mQualityNotes As String
    Private mUnitCode As String
    Private mMfgLotID As Long
    Private mContainerNo As String
    Private mUnitCost As Double
    ''' <summary>
    ''' Filled by InitLotByID only when the view has a NetWeightQty column, and by InitLotByRow only
    ''' for the TelmeRel client; otherwise it stays 0.
    ''' </summary>
    Public Property NetWeightQty As Double
    Private mLocalSqlHelper As RKbaseCommon.MSSqlHelper

    ''' <summary>
    ''' Returns the global helper while no helper has been set, so instances built with the
    ''' parameterless constructor still reach a database.
    ''' </summary>
    Public Property LocalSqlHelper As RKbaseCommon.MSSqlHelper
        Get
            If mLocalSqlHelper Is Nothing Then Return RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper
            Return mLocalSqlHelper
        End Get
        Set(value As RKbaseCommon.MSSqlHelper)
            mLocalSqlHelper = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(sqlHelper As RKbaseCommon.MSSqlHelper)
        LocalSqlHelper = sqlHelper
    End Sub
    ''' <summary>
    ''' Loads through the global helper; the other ID and DataRow constructors do the same work with
    ''' a caller-chosen helper.
    ''' </summary>
    Public Sub New(LotID As Integer)
        InitLotByID(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, LotID)
    End Sub
    Public Sub New(sqlHelper As RKbaseCommon.MSSqlHelper, LotID As Integer)
        InitLotByID(sqlHelper, LotID)
    End Sub
    Public Sub New(sqlHelper As RKbaseCommon.MSSqlHelper, r As DataRow)
        InitLotByRow(sqlHelper, r)
    End Sub
    Public Sub New(r As DataRow)
        InitLotByRow(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, r)
    End Sub

    ''' <summary>
    ''' If no row matches, only the ID and helper are set and every other field keeps its default
    ''' (0, Nothing or Date.MinValue). QualityNotes, ContainerID and QtyPerContainer are never
    ''' filled here.
    ''' </summary>
    Private Sub InitLotByID(sqlHelper As RKbaseCommon.MSSqlHelper, LotID As Integer)
        LocalSqlHelper = sqlHelper
        mLotID = LotID
        Dim dt As New DataTable
        Dim strSQL As String = "SELECT * FROM vLotMasterQty WHERE LotMasterID=@PARAM0"
        sqlHelper.FillDataTable(dt, strSQL, False, LotID)
        If dt.Rows.Count > 0 Then
            Dim r As DataRow = dt.Rows(0)
            mLotNo = RKbaseCommon.CommonRes.GetStr(r("LotNo"))
            mQty = RKbaseCommon.CommonRes.GetDbl(r("Qty"))
            mLocation = RKbaseCommon.CommonRes.GetStr(r("Location"))
            mEntityID = RKbaseCommon.CommonRes.GetStr(r("EntityID"))
            mEntityType = RKbaseCommon.CommonRes.GetStr(r("EntityType"))
            mWHMasterID = RKbaseCommon.CommonRes.GetInt(r("WarehouseMasterID"))
            mClosed = RKbaseCommon.CommonRes.GetStr(r("Closed"))
            mStatus = RKbaseCommon.CommonRes.GetStr(r("OTKStatus"))
            mQuality = RKbaseCommon.CommonRes.GetInt(r("Quality"))
            mApprovedBy = RKbaseCommon.CommonRes.GetInt(r("OTKApprovedBy"))
            mApprovedOn = RKbaseCommon.CommonRes.GetDate(r("OTKApprovedOn"))
            mOTKNotes = RKbaseCommon.CommonRes.GetStr(r("OTKNotes"))
            mCreatedBy = RKbaseCommon.CommonRes.GetInt(r("CreatedBy"))
            mIncompatibilityID = RKbaseCommon.CommonRes.GetStr(r("IncompatibilityID"))
            mUnitCode = RKbaseCommon.CommonRes.GetStr(r("UnitCode"))
            mMfgLotID = RKbaseCommon.CommonRes.GetLong(r("MfgLotID"))
            ' ContainerNo, UnitCost and NetWeightQty are read only when the view exposes them, so
            ' a view without these columns still loads.
            If r.Table.Columns.Contains("ContainerNo") Then
                mContainerNo = RKbaseCommon.CommonRes.GetStr(r("ContainerNo"))
            End If
            If r.Table.Columns.Contains("UnitCost") Then
                mUnitCost = RKbaseCommon.CommonRes.GetDbl(r("UnitCost"))
            End If
            If r.Table.Columns.Contains("NetWeightQty") Then
                NetWeightQty = RKbaseCommon.CommonRes.GetDbl(r("NetWeightQty"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' LotMasterID, LotNo, EntityID and WarehouseMasterID must be columns of the row, since the
    ''' DataRow indexer throws on an unknown column name; all other columns are optional.
    ''' ContainerNo and MfgLotID are not read here.
    ''' </summary>
    Private Sub InitLotByRow(sqlHelper As RKbaseCommon.MSSqlHelper, r As DataRow)
        LocalSqlHelper = sqlHelper
        mLotID = RKbaseCommon.CommonRes.GetInt(r("LotMasterID"))
        mLotNo = RKbaseCommon.CommonRes.GetStr(r("LotNo"))
        mLocation = If(r.Table.Columns.Contains("Location"), RKbaseCommon.CommonRes.GetStr(r("Location")), Nothing)
        mEntityID = RKbaseCommon.CommonRes.GetStr(r("EntityID"))
        mEntityType = If(r.Table.Columns.Contains("EntityType"), RKbaseCommon.CommonRes.GetStr(r("EntityType")), Nothing)
        mWHMasterID = RKbaseCommon.CommonRes.GetInt(r("WarehouseMasterID"))
        mClosed = If(r.Table.Columns.Contains("Closed"), RKbaseCommon.CommonRes.GetStr(r("Closed")), Nothing)
        mStatus = If(r.Table.Columns.Contains("OTKStatus"), RKbaseCommon.CommonRes.GetStr(r("OTKStatus")), Nothing)
        ' Nothing here becomes 0 for the Integer fields and Date.MinValue for mApprovedOn, so a
        ' missing column is indistinguishable from a stored zero.
        mQuality = If(r.Table.Columns.Contains("Quality"), RKbaseCommon.CommonRes.GetInt(r("Quality")), Nothing)
        mApprovedBy = If(r.Table.Columns.Contains("OTKApprovedBy"), RKbaseCommon.CommonRes.GetInt(r("OTKApprovedBy")), Nothing)
        mApprovedOn = If(r.Table.Columns.Contains("OTKApprovedOn"), RKbaseCommon.CommonRes.GetDate(r("OTKApprovedOn")), Nothing)
        mOTKNotes = If(r.Table.Columns.Contains("OTKNotes"), RKbaseCommon.CommonRes.GetStr(r("OTKNotes")), Nothing)
        mQualityNotes = If(r.Table.Columns.Contains("QualityNotes"), RKbaseCommon.CommonRes.GetStr(r("QualityNotes")), Nothing)
        mCreatedBy = If(r.Table.Columns.Contains("CreatedBy"), RKbaseCommon.CommonRes.GetInt(r("CreatedBy")), Nothing)
        mIncompatibilityID = If(r.Table.Columns.Contains("IncompatibilityID"), RKbaseCommon.CommonRes.GetStr(r("IncompatibilityID")), Nothing)
        mUnitCode = If(r.Table.Columns.Contains("UnitCode"), RKbaseCommon.CommonRes.GetStr(r("UnitCode")), Nothing)
        mUnitCost = If(r.Table.Columns.Contains("UnitCost"), RKbaseCommon.CommonRes.GetDbl(r("UnitCost")), 0)
        ' Quantity is not taken from the row but recomputed by the database function, so it is
        ' current even if the row came from an older query.
        mQty = RKbaseCommon.CommonRes.GetDbl(sqlHelper.ExecuteScalar("SELECT exact.fGetLotQty(@PARAM0)", mLotID))
        ' NetWeightQty is loaded here only for the TelmeRel client. For other clients it stays 0.
        If RKbaseCommon.CommonRes.CurrentClient.Client = RKbaseCommon.CommonRes.RKbaseClients.TelmeRel Then
            NetWeightQty = RKbaseCommon.CommonRes.GetDbl(sqlHelper.ExecuteScalar("SELECT exact.fGetLotWeight(@PARAM0)", mLotID))
        End If
    End Sub

    Public Property UnitCode As String
        Get
            Return mUnitCode
        End Get
        Set(value As String)
            mUnitCode = value
        End Set
    End Property
    Public Property LotMasterID As Integer
        Get
            Return mLotID
        End Get
        Set(value As Integer)
            mLotID = value
        End Set
    End Property
    Public Property ApprovedBy As Integer
        Get
            Return mApprovedBy
        End Get
        Set(value As Integer)
            mApprovedBy = value
        End Set
    End Property
    Public Property Closed As String
        Get
            Return mClosed
        End Get
        Set(value As String)
            mClosed = value
        End Set
    End Property
    Public Property Quality As Integer
        Get
            Return mQuality
        End Get
        Set(value As Integer)
            mQuality = value
        End Set
    End Property
    Public Property LotNo As String
        Get
            Return mLotNo
        End Get
        Set(value As String)
            mLotNo = value
        End Set
    End Property
    Public Property EntityID As String
        Get
            Return mEntityID
        End Get
        Set(value As String)
            mEntityID = value
        End Set
    End Property
    Public Property Location As String
        Get
            Return mLocation
        End Get
        Set(value As String)
            mLocation = value
        End Set
    End Property
    Public Property EntityType As String
        Get
            Return mEntityType
        End Get
        Set(value As String)
            mEntityType = value
        End Set
    End Property
    Public Property Status As String
        Get
            Return mStatus
        End Get
        Set(value As String)
            mStatus = value
        End Set
    End Property
    Public Property WHMasterID As Integer
        Get
            Return mWHMasterID
        End Get
        Set(value As Integer)
            mWHMasterID = value
        End Set
    End Property
    Public Property Qty As Double
        Get
            Return mQty
        End Get
        Set(value As Double)
            mQty = value
        End Set
    End Property
    Public Property ApprovedOn As Date
        Get
            Return mApprovedOn
        End Get
        Set(value As Date)
            mApprovedOn = value
        End Set
    End Property
    Public Property IncompatibilityID As String
        Get
            Return mIncompatibilityID
        End Get
        Set(value As String)
            mIncompatibilityID = value
        End Set
    End Property
    Public Property CreatedBy As Integer
        Get
            Return mCreatedBy
        End Get
        Set(value As Integer)
            mCreatedBy = value
        End Set
    End Property
    Public Property OTKNotes As String
        Get
            Return mOTKNotes
        End Get
        Set(value As String)
            mOTKNotes = value
        End Set
    End Property
    Public Property QualityNotes As String
        Get
            Return mQualityNotes
        End Get
        Set(value As String)
            mQualityNotes = value
        End Set
    End Property
    Public Property MfgLotID As Long
        Get
            Return mMfgLotID
        End Get
        Set(value As Long)
            mMfgLotID = value
        End Set
    End Property
    ''' <summary>
    ''' ContainerID and QtyPerContainer are plain auto-properties that neither loader fills.
    ''' </summary>
    Public Property ContainerID As String
    Public Property ContainerNo As String
        Get
            Return mContainerNo
        End Get
        Set(value As String)
            mContainerNo = value
        End Set
    End Property
    Public Property UnitCost As Double
        Get
            Return mUnitCost
        End Get
        Set(value As Double)
            mUnitCost = value
        End Set
    End Property
    Public Property QtyPerContainer As Double

    ''' <summary>
    ''' Changes the Warehouse and ubication for the Lot, creates a new lot with the new ubication and returns its LotMasterID
    ''' </summary>
    ''' <param name="NewWHMasterID">New WH for the lot</param>
    ''' <param name="NewLocation"> New Location for the lot</param>
    ''' <param name="ApproveOper"> Boolean determining wether reception operation on target lot
    ''' has to be approved or not </param>
    ''' <param name="Qty">Optional param, defaults to the quantity of the current lot, use incase of partial changing of warehouse </param>
    Public Function ChangeStore(NewWHMasterID As Integer, NewLocation As String, ApproveOper As Boolean, Optional Qty As Double = Nothing) As Integer
        Dim mLotR As RKbaseCommon.RKbaseDataSet
        Dim mOper As New WHOperation(LocalSqlHelper)
        ' For a Double parameter, Nothing is 0, so both an omitted Qty and an explicit 0 move the
        ' lot's full current quantity.
        If Qty = Nothing Then Qty = Me.Qty
        ' The copy is reloaded from the database rather than cloned from this instance, so any
        ' unsaved property changes on this object do not reach the new lot.
        Dim NewLot As New Lot(LocalSqlHelper, mLotID)
        NewLot.WHMasterID = NewWHMasterID
        NewLot.Location = NewLocation
        ' The new lot row's ID is read back from the returned data set after creation; SafeGet
        ' yields 0 if it is missing.
        mLotR = LotHelper.CreateLot(NewLot, True)

        ' The same WHOperation object is reused for both records; every field it needs is
        ' reassigned before the second CreateWHOperation call, so keep that reassignment complete
        ' if fields are added.
        mOper.LotMasterID = mLotID
        mOper.Qty = Qty
        mOper.OperCode = "WHSent"
        mOper.OperDate = TelrariaCommon.GetServerDatePartCorrected()
        mOper.Status = "1"
        ' The sending side carries the negated net weight and the receiving side the positive one,
        ' so the pair nets to zero across the two lots.
        mOper.NetWeightSignQty = -NetWeightQty
        LotHelper.CreateWHOperation(LocalSqlHelper, mOper)

        mOper.LotMasterID = mLotR.SafeGet("LotMaster", "LotMasterID", 0)
        mOper.Qty = Qty
        mOper.OperCode = "WHRecv"
        mOper.OperDate = TelrariaCommon.GetServerDatePartCorrected()
        ' With ApproveOper True the receipt is stored with status "0", which operations filtered
        ' on status 1 (as in GetQtyExceptReceipt) leave out until it is set to 1.
        mOper.Status = IIf(ApproveOper, "0", "1")
        mOper.NetWeightSignQty = NetWeightQty
        Call LotHelper.CreateWHOperation(LocalSqlHelper, mOper)
        Return mLotR.SafeGet("LotMaster", "LotMasterID", 0)
    End Function

    ''' <summary>
    ''' Writes the given location straight to the database without changing the Location property of
    ''' this instance.
    ''' </summary>
    Public Sub UpdateLocation(NewLocation As String)
        ' Each Update and Delete method first checks the WrhTempLocked setting and throws before
        ' touching the database while it is on.
        If RKbaseCommon.CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        End If
        Dim strSQL As String = "UPDATE LotMaster SET Location=@PARAM0 WHERE LotMasterID=@PARAM1"
        LocalSqlHelper.ExecuteNonQuery(strSQL, NewLocation, mLotID)
    End Sub
    ''' <summary>
    ''' Saves the current Quality property; set the property first, then call this. UpdateEntityID
    ''' and UpdateWarehouseID work the same way with their properties.
    ''' </summary>
    Public Sub UpdateQuality()
        If RKbaseCommon.CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        End If
        Dim strSQL As String = "UPDATE LotMaster SET Quality=@PARAM0 WHERE LotMasterID=@PARAM1"
        LocalSqlHelper.ExecuteNonQuery(strSQL, Quality, mLotID)
    End Sub
    Public Sub UpdateStatus()
        If RKbaseCommon.CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        End If
        Dim strSQL As String
        Dim n As Double
        strSQL = "SELECT exact.fGetLotQty(@PARAM0)"
        ' The open/closed decision uses the quantity computed by the database now, not the
        ' possibly stale Qty property.
        n = LocalSqlHelper.ExecuteScalar(strSQL, mLotID)
        strSQL = "UPDATE LotMaster SET Closed=(CASE WHEN @PARAM0<=0 THEN '1' ELSE '0' END),ClosedOn=(CASE WHEN @PARAM0<=0 THEN exact.fGetLotLastOperDate(LotMasterID) ELSE null END)   WHERE (Closed<>'2' or Closed is null) and LotMasterID=@PARAM1"
        ' Rounding to five decimals lets floating residue count as empty: n = 0.000001 rounds to
        ' 0, giving Closed '1' and ClosedOn set to the last operation date, while n = 0.00001
        ' stays positive, giving Closed '0' and ClosedOn null.
        LocalSqlHelper.ExecuteNonQuery(strSQL, Math.Round(n, 5), mLotID)
    End Sub
    Public Sub UpdateEntityID()
        If RKbaseCommon.CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        End If
        Dim strSQL As String = "UPDATE LotMaster SET EntityID=@PARAM0,EntityType=@PARAM1 WHERE LotMasterID=@PARAM2"
        LocalSqlHelper.ExecuteNonQuery(strSQL, EntityID, EntityType, mLotID)
    End Sub
    Public Sub UpdateWarehouseID()
        If RKbaseCommon.CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        End If
        Dim strSQL As String = "UPDATE LotMaster SET WarehouseMasterID=@PARAM0 WHERE LotMasterID=@PARAM1"
        LocalSqlHelper.ExecuteNonQuery(strSQL, WHMasterID, mLotID)
    End Sub
    Public Sub DeleteLot()
        If RKbaseCommon.CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        End If
        ' Operations are deleted before the lot row so that no operation is left pointing at a lot
        ' that no longer exists.
        LocalSqlHelper.ExecuteNonQuery("DELETE FROM WarehouseOperations WHERE LotMasterID=@PARAM0", mLotID)
        LocalSqlHelper.ExecuteNonQuery("DELETE FROM LotMaster WHERE LotMasterID=@PARAM0", mLotID)
    End Sub
    Public Function GetSatusExplanation() As String
        Dim res As String
        ' A lot with ID 0, such as one made by the parameterless constructor, has no explanation.
        If mLotID = 0 Then Return String.Empty
        res = GetSatusExplanation(mClosed, mStatus)
        Return res
    End Function
    ''' <summary>
    ''' VB string comparison treats Nothing as "", so an empty Closed together with an empty Status
    ''' also returns "". For open lots ('0') the status picks a resource text, matched
    ''' case-insensitively, with an empty or Nothing status meaning QC is still pending; an unlisted
    ''' status falls through to Nothing.
    ''' </summary>
    Public Shared Function GetSatusExplanation(mClosed As String, mStatus As String) As String
        Dim res As String = ""
        If mClosed = Nothing And mStatus = Nothing Then
            Return res
        ElseIf mClosed = "0" Then
            Select Case mStatus
                Case ""
                    Return My.Resources.CustCommon.strFutureQC
                Case "APPROVED"
                    Return My.Resources.CustCommon.strAppr
                Case "APPRCIRC"
                    Return My.Resources.CustCommon.strApprInCond2
                Case "REJECTED"
                    Return My.Resources.CustCommon.strRejected2
                Case "SCRAP"
                    Return My.Resources.CustCommon.strScrap2
                Case "DONOTAPPR"
                    Return My.Resources.CustCommon.strDoNotAppr
            End Select
        ElseIf mClosed = "1" Then
            Return My.Resources.CustCommon.strClosedLot
        Else
            Return My.Resources.CustCommon.strClsUsr2
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Sums the signed quantity of this lot's status-1 operations, leaving out the incoming
    ''' operations whose source is a ReceiptToRelease row of the given receipt. Because those
    ''' conditions sit in the LEFT JOIN's ON clause, every other operation finds no match, keeps
    ''' r.ReceiptToReleaseID NULL and is counted; operations with a NULL status count as '0' and are
    ''' excluded.
    ''' </summary>
    Public Function GetQtyExceptReceipt(ReceiptID As Integer) As Double
        Dim strSQL As String
        strSQL = "SELECT sum(o.SignQty) FROM WarehouseOperations o LEFT JOIN ReceiptToRelease r
            ON r.ReceiptToReleaseID=o.SourceID and r.ReceiptID=@PARAM0 and 
            o.OperationCode in ('InProcRecv','Receipt','Balance','Manufac','WHRecv','DeptRecv') 
            WHERE ISNULL(o.Status,'0')=1 and o.LotMasterID=@PARAM1 
            AND r.ReceiptToReleaseID is NULL"
        Return RKbaseCommon.CommonRes.GetDbl(LocalSqlHelper.ExecuteScalar(strSQL, ReceiptID, LotMasterID))
    End Function

End Class
