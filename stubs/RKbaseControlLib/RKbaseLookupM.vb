' Stand-in for the ERP's account-key look-up (RKbaseControlLib.RKbaseLookupM): an RKbaseLookup that, with no
' RowMember of its own, lists the analytic accounts (AccountType 'A') of the chart AccountMaster for the
' current year and the company (CustomParams(0) when given, else CompanyID); its Text is the account key.
Imports System.Windows.Forms
Imports System.Drawing
Namespace RKbaseControlLib

    Public Class RKbaseLookupM
        Inherits RKbaseLookup

        Public Shadows Enum PlacementType
            left = 0
            upper = 1
        End Enum

        Private mCompanyID As Integer = 1

        Public Property Mask As String
        Public Property ParentColumn As DataGridViewColumn
        ''' <summary>Strips everything but digits from the typed key when the control is validated.</summary>
        Public Property RemoveNonDigits As Boolean

        Public Property CompanyID As Integer
            Get
                Return mCompanyID
            End Get
            Set(ByVal value As Integer)
                mCompanyID = value
                SourceChanged()
            End Set
        End Property

        Protected Overrides Function ListSql() As String
            If Not String.IsNullOrEmpty(RowMember) Then Return MyBase.ListSql()
            If String.IsNullOrEmpty(BoundColumn) Then BoundColumn = "AccountKey"
            Return "SELECT AccountKey, AccountDescription FROM AccountMaster WHERE AccountType='A' AND Year=@PARAM0 " &
                   "AND ISNULL(CompanyCode,1)=@PARAM1 ORDER BY AccountKey"
        End Function

        Protected Overrides Function ListParams() As Object()
            If Not String.IsNullOrEmpty(RowMember) Then Return MyBase.ListParams()
            Dim company = If(CustomParams IsNot Nothing AndAlso CustomParams.Count > 0, RKbaseCommon.CommonRes.GetInt(CustomParams(0)), mCompanyID)
            Return New Object() {Date.Today.Year, company}
        End Function

        Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            If RemoveNonDigits AndAlso Text.Any(Function(c) Not Char.IsDigit(c)) Then
                Text = New String(Text.Where(Function(c) Char.IsDigit(c)).ToArray())
            End If
            MyBase.OnValidating(e)
        End Sub

    End Class

End Namespace
