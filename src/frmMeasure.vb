Option Compare Text
Imports System.IO
Imports System.IO.Ports
Imports RKbaseCommon
Imports RKbaseControlLib

Public Class frmMeasure
	'Форма за измерване

	'Форма играе ролята на обвивка за клас SerialPort, предоставя само UI за управление на серийния порт без да променя нито алгоритмите за работа с него, нито настройките
	'В последствие би могла да далее да играе ролята на обвивка за драйвери за устойствата (напр. кантара) за които се грижим


	Public Property LastIndex = 7 'Индекс на байта, съответстващ на последния записан в масива байт
	Public Property DecimalFormat As String

	Private mWeight As Decimal
	Public Property Weight As Decimal
		Get
			Return mWeight
		End Get
		Set(value As Decimal)
			mWeight = value
			' Setting Weight also rewrites the text box, so the latest reading replaces whatever
			' was typed there.
			txtReading.Text = value.ToString(DecimalFormat)
		End Set
	End Property


	Private _comManager As SerialPortManager
	Dim flag As Boolean 'tmp
	Dim data As String = String.Empty 'Данни за показване
	Dim buffer As New List(Of Byte)
	''' <summary>
	''' Първо изком первоначално данните
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub frmMeasure_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		Try
			' flag True is what unlocks manual entry below, whether it comes from StartListening
			' or from a failed connection.
			flag = False
			_comManager = New SerialPortManager(CommonRes.SettingStr("ScaleNote_COM"))
			_comManager.CurrentSerialSettings.BaudRate = 9600
			_comManager.CurrentSerialSettings.DataBits = 8
			_comManager.CurrentSerialSettings.Parity = Parity.None
			_comManager.CurrentSerialSettings.StopBits = StopBits.One
			AddHandler _comManager.NewSerialDataRecieved, AddressOf _comManager_NewSerialDataRecieved
			flag = _comManager.StartListening()
		Catch ex As IOException
			flag = True
			MessageBox.Show("Неуспешно свързване с кантар. Моля проверете че устройството е правилно прикачено и рестартирайте програмата.")
		Catch ex As Exception
			flag = True
			MessageBox.Show(ex.Message)
		End Try
		If flag And CommonRes.InList(CommonRes.CurrentUser.UserGroupName, {"Admin", "PowerUser"}) Then
			txtReading.ReadOnly = False
		Else
			txtReading.ReadOnly = True
		End If

	End Sub


	Private Sub _comManager_NewSerialDataRecieved(sender As Object, e As SerialDataEventArgs)
		Try
			' Once over 1024 bytes the buffer is emptied and this chunk is dropped too; later
			' frames start clean.
			If buffer.Count > 1024 Then 'В противен случай възниква риск от препълване за много продълижетелни работни сесии. 1 Кб е усещането ми за разумен обем
				buffer.Clear()
				Return
			End If

			For i = 0 To e.Data.Length - 1
				buffer.Add(e.Data(i))
			Next

			' A frame is 8 bytes with CR (13) at offset LastIndex; fewer bytes cannot hold one.
			If buffer.Count < 8 Then
				Return
			End If


			Dim arrchar As String = String.Empty
			For Each item As Byte In buffer
				arrchar &= String.Format("{0} ", item)
			Next
			LogMsg(String.Format("Buffer: {0}", arrchar), "")
			' The last CR is used, so only the newest complete frame is shown.
			Dim crIndex = buffer.LastIndexOf(13) 'Задължително е да се проверява изрично последния да е изминал целенасочено..защото може да е от предишето измерване - при забиване на буфера например.
			LogMsg(String.Format("Last index: {0}", crIndex), "")
			' Below LastIndex the CR cannot close a full frame. With CR at 15, reading starts at 9
			' and takes bytes 9–14.
			If crIndex >= LastIndex Then
				ShowData((crIndex - LastIndex) + 1)
			End If


		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub


	Private Sub ShowData(ind As Integer)
		Dim strres As String = String.Empty
		Dim res As Integer = 0

		For i As Integer = 0 To 5
			strres &= Chr(buffer(ind + i))
		Next
		LogMsg(String.Format("str res:{0}", strres), "")
		' Text that is not a whole number leaves Weight unchanged, but the buffer is still reset.
		If Integer.TryParse(strres.Trim, res) Then
			Weight = res
		End If
		' The buffer is replaced so bytes already shown are not parsed again.
		buffer = New List(Of Byte)
	End Sub



	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
		Dim res As Decimal
		If Decimal.TryParse(txtReading.Text, res) Then
			Me.Weight = res
			Me.DialogResult = DialogResult.OK
		Else
			' Unparseable text closes the dialog as Cancel rather than keeping it open.
			Me.DialogResult = DialogResult.Cancel
		End If
	End Sub

	Private Sub frmMeasure_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
		If _comManager IsNot Nothing Then
			_comManager.Dispose()
		End If
	End Sub
End Class
