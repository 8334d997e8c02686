Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

Friend Class clsWarnings
	Implements IWarningMgr

	Private WithEvents timer As Timer
	Private WithEvents frm As frmWarning
	Private status As Boolean = True
	Private db As MSSqlHelper
	Public Event StatusChanged As Action(Of Integer) Implements IWarningMgr.StatusChanged

	Public Sub New()
		db = MSSqlHelper.CreateInstance
		timer = New Timer
		' The first tick fires after 100 ms so listeners get a count soon after start; each tick
		' then resets the interval to one minute.
		timer.Interval = 100
		timer.Start()
	End Sub
	Private Sub CheckStatus()
		Try
			RaiseEvent StatusChanged(NewWarnings)
		Catch ex As Exception

		End Try
	End Sub
	Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
		Try
			' While the window is open, its reload supplies the count, keeping it equal to what
			' the window shows.
			If frm IsNot Nothing AndAlso Not frm.IsDisposed Then
				RaiseEvent StatusChanged(frm.LoadData)
			Else
				CheckStatus()
			End If
			timer.Interval = 60000
			timer.Start()
		Catch ex As Exception

		End Try
	End Sub
	Private Sub frm_ActionTaken(sender As Object, e As EventArgs) Handles frm.ActionTaken
		RaiseEvent StatusChanged(NewWarnings)
	End Sub

	Private Function NewWarnings() As Integer
		' Zero is reported when no user or employee ID is set.
		NewWarnings = 0
		If CurrentUser IsNot Nothing AndAlso Not String.IsNullOrEmpty(CurrentUser.EmployeeID) Then
			Dim EmplID = GetInt(CurrentUser.EmployeeID)	'Mitarbeiter dieses Users
			Dim q = "SELECT Count(EmplID) FROM Warnings"
			If EmplID > 0 Then q &= " WHERE EmplID=@PARAM0 and Status=0 and IsNull(Deleted,0)=0"
			NewWarnings = GetInt(db.ExecuteScalar(q, {EmplID}))
		Else
			'Kein User eingeloggt
		End If
	End Function

	Public Sub ShowUI() Implements IWarningMgr.ShowUI
		Try
			If frm Is Nothing OrElse frm.IsDisposed Then frm = New frmWarning
			frm.Show()
		Catch ex As Exception
		End Try
	End Sub
End Class
