' Holds raw-material costs for one adjustment code and maps raw materials and components to short
' adjustment codes. A new CostAdjust seeds MaterialCost and MaterialCostFixed with every
' RawMaterials ID at zero. Its default indexer returns the difference between the two when a fixed
' material price is set. The shared functions translate raw-material IDs into pulp or compote
' codes, and component IDs into the same code families, falling back to database lookups.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

Public Class CostAdjust
    Public Property AdjCode As String
    Public Property FixedMaterialPrice As Double
    Public Property FixedCorrectionCoeff As Double
    Public Property MaterialCost As New Dictionary(Of String, Double)
    Public Property MaterialCostFixed As New Dictionary(Of String, Double)
    Public Property CorrectionCoeff As New Dictionary(Of String, Double)

    ''' <summary>
    ''' Returns 0 whenever FixedMaterialPrice is 0.001 or less. Example: a cost of 12.5 against a
    ''' fixed cost of 10, with a price of 3 set, gives 2.5. An ID missing from the dictionaries
    ''' raises KeyNotFoundException, but only when a price is set.
    ''' </summary>
    Default Public ReadOnly Property MaterialCostDelta(materialID As String) As Double
        Get
            If FixedMaterialPrice > 0.001 Then
                Return MaterialCost.Item(materialID) - MaterialCostFixed(materialID)
            End If
            Return 0
        End Get
    End Property

    Public Sub New(ByVal adjCode As String, ByVal fixedMateralPrice As Double, ByVal fixedCorrectionCoef As Double)
        Me.AdjCode = adjCode
        Me.FixedMaterialPrice = fixedMateralPrice
        Me.FixedCorrectionCoeff = fixedCorrectionCoef
        ' Seeding both dictionaries with every raw material lets callers assign by key without
        ' checking first; CorrectionCoeff is not seeded.
        For Each matl As String In RawMaterials
            MaterialCost.Add(matl, 0)
            MaterialCostFixed.Add(matl, 0)
        Next
    End Sub

    ''' <summary>
    ''' A new list is built on every access, so changes to a returned list do not carry over to
    ''' later calls.
    ''' </summary>
    Public Shared ReadOnly Property RawMaterials() As List(Of String)
        Get
            Return New List(Of String) From {"10350001", "10350002", "10350003", "10350004", "10350006", "10350007", "10351002", "10351007", "10351008"}
        End Get
    End Property

    ''' <summary>
    ''' No return type is declared, so callers receive an Object holding a String, and unknown IDs
    ''' give "".
    ''' </summary>
    Public Shared Function GetPulpCode(ByVal rawMatlID As String)
        Select Case rawMatlID
            Case "10350001"
                Return "CHP"
            Case "10350002"
                Return "SCP"
            Case "10350003"
                Return "P"
            Case "10350004"
                Return "APP"
            Case "10350006"
                Return "PLP"
            Case "10350007"
                Return "PEP"
            Case "10351002", "10351007", "10351008"
                Return "PPR"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Covers the same IDs as GetPulpCode with "J" codes, except 10350003, which has no compote
    ''' code and returns "".
    ''' </summary>
    Public Shared Function GetCompoteCode(ByVal rawMatlID As String)
        Select Case rawMatlID
            Case "10350001"
                Return "JCH"
            Case "10350002"
                Return "JSC"
            Case "10350004"
                Return "JAP"
            Case "10350006"
                Return "JPL"
            Case "10350007"
                Return "JPE"
            Case "10351002", "10351007", "10351008"
                Return "JPP"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Order matters: fixed component IDs map first to pulp codes. Next, LC_PRODUCT lists combined
    ''' with the product category map to compote codes. After that comes the database group, and "0"
    ''' is returned when nothing matches.
    ''' </summary>
    Public Shared Function GetComponentAlrenorAdjustemntType(ByVal compID As String) As String

        If compID = "30ZGP" Then
            Return "P"
        ElseIf compID = "20ZGP" Or compID = "20PKF" Then '2017-05-10: включва PKF за сек.приходи
            Return "CHP"
        ElseIf compID = "10ZGP" Then
            Return "SCP"
        ElseIf compID = "40ZGP" Then
            Return "APP"
        ElseIf compID = "50ZGP" Then
            Return "PLP"
        ElseIf compID = "80ZGP" Then
            Return "PEP"
        ElseIf compID = "90ZGP" Then
            Return "PPR"
        End If


        'Това в техническите карти
        If InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "020", "022", "021", "0217", "0219", "0220", "220", "221", "228") AndAlso CommonDAL.GetProductCategoryCode(compID) = "COMP" Then
            Return "JCH"

        ElseIf InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "010", "110", "111", "012", "011", "112") AndAlso CommonDAL.GetProductCategoryCode(compID) = "COMP" Then
            Return "JSC"

        ElseIf InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "060", "061", "050", "052", "051", "272") AndAlso CommonDAL.GetProductCategoryCode(compID) = "COMP" Then
            Return "JAP"

        ElseIf InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "070", "072", "071", "080", "077", "0716", "078") AndAlso CommonDAL.GetProductCategoryCode(compID) = "COMP" Then
            Return "JPL"

        ElseIf InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "120", "130", "137", "136", "138") AndAlso CommonDAL.GetProductCategoryCode(compID) = "COMP" Then
            Return "JPE"

        ElseIf InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "300", "350") AndAlso CommonDAL.GetProductCategoryCode(compID) = "VEGE" Then
            Return "JPP"

        Else
            ' The PEA_CAT group returned by ComponentEntityGroup maps 10 to J3, 12 to J1 and 11 to
            ' J2; any other result falls through to "0".
            Select Case GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select dbo.ComponentEntityGroup(@PARAM0,'PEA_CAT',null)", compID))
                Case 10
                    Return "J3"
                Case 12
                    Return "J1"
                Case 11
                    Return "J2"
            End Select

            Return "0"
        End If

    End Function

End Class
