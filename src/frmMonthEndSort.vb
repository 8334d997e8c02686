' Sets up the month-end sort item grid when the form loads. The grid gets a leading check-box
' column bound to a Selected field, followed by read-only text columns for entity and account
' fields. Rows can be multi-selected, but new rows cannot be added and rows cannot be deleted.
Imports System.Data.SqlClient
Imports Itenso.TimePeriod
Imports RKbaseCommon
Imports RKbaseControlLib
Public Class frmMonthEndSort
    Private Sub frmMonthEndSort_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ReadOnly is cleared for the whole grid so the check boxes can be toggled; each text
        ' column sets its own ReadOnly, so Selected stays the only editable field.
        dgItems.ReadOnly = False
        dgItems.AllowNew = False
        dgItems.AllowMultiselect = True
        dgItems.AllowDelete = False
        Dim clmn As DataGridViewTextBoxColumn
        ' Columns bind by DataPropertyName, so any bound source needs fields with exactly these
        ' names; columns appear in the order they are added.
        Dim clmn1 As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()
        clmn1.HeaderText = "Извади"
        clmn1.DataPropertyName = "Selected"
        clmn1.Width = 60
        dgItems.Columns.Add(clmn1)
        clmn = New DataGridViewTextBoxColumn()
        clmn.ReadOnly = True
        clmn.HeaderText = "Продукт #"
        clmn.DataPropertyName = "EntityID"
        clmn.Width = 100
        dgItems.Columns.Add(clmn)
        clmn = New DataGridViewTextBoxColumn()
        clmn.HeaderText = "Описание"
        clmn.ReadOnly = True
        clmn.DataPropertyName = "EntityDesc"
        clmn.Width = 250
        dgItems.Columns.Add(clmn)
        clmn = New DataGridViewTextBoxColumn()
        clmn.HeaderText = "С-ка материали"
        clmn.ReadOnly = True
        clmn.DataPropertyName = "AccKey"
        clmn.Width = 110
        dgItems.Columns.Add(clmn)
        clmn = New DataGridViewTextBoxColumn()
        clmn.HeaderText = ""
        clmn.ReadOnly = True
        clmn.DataPropertyName = "AccDesc"
        clmn.Width = 200
        dgItems.Columns.Add(clmn)
        clmn = New DataGridViewTextBoxColumn()
        clmn.ReadOnly = True
        clmn.HeaderText = "#"
        clmn.DataPropertyName = "EntityKey"
        clmn.Width = 100
        dgItems.Columns.Add(clmn)
    End Sub
End Class
