Option Compare Text

Imports RKbaseCommon

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Starts a progress report: the message with the total and nothing done yet (the host shows it
    ''' as ShowProgress does for the later steps).
    ''' </summary>
    Public Shared Sub ShowProgress(msg As String, total As Integer)
        Dim n As Integer = 0
        ShowProgress(msg, total, n)
    End Sub

    ''' <summary>
    ''' Adds a lot for a receipt row, as the overload without a quality does, with the given lot
    ''' number and quality grade; an empty LotNo takes the system default lot number.
    ''' </summary>
    Protected Function AddLot(ByVal r As DataRow, ByVal WarehouseMasterID As Integer, ByVal LotNo As String, ByVal Quality As Integer) As Integer
        Dim dsLot As RKbaseDataSet
        Dim l As New Lot

        If String.IsNullOrEmpty(LotNo) Then
            l.LotNo = CommonDAL.GetDefaultLotNo()
        Else
            l.LotNo = LotNo
        End If
        l.Closed = "0"
        l.Location = GetStr(r("Location"))
        l.WHMasterID = WarehouseMasterID
        l.EntityType = GetStr(r("EntityType"))
        l.EntityID = GetStr(r("EntityID"))
        ' As in the overload without a quality: DONOTAPPR when the entity's quality control status
        ' in this warehouse is 0, otherwise no status.
        l.Status = IIf(CommonDAL.GetOTKStatus(GetStr(r("EntityType")), GetStr(r("EntityID")), WarehouseMasterID) = 0, "DONOTAPPR", Nothing)
        l.MfgLotID = IIf(GetLong(r("MfgLotID")) = 0, Nothing, GetLong(r("MfgLotID")))
        l.Quality = Quality
        l.ContainerID = GetStr(r("ContainerID"))
        l.QtyPerContainer = GetDbl(r("QtyPerContainer"))
        dsLot = LotHelper.CreateLot(l, True)

        Return dsLot.SafeGet("LotMaster", "LotMasterID", 0)
    End Function

End Class
