' Keeps three price columns of a DataRow in step: price per piece, per meter and per kg, where per
' meter = unit / length and per kg = unit / weight. Callers invoke the *Updated method for the
' column that was edited. That method sets a flag so the Set* helpers leave that column alone,
' then recomputes the other two. Length and weight come from row columns when their field names
' are given; otherwise they come from a database lookup by component ID.
Imports RKbaseCommon

Public Class PriceConverter

    Property ComponentIDField As String
    Property LengthPerPcsField As String
    Property WeightPerPcsFiled As String
    Property UnitPriceField As String
    Property UnitPricePerMeterField As String
    Property UnitPricePerKgField As String
    Property GroupedComponentQtyIDField As String
    ''' <summary>
    ''' Each flag is True only during one *Updated call and tells the Set* helpers which column is
    ''' the source.
    ''' </summary>
    Private Property UnitPriceCalculating As Boolean
    Private Property UnitPricePerMeterCalculating As Boolean
    Private Property UnitPricePerKgCalculating As Boolean

    ''' <summary>
    ''' За спецификации, който НЕ групират компонентите с еднакво ID
    ''' </summary>
    Public Sub New(componentIDField As String,
                   unitPriceField As String, unitPricePerMeterField As String, unitPricePerKgField As String,
                   lengthPerPcsField As String, weightPerPcsField As String)

        Me.ComponentIDField = componentIDField
        Me.UnitPriceField = unitPriceField
        Me.UnitPricePerKgField = unitPricePerKgField
        Me.UnitPricePerMeterField = unitPricePerMeterField

        Me.LengthPerPcsField = lengthPerPcsField
        Me.WeightPerPcsFiled = weightPerPcsField
    End Sub

    ''' <summary>
    ''' За спецификации, който ГРУПИРАТ компонентите с еднакво ID
    ''' </summary>
    Public Sub New(componentIDField As String,
                   unitPriceField As String, unitPricePerMeterField As String, unitPricePerKgField As String,
                   lengthPerPcsField As String, weightPerPcsField As String,
                   groupedComponentQtyIDField As String)

        Me.ComponentIDField = componentIDField
        Me.UnitPriceField = unitPriceField
        Me.UnitPricePerKgField = unitPricePerKgField
        Me.UnitPricePerMeterField = unitPricePerMeterField

        Me.LengthPerPcsField = lengthPerPcsField
        Me.WeightPerPcsFiled = weightPerPcsField
        Me.GroupedComponentQtyIDField = groupedComponentQtyIDField
    End Sub

    ''' <summary>
    ''' Example: unit price 12, length 3 and weight 0.5 give 4 per meter and 24 per kg.
    ''' </summary>
    Public Sub UnitPriceUpdated(dr As DataRow)
        Me.UnitPriceCalculating = True
        SetUnitPricePerKg(dr)
        SetUnitPricePerMeter(dr)
        Me.UnitPriceCalculating = False
    End Sub

    ''' <summary>
    ''' SetUnitPrice runs first, so SetUnitPricePerKg divides the new unit price: per meter 5 and
    ''' length 3 give a unit price of 15, then per kg 15 / 0.5 = 30.
    ''' </summary>
    Public Sub UnitPricePerMeterUpdated(dr As DataRow)
        Me.UnitPricePerMeterCalculating = True
        SetUnitPrice(dr)
        SetUnitPricePerKg(dr)
        Me.UnitPricePerMeterCalculating = False
    End Sub

    Public Sub UnitPricePerKgUpdated(dr As DataRow)
        Me.UnitPricePerKgCalculating = True
        SetUnitPrice(dr)
        SetUnitPricePerMeter(dr)
        Me.UnitPricePerKgCalculating = False
    End Sub

    Private Sub SetUnitPrice(dr As DataRow)
        If String.IsNullOrEmpty(UnitPriceField) Then Exit Sub
        If UnitPriceCalculating Then Exit Sub
        If UnitPricePerMeterCalculating Then
            Dim ln As Double = GetLenghtPerPcs(dr)
            ' Lengths or weights at or below 0.0001 leave the unit price unchanged.
            If ln > 0.0001 Then
                dr.Item(UnitPriceField) = CommonRes.GetDbl(dr.Item(UnitPricePerMeterField)) * ln
            End If
        End If
        If UnitPricePerKgCalculating Then
            Dim wt As Double = GetWeightPerPcs(dr)
            If wt > 0.0001 Then
                dr.Item(UnitPriceField) = CommonRes.GetDbl(dr.Item(UnitPricePerKgField)) * wt
            End If
        End If
    End Sub

    Private Sub SetUnitPricePerMeter(dr As DataRow)
        If dr Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(UnitPricePerMeterField) Then Exit Sub
        If UnitPricePerMeterCalculating Then Exit Sub
        Dim ln As Double = GetLenghtPerPcs(dr)
        ' With a length at or below 0.001, the per-meter price stays as it was instead of being
        ' divided by a near-zero value.
        If ln > 0.001 Then
            dr.Item(UnitPricePerMeterField) = CommonRes.GetDbl(dr.Item(UnitPriceField)) / ln
        End If
    End Sub

    Private Sub SetUnitPricePerKg(dr As DataRow)
        If dr Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(UnitPricePerKgField) Then Exit Sub
        ' In grouping mode, rows with a value in the grouped quantity column keep their per-kg
        ' price; with the first constructor this field is empty and the check is skipped.
        If Not String.IsNullOrEmpty(GroupedComponentQtyIDField) AndAlso Not dr.IsNull(GroupedComponentQtyIDField) Then Exit Sub
        If UnitPricePerKgCalculating Then Exit Sub
        Dim wt As Double = GetWeightPerPcs(dr)
        If wt > 0.001 Then
            dr.Item(UnitPricePerKgField) = CommonRes.GetDbl(dr.Item(UnitPriceField)) / wt
        End If
    End Sub

    Private Function GetComponentValue(dr As DataRow, valueName As String) As Double
        ' Runs one query per call on vComponentWithAttributes by the row's component ID. valueName
        ' is placed in the SQL text, and the callers here pass only LENGTH or NET_WEIGHT.
        Return CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(String.Format("SELECT {0} FROM vComponentWithAttributes WHERE ID=@PARAM0", valueName), dr.Item(ComponentIDField)))
    End Function

    Private Function GetLenghtPerPcs(dr As DataRow) As Double
        If Not String.IsNullOrEmpty(LengthPerPcsField) Then
            Return CommonRes.GetDbl(dr.Item(LengthPerPcsField))
        Else
            Return GetComponentValue(dr, "LENGTH")
        End If
    End Function

    Private Function GetWeightPerPcs(dr As DataRow) As Double
        If Not String.IsNullOrEmpty(WeightPerPcsFiled) Then
            Return CommonRes.GetDbl(dr.Item(WeightPerPcsFiled))
        Else
            Return GetComponentValue(dr, "NET_WEIGHT")
        End If
    End Function
End Class
