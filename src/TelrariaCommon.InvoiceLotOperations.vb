' Books warehouse Ship operations so that the stock issued for each invoice detail matches the
' detail's quantity. For each live detail not of type Mats, the detail quantity is compared with
' what existing Ship operations already hold for it. A shortfall is taken from open, approved
' lots, oldest first. An excess is handed back by shrinking the existing Ship operations. Option
' Compare Text makes the entity type comparisons below case-insensitive.
Option Compare Text
Option Explicit On
Imports RKbaseCommon.ExternalFunc
Imports RKbaseCommon.SqlFunc
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon
Imports System
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Net.Mail
Imports Renci

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Expects ds to hold InvoiceDetail rows and an InvoiceMaster table whose first row supplies
    ''' the operation date. Returns True when done and rethrows any failure, so it never returns
    ''' False.
    ''' </summary>
    Public Function InvoiceCreateLotOper(ds As RKbaseCommon.RKbaseDataSet) As Boolean
        Dim dtLots As New DataTable
        Dim dtEmplWH As New DataTable
        Dim dtOpers As New DataTable
        ' Reset for each lot; True means the current user is not among the employees in charge of
        ' that lot's warehouse.
        Dim chief As Boolean = True
        Try
            For Each detRow As DataRow In ds.Tables("InvoiceDetail").Rows
                If detRow.RowState <> DataRowState.Deleted AndAlso ds.SafeGet("EntityType", detRow) <> "Mats" Then
                    Dim entType As String
                    ' The noun chosen here appears only in the messages shown or sent to users.
                    Select Case ds.SafeGet("EntityType", detRow)
                        Case "Comp"
                            entType = "изделие"
                        Case "Matl", "Mats"
                            entType = "материал"
                        Case "Inst"
                            entType = "инструмент"
                        Case "MIns"
                            entType = "мерител"
                    End Select
                    Dim i As Integer = 0
                    dtLots.Rows.Clear()
                    Dim query As String = "SELECT sum(Qty) FROM WarehouseOperations WHERE OperationCode='Ship' and SourceID=@PARAM0"
                    Dim b As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(query, ds.SafeGet("InvoiceDetailID", detRow)))
                    ' A is the quantity still to ship, rounded to 3 decimals. For example, a
                    ' detail Qty of 10 with 4 already shipped gives 6, while a Qty of 3 with 7
                    ' shipped gives -4 and takes the Else branch.
                    Dim A As Double = CDbl(afRound(ds.SafeGet("Qty", detRow) - b, 3))

                    If A > 0 Then
                        ' Ordering by LotDate makes the issue first-in first-out across lots.
                        query = "SELECT * FROM vLotMasterByDate WHERE EntityType=@PARAM0  and EntityID=@PARAM1 and  Qty>0 and Closed=0 and  OTKStatus IN('APPROVED','DONOTAPPR','APPRCIRC') " & _
                                " ORDER BY LotDate"
                        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dtLots, query, False, ds.SafeGet("EntityType", detRow), ds.SafeGet("EntityID", detRow))
                        While (A > 0 And i < dtLots.Rows.Count)
                            Dim row As DataRow = dtLots.Rows(i)
                            Dim st As New WHOperation
                            ' Each operation takes the lesser of what remains and the lot's
                            ' quantity.
                            st.Qty = IIf(A < CommonRes.GetDbl(row("Qty")), A, CommonRes.GetDbl(row("Qty")))
                            st.LotMasterID = CommonRes.GetInt(row("LotMasterID"))
                            st.OperCode = "Ship"
                            st.OperDate = CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0))
                            st.SourceID = CLng(ds.SafeGet("InvoiceDetailID", detRow))
                            chief = True
                            dtEmplWH.Rows.Clear()
                            MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dtEmplWH, "SELECT EmployeeID FROM WHEmplInCharge WHERE WHMasterID=@PARAM0", False, CommonRes.GetInt(row("WarehouseMasterID")))
                            For Each emplRow As DataRow In dtEmplWH.Rows
                                If CommonRes.GetInt(emplRow("EmployeeID")) = CommonRes.CurrentUser.EmployeeID Then chief = False
                            Next
                            ' Status "0" marks an operation awaiting approval, used when the user
                            ' is not in charge of the warehouse; otherwise it is "1".
                            st.Status = IIf(chief, "0", "1")
                            LotHelper.CreateWHOperation(st)
                            ' Every employee in charge of the warehouse gets a view warning about
                            ' the pending operation.
                            If chief Then
                                Dim warn As String
                                warn = "Чака одобрение операция по изписване от склад '" & CommonRes.GetInt(row("WarehouseMasterID")) & "' за партида No " & CommonRes.GetStr(row("LotNo"))
                                For Each emplRow As DataRow In dtEmplWH.Rows
                                    WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", CommonRes.GetInt(emplRow("EmployeeID")), 0, True, 0, warn, CommonRes.GetInt(row("LotMasterID")))
                                Next
                            End If
                            ' Subtracts the lot quantity from the remainder, clamping at 0. With
                            ' A=6 and lots of 5 and 3, the first pass leaves 1, and the second,
                            ' since 1<3, leaves 0.
                            A = IIf(afRound(A, 5) < afRound(CommonRes.GetDbl(row("Qty")), 5), 0, afRound(A - CommonRes.GetDbl(row("Qty")), 5))
                            i += 1
                        End While
                        ' A remainder after all lots means stock ran short; the user is told, but
                        ' the operations already created stay.
                        If (afRound(A, 5) > 0) Then
                            MessageBox.Show("В складовете няма достатъчно наличност от " & entType & " No " & ds.SafeGet("EntityID", detRow), "RedKey", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Else

                        ' With a zero or negative remainder, the existing Ship operations for the
                        ' detail are reduced in query order until the excess is returned.
                        query = "SELECT * FROM WarehouseOperations WHERE OperationCode='Ship' and SourceID=@PARAM0"
                        dtOpers.Rows.Clear()
                        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dtOpers, query, False, ds.SafeGet("InvoiceDetailID", detRow))
                        Dim q As Double
                        i = 0
                        While (A < 0 And i < dtOpers.Rows.Count)
                            Dim row As DataRow = dtOpers.Rows(i)
                            ' q is how much this operation gives back. With A=-4 and operations of
                            ' 3 and 2, the first drops to 0 (q=3) and the second to 1 (q=1),
                            ' leaving A at 0.
                            q = Math.Min(-A, CommonRes.GetDbl(row("Qty")))
                            Dim st As New WHOperation
                            st.WHOperID = CStr(CommonRes.GetInt(row("WarehouseOperationID")))
                            st.LotMasterID = CommonRes.GetInt(row("LotMasterID"))
                            ' Passes the operation's new quantity and the change, which is -q.
                            st.ChangeQty(CommonRes.GetDbl(row("Qty")) - q, -CommonRes.GetDbl(row("Qty")) + q)
                            ' CDate(Nothing) is DateTime.MinValue, so the warning is sent only
                            ' when someone other than the current user has changed the status at a
                            ' recorded date.
                            If CommonRes.GetInt(row("StatusChangedBy")) <> CommonRes.CurrentUser.EmployeeID And CommonRes.GetDate(row("StatusChangedDate")) <> CDate(Nothing) Then
                                Dim warn As String
                                warn = "Количеството по операция 'Изпращане на конрагент' за " & entType & " No " & ds.SafeGet("EntityID", detRow) & " беще променено при промяна на количествата по фактури."
                                WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", CommonRes.GetInt(row("StatusChangedBy")), 0, True, 0, warn, CommonRes.GetInt(row("LotMasterID")))
                            End If
                            A = A + q
                            i += 1
                        End While
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
