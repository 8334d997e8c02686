' Wraps one row of the WarehouseOperations table, holding its columns in fields and properties. An
' instance is filled either by querying the row by its ID or by copying an already fetched
' DataRow; both paths map the same columns. ChangeQty, ChangeNetWeightQty and DeleteOper write
' straight to the database through LocalSqlHelper, and each refuses to run while the
' "WrhTempLocked" setting is on. ChangeQty and DeleteOper then ask the operation's Lot to update
' its status.
Imports RKbaseCommon
Public Class WHOperation
    Dim mWHOperID As Integer
    Dim mOperCode As String
    Dim mSourceID As Long
    Dim mQty As Double
    Dim mLotMasterID As Integer
    Dim mStatus As String
    Dim mOperDate As Date
    Dim mApprovedBy As Integer
    Dim mApprovedOn As Date
    Dim mNotes As String
    Dim mTechOrderID As Integer
    Dim mScrapStDetlID As Integer
    Dim mContainerID As Integer
    Public Property NetWeightSignQty As Double
    Public Property SimpleMfgOrderID As Integer
    Public Property ReceiptToReleaseID As Integer
    Public Property WarehouseRequestDetailID As Integer
    ''' <summary>
    ''' Per-instance helper; stays Nothing unless a constructor or caller sets it, in which case the
    ''' global helper is used.
    ''' </summary>
    Dim mLocalSqlHelper As MSSqlHelper
    ''' <summary>
    ''' Always returns a usable helper when the global one exists: the local one if set, otherwise
    ''' MSSqlHelper.GlobalMSSqlHelper. Setting Nothing restores the fallback.
    ''' </summary>
    Public Property LocalSqlHelper As MSSqlHelper
        Get
            Dim res As MSSqlHelper
            If mLocalSqlHelper Is Nothing Then
                res = MSSqlHelper.GlobalMSSqlHelper
            Else
                res = mLocalSqlHelper
            End If
            Return res
        End Get
        Set(value As MSSqlHelper)
            mLocalSqlHelper = value
        End Set
    End Property
    ''' <summary>
    ''' Loads nothing, so every field keeps its type default (0, Nothing, Date default) and
    ''' LocalSqlHelper resolves to the global helper.
    ''' </summary>
    Sub New()
    End Sub
    Sub New(sqlHelper As MSSqlHelper)
        LocalSqlHelper = sqlHelper
    End Sub
    Sub New(sqlHelper As MSSqlHelper, WarehouseOperationID As Integer)
        Call InitOperByID(sqlHelper, WarehouseOperationID)
    End Sub
    ''' <summary>
    ''' Same as the two-argument form, but the lookup goes through the global helper.
    ''' </summary>
    Sub New(WarehouseOperationID As Integer)
        Call InitOperByID(MSSqlHelper.GlobalMSSqlHelper, WarehouseOperationID)
    End Sub

    Sub New(sqlHelper As MSSqlHelper, r As DataRow)
        Call InitOperByRow(sqlHelper, r)
    End Sub
    ''' <summary>
    ''' Copies an existing row through the global helper, so no query is run.
    ''' </summary>
    Sub New(r As DataRow)
        Call InitOperByRow(MSSqlHelper.GlobalMSSqlHelper, r)
    End Sub
    ''' <summary>
    ''' Runs the query on the sqlHelper argument, not on LocalSqlHelper. If no row matches, only
    ''' mWHOperID is set and every other field keeps its default, so callers cannot tell "not found"
    ''' from a row of zeros except by checking OperCode or Status.
    ''' </summary>
    Private Sub InitOperByID(sqlHelper As MSSqlHelper, WarehouseOperationID As Integer)
        Dim t As New DataTable, sql As String
        mWHOperID = WarehouseOperationID
        LocalSqlHelper = sqlHelper
        sql = "SELECT * FROM WarehouseOperations WHERE WarehouseOperationID=@PARAM0"
        sqlHelper.FillDataTable(t, sql, False, WarehouseOperationID)
        If t.Rows.Count > 0 Then
            With t.Rows(0)
                mOperCode = CommonRes.GetStr(.Item("OperationCode"))
                mSourceID = CommonRes.GetLong(.Item("SourceID"))
                mQty = CommonRes.GetDbl(.Item("Qty"))
                mLotMasterID = CommonRes.GetInt(.Item("LotMasterID"))
                mStatus = CommonRes.GetStr(.Item("Status"))
                mApprovedBy = CommonRes.GetInt(.Item("StatusChangedBy"))
                mOperDate = CommonRes.GetDate(.Item("Date"))
                mApprovedOn = CommonRes.GetDate(.Item("StatusChangedDate"))
                mNotes = CommonRes.GetStr(.Item("Notes"))
                mTechOrderID = CommonRes.GetInt(.Item("TechOrderID"))
                mScrapStDetlID = CommonRes.GetInt(.Item("ScrapStatementDetailID"))
                mContainerID = CommonRes.GetInt(.Item("ContainerID"))
                ' ContainerQty, ContainerSignQty and SignQty are read without a column check.
                ' Unlike the four optional columns below, they must be present.
                ContainerQty = CommonRes.GetInt(.Item("ContainerQty"))
                ContainerSignQty = CommonRes.GetInt(.Item("ContainerSignQty"))
                SignQty = CommonRes.GetDbl(.Item("SignQty"))
                ' These four columns are read only when the result contains them. For example, a
                ' row without SimpleMfgOrderID leaves that property at 0 instead of failing on
                ' Item.
                If .Table.Columns.Contains("NetWeightSignQty") Then
                    NetWeightSignQty = CommonRes.GetDbl(.Item("NetWeightSignQty"))
                End If
                If .Table.Columns.Contains("SimpleMfgOrderID") Then
                    SimpleMfgOrderID = CommonRes.GetInt(.Item("SimpleMfgOrderID"))
                End If
                If .Table.Columns.Contains("ReceiptToReleaseID") Then
                    ReceiptToReleaseID = CommonRes.GetInt(.Item("ReceiptToReleaseID"))
                End If
                If .Table.Columns.Contains("WarehouseRequestDetailID") Then
                    WarehouseRequestDetailID = CommonRes.GetInt(.Item("WarehouseRequestDetailID"))
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Mirrors InitOperByID column for column, taking the ID from the row itself. Any column added
    ''' to one method needs adding to the other. The row must carry WarehouseOperationID and the
    ''' other unchecked columns.
    ''' </summary>
    Private Sub InitOperByRow(sqlHelper As MSSqlHelper, r As DataRow)
        LocalSqlHelper = sqlHelper
        mWHOperID = CommonRes.GetInt(r.Item("WarehouseOperationID"))
        mOperCode = CommonRes.GetStr(r.Item("OperationCode"))
        mSourceID = CommonRes.GetLong(r.Item("SourceID"))
        mQty = CommonRes.GetDbl(r.Item("Qty"))
        mLotMasterID = CommonRes.GetInt(r.Item("LotMasterID"))
        mStatus = CommonRes.GetStr(r.Item("Status"))
        mApprovedBy = CommonRes.GetInt(r.Item("StatusChangedBy"))
        mOperDate = CommonRes.GetDate(r.Item("Date"))
        mApprovedOn = CommonRes.GetDate(r.Item("StatusChangedDate"))
        mNotes = CommonRes.GetStr(r.Item("Notes"))
        mTechOrderID = CommonRes.GetInt(r.Item("TechOrderID"))
        mScrapStDetlID = CommonRes.GetInt(r.Item("ScrapStatementDetailID"))
        mContainerID = CommonRes.GetInt(r.Item("ContainerID"))
        ContainerQty = CommonRes.GetInt(r.Item("ContainerQty"))
        ContainerSignQty = CommonRes.GetInt(r.Item("ContainerSignQty"))
        SignQty = CommonRes.GetDbl(r.Item("SignQty"))
        If r.Table.Columns.Contains("NetWeightSignQty") Then
            NetWeightSignQty = CommonRes.GetDbl(r.Item("NetWeightSignQty"))
        End If
        If r.Table.Columns.Contains("SimpleMfgOrderID") Then
            SimpleMfgOrderID = CommonRes.GetInt(r.Item("SimpleMfgOrderID"))
        End If
        If r.Table.Columns.Contains("ReceiptToReleaseID") Then
            ReceiptToReleaseID = CommonRes.GetInt(r.Item("ReceiptToReleaseID"))
        End If
        If r.Table.Columns.Contains("WarehouseRequestDetailID") Then
            WarehouseRequestDetailID = CommonRes.GetInt(r.Item("WarehouseRequestDetailID"))
        End If
    End Sub
    ''' <summary>
    ''' The next three auto-properties are filled only by the two Init methods and are not written
    ''' back by any method here.
    ''' </summary>
    Public Property ContainerID() As Integer
        Get
            Return mContainerID
        End Get
        Set(value As Integer)
            mContainerID = value
        End Set
    End Property
    Public Property ContainerQty As Integer
    Public Property ContainerSignQty As Integer
    Public Property SignQty As Double
    Public Property TechOrderID() As Integer
        Get
            Return mTechOrderID
        End Get
        Set(value As Integer)
            mTechOrderID = value
        End Set
    End Property
    Public Property ScrapStDetlID() As Integer
        Get
            Return mScrapStDetlID
        End Get
        Set(value As Integer)
            mScrapStDetlID = value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(value As String)
            mNotes = value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as String over an Integer field. Reading gives e.g. "42"; setting "42" stores 42,
    ''' and a non-numeric string makes CInt throw.
    ''' </summary>
    Public Property WHOperID() As String
        Get
            Return CStr(mWHOperID)
        End Get
        Set(value As String)
            mWHOperID = CInt(value)
        End Set
    End Property
    Public Property SourceID() As Long
        Get
            Return mSourceID
        End Get
        Set(value As Long)
            mSourceID = value
        End Set
    End Property
    Public Property OperCode() As String
        Get
            Return mOperCode
        End Get
        Set(value As String)
            mOperCode = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(value As String)
            mStatus = value
        End Set
    End Property
    Public Property Qty() As Double
        Get
            Return mQty
        End Get
        Set(value As Double)
            mQty = value
        End Set
    End Property
    Public Property LotMasterID() As Integer
        Get
            Return mLotMasterID
        End Get
        Set(value As Integer)
            mLotMasterID = value
        End Set
    End Property
    Public Property OperDate() As Date
        Get
            Return mOperDate
        End Get
        Set(value As Date)
            mOperDate = value
        End Set
    End Property
    Public Property ApprovedOn() As Date
        Get
            Return mApprovedOn
        End Get
        Set(value As Date)
            mApprovedOn = value
        End Set
    End Property
    Public Property ApprovedBy() As Integer
        Get
            Return mApprovedBy
        End Get
        Set(value As Integer)
            mApprovedBy = value
        End Set
    End Property


    ''' <summary>
    ''' The SignQty parameter hides the SignQty property inside this method. Only the database row
    ''' changes; this object's Qty and SignQty keep their old values.
    ''' </summary>
    Sub ChangeQty(NewQty As Double, SignQty As Double)
        ' Same lock check as the other write methods: when the setting is true nothing is written
        ' and the exception reaches the caller.
        If CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        Else
            ' The Lot is built on the same helper, so its status update runs on the same
            ' connection settings as the quantity update.
            Dim sql As String, l As New Lot(LocalSqlHelper)
            sql = "UPDATE WarehouseOperations SET Qty=@PARAM0,SignQty=@PARAM1 WHERE WarehouseOperationID=@PARAM2"
            LocalSqlHelper.ExecuteNonQuery(sql, NewQty, SignQty, mWHOperID)
            ' An instance made with New() and given only WHOperID has mLotMasterID = 0. The lot ID
            ' is then read from the row so the right lot is updated, and it is cached in the
            ' field.
            If mLotMasterID = 0 Then
                sql = "SELECT LotMasterID FROM WarehouseOperations WHERE WarehouseOperationID=@PARAM0"
                mLotMasterID = CommonRes.GetInt(LocalSqlHelper.ExecuteScalar(sql, mWHOperID))
            End If
            ' Runs after the UPDATE, so the lot's UpdateStatus sees the new Qty and SignQty in the
            ' database.
            l.LotMasterID = mLotMasterID
            l.UpdateStatus()
        End If
    End Sub
    ''' <summary>
    ''' Writes only NetWeightSignQty. It leaves Qty and SignQty alone, requests no lot status
    ''' update, and leaves this object's NetWeightSignQty property unchanged.
    ''' </summary>
    Sub ChangeNetWeightQty(SignQty As Double)
        If CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        Else
            Dim sql As String, l As New Lot
            sql = "UPDATE WarehouseOperations SET NetWeightSignQty=@PARAM0 WHERE WarehouseOperationID=@PARAM1"
            LocalSqlHelper.ExecuteNonQuery(sql, SignQty, mWHOperID)
        End If
    End Sub
    ''' <summary>
    ''' Removes the row, then asks its lot to update its status.
    ''' </summary>
    Sub DeleteOper()
        If CommonRes.SettingBool("WrhTempLocked") Then
            Throw New Exception("Warehouse and inventroy operations are temporary locked!")
        Else
            Dim sql As String
            ' The lot ID has to be fetched before the DELETE, because after it the row no longer
            ' exists to be queried.
            If mLotMasterID = 0 Then
                sql = "SELECT LotMasterID FROM WarehouseOperations WHERE WarehouseOperationID=@PARAM0"
                mLotMasterID = CommonRes.GetInt(LocalSqlHelper.ExecuteScalar(sql, mWHOperID))
            End If
            sql = "DELETE FROM WarehouseOperations WHERE WarehouseOperationID=@PARAM0"
            LocalSqlHelper.ExecuteNonQuery(sql, mWHOperID)
            ' Built after the delete, so the lot's status is updated without the removed operation
            ' present in the table.
            With New Lot(LocalSqlHelper, mLotMasterID)
                .UpdateStatus()
            End With
        End If
    End Sub


End Class
