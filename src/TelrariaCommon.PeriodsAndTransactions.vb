' Provides fiscal-period helpers, the data layer for the TRANSACT table, and fixed per-country
' code lookups for the partial class TelrariaCommon. The fiscal start month read from COMPANY
' drives DateToYP and GetPeriod, which shift a date back so the start month becomes period 1;
' PrevYP and NextYP step the resulting "yyyy-MM" strings. InitTrans must run before AddTrans or
' UndoTrans, because it prepares mtbTrans, mdaTrans and mcmdCounters on the shared mConn/mTrans.
' Option Compare Text makes every string comparison below case-insensitive, including Select Case
' on TranID and country names.
Option Compare Text

Imports System.Data.SqlClient
Imports System.ServiceModel.Security
Imports RKbaseCommon

Partial Public Class TelrariaCommon



#Region "Configuration, Rights, Counters, ..."
    ''' <summary>
    ''' Opens the connection only if it was closed and closes only what it opened, so a caller's
    ''' open connection and transaction stay untouched; the scalar comes back as a string and is
    ''' converted implicitly to the Integer result.
    ''' </summary>
    Public Function GetFiscalMonth() As Integer
        Dim cm As New SqlClient.SqlCommand
        cm.CommandText = "SELECT TOP 1 [FiscalStartMonth] FROM COMPANY"
        cm.Connection = mConn
        Dim flagOpen As Boolean
        If cm.Connection.State <> ConnectionState.Open Then
            cm.Connection.Open() : flagOpen = True
        End If
        If Not (mTrans Is Nothing) Then cm.Transaction = mTrans
        Dim r As String = Nothing
        Try
            r = CommonRes.GetStr(cm.ExecuteScalar)
        Finally
            If flagOpen Then cm.Connection.Close()
        End Try
        Return r
    End Function
    Public Function DateToYP(ByVal InpDate As DateTime) As String

        ' AddMonths on DateTime.MinValue with a negative offset would throw, so the minimum date
        ' is turned into an empty string first.
        If InpDate = DateTime.MinValue Then
            Return ""
        End If
        ' With fiscal start month 4, a May date moves back 3 months to February, giving period 02;
        ' a January date moves to October of the previous calendar year, so it is labelled with
        ' that earlier year.
        Return Format(InpDate.AddMonths(-ExternalFunc.afValue(GetFiscalMonth()) + 1), "yyyy-MM")
    End Function
    Public Function GetPeriod(ByVal InpDate As DateTime) As Integer
        ' -1 marks "no date" and also avoids AddMonths throwing on the minimum date.
        If InpDate = DateTime.MinValue Then Return -1

        Return InpDate.AddMonths(-ExternalFunc.afValue(GetFiscalMonth()) + 1).Month
    End Function


    Public Function PrevYP(ByVal strYP As String) As String
        ' Expects the "yyyy-MM" layout that DateToYP produces: year in the first four characters,
        ' month from index 5.
        Dim m As Integer = Val(strYP.Substring(5))
        Dim y As Integer = Val(strYP.Substring(0, 4))

        'decrease year, period
        m -= 1
        ' January wraps to December of the year before, so Y-01 becomes (Y-1)-12.
        If m = 0 Then
            m = 12
            y -= 1
        End If

        Dim newYear As Integer
        ' After the wrap m is 1 to 12, so Int((m - 1) / 12) is 0 and the year and month pass
        ' through unchanged.
        newYear = y + Int((m - 1) / 12)

        Return newYear.ToString("0000") + "-" + (m - Int((m - 1) / 12) * 12).ToString("00")
    End Function
    Public Function NextYP(ByVal strYP As String) As String
        Dim m As Integer = Val(strYP.Substring(5))
        Dim y As Integer = Val(strYP.Substring(0, 4))

        'increase year, period
        m += 1
        Dim newYear As Integer
        ' From December m becomes 13, Int(12 / 12) = 1 adds a year and 13 - 12 gives month 01; Mod
        ' 10000 keeps the year at four digits, so 9999-12 rolls to 0000-01.
        newYear = (y + Int((m - 1) / 12)) Mod 10000
        Return newYear.ToString("0000") + "-" + (m - Int((m - 1) / 12) * 12).ToString("00")
    End Function

    '---------------------
    'Data Layer functions
    '---------------------

    'transactions
    Public Sub InitTrans()
		' The always-false filter returns no rows, only the TRANSACT schema, so the table gets its
		' columns and update commands can be built from it.
		Dim sStatement As String = "SELECT * FROM TRANSACT WHERE 1=2"

		mtbTrans.TableName = "TRANSACT"
		mdaTrans.SelectCommand = New SqlClient.SqlCommand(sStatement, mConn, mTrans)
		mdaTrans.Fill(mtbTrans)
		CommonRes.SetUpdateCommands(mdaTrans, mtbTrans, "TRANSACTID", mConn, mTrans)

		mcmdCounters.Connection = mConn
		mcmdCounters.Transaction = mTrans
		' The indexer requires a parameter named @ownertable to already exist on mcmdCounters.
		mcmdCounters.Parameters("@ownertable").Value = "TRANSACT"
	End Sub
	Public Sub AddTrans(ByVal r As DataRow)
		'get Identity Counter
		mcmdCounters.Parameters("@ownertable").Value = "TRANSACT"
		' The first row's intCurrentValue from the counter command becomes the new row's
		' TRANSACTID.
		Dim rdr As SqlDataReader = mcmdCounters.ExecuteReader
		rdr.Read()
		r("TRANSACTID") = rdr("intCurrentValue")
		rdr.Close()

		' Clearing first means Update inserts only this row; r must not belong to another table,
		' since Rows.Add rejects such rows, so it is expected to come from mtbTrans.NewRow.
		mtbTrans.Rows.Clear()
		mtbTrans.Rows.Add(r)
		mdaTrans.Update(mtbTrans)
	End Sub
	''' <summary>
	''' Reverses the effect of every TRANSACT row for MasterID with the given TranID, then deletes
	''' those rows; an unmatched TranID does nothing, and mg(0) must be supplied for the OrderDetail
	''' and WareH cases.
	''' </summary>
	Protected Sub UndoTrans(ByVal TranID As String, ByVal MasterID As String, Optional ByRef mg() As RKbaseCommon.RKbaseDSManager = Nothing)
		Dim cmd As New SqlClient.SqlCommand("", mConn, mTrans)
		Dim StatusRec As Boolean
		Dim tr As DataRow
		Dim i As Integer
		Dim strStatement As String

		Select Case TranID
			Case "POReq"
				'check transactions
				strStatement = "UPDATE PORequestDetail SET ReceivedQty=isnull(ReceivedQty,0) - isnull(@PARAM0,0) " _
				  & "WHERE PORequestDetailID=@PARAM1"
				mtbTrans.Rows.Clear()
				' Reuses mdaTrans's select command, so its text and parameters stay changed after
				' this call; AddTrans only uses the adapter's update side.
				Dim s As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='POReq'"
				mdaTrans.SelectCommand.CommandText = s
				mdaTrans.SelectCommand.Parameters.Clear()
				mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
				mtbTrans.Clear()
				mdaTrans.Fill(mtbTrans)
				' StatusRec is True only for the first row and False afterwards; the manager cases
				' pass it to LoadRecord.
				StatusRec = True
				For i = 0 To mtbTrans.Rows.Count - 1
					tr = mtbTrans.Rows(i)
					' Each row's Quantity is subtracted from ReceivedQty of the PORequestDetail
					' row named by SourceID, with a null quantity counting as 0.
					MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strStatement, CommonRes.GetDbl(tr("Quantity")), CommonRes.GetInt(tr("SourceID")))
					StatusRec = False
				Next i
				cmd.Parameters.AddWithValue("@PARAM1", MasterID)
				' The rows are deleted only after all their effects have been reversed.
				cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='POReq'"
				cmd.ExecuteNonQuery()

			Case "OrderDetail"
				Dim s As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='OrderDetail'"
				mdaTrans.SelectCommand.CommandText = s
				mdaTrans.SelectCommand.Parameters.Clear()
				mdaTrans.SelectCommand.Parameters.Add("@PARAM1", MasterID)
				mtbTrans.Clear()
				mdaTrans.Fill(mtbTrans)
				StatusRec = True
				For i = 0 To mtbTrans.Rows.Count - 1
					tr = mtbTrans.Rows(i)
					Dim pmID As String = CommonRes.GetStr(tr("SourceID3"))
					' SourceID3 identifies the PartMaster record whose allocation the row added.
					mg(0).LoadRecord(pmID, StatusRec)
					' Removes this row's Quantity from AllocatedQuantity and saves once per row,
					' so two rows for one part each subtract in turn.
					mg(0).DS.SafeSet(mg(0).DS.SafeGet("PartMaster", "AllocatedQuantity", 0) - CommonRes.GetDbl(tr("Quantity")), "PartMaster", "AllocatedQuantity", 0)
					mg(0).Save()
					StatusRec = False
				Next i
				cmd.Parameters.Add("@PARAM1", MasterID)
				cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='OrderDetail'"
				cmd.ExecuteNonQuery()

			Case "SIPay"
				'check transactions
				strStatement = "UPDATE SupplierInvoiceMaster SET DirectPaidAmt=isnull(DirectPaidAmt,0) - isnull(@PARAM0,0) " _
				  & "WHERE SupplierInvoiceID=@PARAM1"
				Dim s As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='SIPay'"
				mdaTrans.SelectCommand.CommandText = s
				mdaTrans.SelectCommand.Parameters.Clear()
				mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
				mtbTrans.Clear()
				mdaTrans.Fill(mtbTrans)
				StatusRec = True
				For i = 0 To mtbTrans.Rows.Count - 1
					tr = mtbTrans.Rows(i)
					' Reduces the invoice's DirectPaidAmt by the amount stored in Quantity.
					MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strStatement, CommonRes.GetDbl(tr("Quantity")), CommonRes.GetInt(tr("SourceID")))
					StatusRec = False
				Next i
				cmd.Parameters.AddWithValue("@PARAM1", MasterID)
				cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='SIPay'"
				cmd.ExecuteNonQuery()

			Case "RecSI"
				'check transactions
				strStatement = "UPDATE SupplierInvoiceDetail SET DirectRecvAmt=isnull(DirectRecvAmt,0) - isnull(@PARAM0,0) " _
				  & "WHERE SupplierInvoiceDetailID=@PARAM1"
				Dim s As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='RecSI'"
				mdaTrans.SelectCommand.CommandText = s
				mdaTrans.SelectCommand.Parameters.Clear()
				mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
				mtbTrans.Clear()
				mdaTrans.Fill(mtbTrans)
				StatusRec = True
				For i = 0 To mtbTrans.Rows.Count - 1
					tr = mtbTrans.Rows(i)
					' Reduces the invoice detail's DirectRecvAmt by the amount stored in Quantity.
					MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strStatement, CommonRes.GetDbl(tr("Quantity")), CommonRes.GetInt(tr("SourceID")))
					StatusRec = False
				Next i
				cmd.Parameters.AddWithValue("@PARAM1", MasterID)
				cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='RecSI'"
				cmd.ExecuteNonQuery()

			Case "WareH"
				'check transactions
				Dim s As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='WareH'"
				mdaTrans.SelectCommand.CommandText = s
				mdaTrans.SelectCommand.Parameters.Clear()
				mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
				mtbTrans.Clear()
				mdaTrans.Fill(mtbTrans)
				StatusRec = True
				For i = 0 To mtbTrans.Rows.Count - 1
					tr = mtbTrans.Rows(i)
					' SourceID selects the LotMaster record to adjust.
					mg(0).LoadRecord(CommonRes.GetInt(tr("SourceID")), StatusRec)
					' Only rows whose Quantity2 equals 1 lower the lot quantity, but the record is
					' saved either way.
					If CommonRes.GetStr(tr("Quantity2")) = 1 Then
						mg(0).DS.SafeSet(mg(0).DS.SafeGet("LotMaster", "Qty", 0) - CommonRes.GetDbl(tr("Quantity")), "LotMaster", "Qty", 0)
					End If
					mg(0).Save()
					StatusRec = False
				Next i
				cmd.Parameters.Add("@PARAM1", MasterID)
				cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='WareH'"
				cmd.ExecuteNonQuery()
		End Select

	End Sub

	'table operations
	Public Function GetDataRow(ByVal ds As RKbaseDataSet, ByVal tableName As String, ByVal columnName As String, ByVal searchVal As Object) As DataRow
		' Linear scan returning the first row whose column equals searchVal, or Nothing when none
		' does; string values compare case-insensitively.
		Dim dr As DataRow
		For Each dr In ds.Tables(tableName).Rows
			If (ds.SafeGet(columnName, dr) = searchVal) Then
				Return dr
			End If
		Next
		Return Nothing
	End Function

	Public Shared Function GetMarkCorp(ByVal CustID As Integer, ByVal Country As String) As String
		Dim ss As String
		' Customer 230 gets "SQ" whatever the country; unlisted countries give Nothing.
		If CustID = 230 Then
			ss = "SQ"

		Else
			Select Case Country
				Case "България"
					ss = "M"
				Case "Холандия", "Русия"
					ss = "SKG**"
				Case Else
					ss = Nothing
			End Select
		End If
		Return ss
	End Function

	Public Shared Function GetMarketCode(ByVal CustID As Integer, ByVal Country As String) As String
		Dim ss As String
		If CustID = 230 Then
			ss = "SQ"

		Else
			' A Nothing country equals "" in Visual Basic string comparison, so both give Nothing,
			' while any other unlisted country gives "EN".
			Select Case Country
				Case "България"
					ss = "BG"
				Case "Холандия"
					ss = "NL"
				Case "Полша"
					ss = "PL"
				Case "Унгария"
					ss = "HU"
				Case "Словакия"
					ss = "SK"
				Case "Русия"
					ss = "RUS"
				Case "Украйна"
					ss = "UKR"
				Case "Литва"
					ss = "LIT"
				Case ""
					ss = Nothing
				Case Else
					ss = "EN"
			End Select
		End If
		Return ss
	End Function

	''' <summary>
	''' Two listed countries have their own codes; every other value, empty included, gives "DIN".
	''' </summary>
	Public Shared Function GetCAMCode(ByVal Country As String) As String
		Select Case Country
			Case "България"
				Return "BDS"
			Case "Унгария"
				Return "HUN"
			Case Else
				Return "DIN"
		End Select
	End Function

	''' <summary>
	''' Unlisted countries share the same "5x55" value as the first listed country.
	''' </summary>
	Public Shared Function GetMountScr(ByVal Country As String) As String
		Select Case Country
			Case "България"
				Return "5x55"
			Case "Холандия", "Гърция", "Русия"
				Return "5x70"
			Case "Великобритания"
				Return "5x65"
			Case Else
				Return "5x55"

		End Select
	End Function

	''' <summary>
	''' One listed country gives "2M" and another "1"; all others get "2".
	''' </summary>
	Public Shared Function GetBagPC(ByVal Country As String) As String
		Select Case Country
			Case "България"
				Return "1"
			Case "Русия"
				Return "2M"
			Case Else
				Return "2"
		End Select
	End Function
#End Region

End Class
