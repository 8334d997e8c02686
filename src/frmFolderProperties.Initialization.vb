' Partial form that edits one folder record, whose kind is chosen by Mode and whose key is
' FolderID; both must be set before the form loads. On load it reads the record into a DataSet,
' trims the tab pages to the chosen kind, binds the controls and then marks the data unchanged. On
' closing it asks whether to save if the user changed bound rows. For component folders flagged as
' config folders, the account, group and product lookups are disabled.
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.MSSqlHelper

Partial Public Class frmFolderProperties
    Inherits System.Windows.Forms.Form

    Public ReadOnly Property TabFolders As RKbaseControlLib.RKbaseTabControl
        Get
            Return tpTabFolders
        End Get
    End Property

    Public Property FolderID As Integer
        Get
            Return mFolderID
        End Get
        Set(ByVal value As Integer)
            mFolderID = value
        End Set
    End Property

    Public Property Mode As FolderMode
        Get
            Return mMode
        End Get
        Set(ByVal value As FolderMode)
            mMode = value
        End Set
    End Property

    ''' <summary>
    ''' Any pending edit is committed first so that HasChanges sees it. The style sums OkCancel (1)
    ''' and AbortRetryIgnore (2) to 3, which shows Yes/No/Cancel buttons. No closes the form with a
    ''' Cancel result. Yes closes only if SaveChanges succeeds. Cancel keeps the form open. If an
    ''' error occurs, it is shown and the closing is not cancelled by this handler.
    ''' </summary>
    Private Sub frmFolderProperties_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            EndCurrentEdit()
            If mData.HasChanges(DataRowState.Modified) Then
                Dim msgRes As Microsoft.VisualBasic.MsgBoxResult = MsgBox(My.Resources.CustCommon.strSaveChanges, MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, "DraroVo")
                Select Case msgRes
                    Case MsgBoxResult.No
                        DialogResult = Windows.Forms.DialogResult.Cancel
                    Case MsgBoxResult.Yes
                        If Not SaveChanges() Then e.Cancel = True
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                End Select
            End If
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' The order matters. Data is loaded before the controls are bound to it. AcceptChanges then
    ''' clears any row states set while loading and binding, so the closing prompt reacts only to
    ''' the user's edits.
    ''' </summary>
    Private Sub frmFolderProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadData()
        InitControls()
        BindControls()
        mData.AcceptChanges()
        ' Only component folders can be config folders. For them, the account keys and product
        ' classifications are shown but cannot be edited.
        If IsConfigFolder() Then
            lkExpMainAccKey1.Enabled = False
            lkExpCoopAccKey.Enabled = False
            lkExpMatlAccKey1.Enabled = False
            lkExpSalaryAccKey.Enabled = False

            lkIncomeAcc1.Enabled = False
            lkMatlAcc1.Enabled = False
            lkProdAcc1.Enabled = False
            lkStockAcc1.Enabled = False


            lkpProductCategory.Enabled = False
            lkpProductGroup.Enabled = False
            lkpExpDistribAccKey.Enabled = False
            lkpExpAdminAccKey.Enabled = False
            lkpExpSalesAccKey.Enabled = False
            flExpCoopAccKey.Enabled = False
            flExpMainAcc1.Enabled = False
            flExpMatlAcc1.Enabled = False
            flExpSalaryAccKey.Enabled = False
            flIncomeAcc1.Enabled = False
            flMatlAcc1.Enabled = False
            flProdAcc1.Enabled = False
            flStockAcc1.Enabled = False

            drdExpDistribGroup.Enabled = False
            drdExpSalaryGroup.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns True only in Components mode, when the IsConfig column of the ComponentFolder row
    ''' with the current FolderID converts to true through GetBool. Every other mode returns False
    ''' without querying the database.
    ''' </summary>
    Private Function IsConfigFolder()
        If Mode = FolderMode.Components Then
            Dim sqlQ As String = "select IsConfig from ComponentFolder where ID=@PARAM0"
            Return GetBool(GlobalMSSqlHelper.ExecuteScalar(sqlQ, FolderID))
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes every tab page that does not belong to the current mode and selects the one that
    ''' does. The components mode keeps tpOther, while the other three modes remove it and put focus
    ''' on their mask text box.
    ''' </summary>
    Private Sub InitControls()
        Select Case Mode
            Case FolderMode.Components
                tpTabFolders.SelectedTab = tpComponents
                tpTabFolders.TabPages.Remove(tpMaterials)
                tpTabFolders.TabPages.Remove(tpInstruments)
                tpTabFolders.TabPages.Remove(tpMesurments)
            Case FolderMode.Instruments
                tpTabFolders.SelectedTab = tpInstruments
                tpTabFolders.TabPages.Remove(tpMaterials)
                tpTabFolders.TabPages.Remove(tpMesurments)
                tpTabFolders.TabPages.Remove(tpComponents)
                tpTabFolders.TabPages.Remove(tpOther)
                txtInstrumentMask.Select()
            Case FolderMode.Materials
                tpTabFolders.SelectedTab = tpMaterials
                tpTabFolders.TabPages.Remove(tpInstruments)
                tpTabFolders.TabPages.Remove(tpMesurments)
                tpTabFolders.TabPages.Remove(tpComponents)
                tpTabFolders.TabPages.Remove(tpOther)
                txtMaterialMask.Select()
            Case FolderMode.Mesurments
                tpTabFolders.SelectedTab = tpMesurments
                tpTabFolders.TabPages.Remove(tpMaterials)
                tpTabFolders.TabPages.Remove(tpInstruments)
                tpTabFolders.TabPages.Remove(tpComponents)
                tpTabFolders.TabPages.Remove(tpOther)
                txtMesurmentMask.Select()
        End Select

        ' When the SupportProductGroup setting is off, all product group labels, lookups and the
        ' text box are hidden.
        If Not SettingBool("SupportProductGroup") Then
            lblProductGroup.Visible = False
            lkpProductGroup.Visible = False
            lblProductGroup2.Visible = False
            lkpProductGroup2.Visible = False
            lblProductGroup3.Visible = False
            lkpProductGroup3.Visible = False
            lblProductGroup4.Visible = False
            lkpProductGroup4.Visible = False
            txtProductGroup.Visible = False
        End If
        ' The compContr check box caption is replaced for one client only.
        If (CurrentClient.Client = RKBaseClients.VELVIMEX) Then
            chkCompContr.Text = "Изключи от Stock List/Сайт"
        End If
    End Sub

    Private Sub LoadData()
        ' Only the table for the current mode is loaded, filtered by mFolderID. The other three
        ' fields keep whatever they held before.
        Select Case Mode
            Case FolderMode.Instruments
                mInstrument = GlobalMSSqlHelper.LoadDataTable("SELECT * From InstrumentType Where InstrumentTypeID=@PARAM0", True, mFolderID)
            Case FolderMode.Materials
                mMaterial = GlobalMSSqlHelper.LoadDataTable("SELECT * FROM MaterialFolders WHERE ID=@PARAM0", True, mFolderID)
            Case FolderMode.Mesurments
                mMesurment = GlobalMSSqlHelper.LoadDataTable("SELECT * FROM MeasurementInstrumentType WHERE ID=@PARAM0", True, mFolderID)
            Case FolderMode.Components
                mComponent = GlobalMSSqlHelper.LoadDataTable("SELECT * FROM ComponentFolder WHERE ID=@PARAM0", True, mFolderID)
        End Select
        ' A new DataSet receives all four table fields, so the closing handler can check changes
        ' across them with a single HasChanges call.
        mData = New DataSet
        mData.Tables.Add(mInstrument)
        mData.Tables.Add(mMesurment)
        mData.Tables.Add(mMaterial)
        mData.Tables.Add(mComponent)
    End Sub

End Class
