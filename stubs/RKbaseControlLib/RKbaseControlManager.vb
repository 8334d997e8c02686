' Stand-in for the ERP's control manager component (RKbaseControlLib.RKbaseControlManager): it shows a control
' only for the clients it is meant for. SetVisibleOnClient(control, clients) takes a set of
' RKbaseCommon.CommonRes.RKBaseClients flags; 0 means every client. A control meant for other clients
' is hidden.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class RKbaseControlManager
        Inherits Component

        Private ReadOnly mClients As New Dictionary(Of Control, Integer)

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub SetVisibleOnClient(ByVal control As Control, ByVal clients As Integer)
            mClients(control) = clients
            If Not IsForCurrentClient(clients) Then control.Visible = False
        End Sub

        Public Function GetVisibleOnClient(ByVal control As Control) As Integer
            Dim clients As Integer
            Return If(mClients.TryGetValue(control, clients), clients, 0)
        End Function

        Public Shared Function IsForCurrentClient(ByVal clients As Integer) As Boolean
            If clients = 0 Then Return True
            Return (CInt(RKbaseCommon.CommonRes.CurrentClient.Client) And clients) <> 0
        End Function
    End Class

End Namespace
