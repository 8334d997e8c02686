Imports CustCommon
Imports RKbaseCommon

''' <summary>The product-configuration formulas: BaseFormulaCalc, CompatFormulaCalc, CalcFormula.</summary>
<Collection("db")>
Public Class FormulaTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Builds an attribute table from flat triples of AttrID, Value and AttrValueSetID, stepping by
    ''' three, so Attrs("LEN", " 12 ", 0, "COL", "R", 4) gives two rows; an argument count that is
    ''' not a multiple of three throws on the missing item.
    ''' </summary>
    Private Shared Function Attrs(ParamArray idValueSet() As Object) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("AttrID")
        dt.Columns.Add("Value")
        dt.Columns.Add("AttrValueSetID", GetType(Integer))
        For i = 0 To idValueSet.Length - 1 Step 3
            dt.Rows.Add(idValueSet(i), idValueSet(i + 1), idValueSet(i + 2))
        Next
        Return dt
    End Function

    <Fact>
    Public Sub FormulasReadAttributesTheirTextsConstantsRatesAndTheComponentsKind()
        ' Each test empties the tables it reads before inserting fixed IDs, so rows left in the
        ' shared database by other tests cannot collide or change results.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.FormulaConst; DELETE FROM exact.AttrValueSetValues; DELETE FROM CurrencyRates")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.FormulaConst (ID, Name, Type, Value) VALUES (1, 'K', 0, '1.5'), (2, 'T', 1, 'steel')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.AttrValueSetValues (ID, AttrValueSetID, Value, Description, DescriptionEng) VALUES (1, 4, 'R', 'Червен', 'Red'), (2, 5, 'R', 'Кръгъл', 'Round')")
        db.Sql.ExecuteNonQuery("INSERT INTO CurrencyRates (CurrencyID, Date, Rate, RateBuy) VALUES ('EUR', '2024-01-01', 1.95583, 1.9)")
        ' COL's value set is 4, so its descriptions must come from the set-4 row for "R", not the
        ' set-5 row that has the same value.
        Dim calc As New BaseFormulaCalc(db.Sql) With {.AttrData = Attrs("LEN", " 12 ", 0, "COL", "R", 4), .RootAttrData = Attrs("LEN", "100", 0),
                                                      .Value_ComponentType = 0, .CurrencyDate = New Date(2024, 6, 1)}
        ' Expects the lowercase name to find "LEN" and the padded " 12 " to parse, giving 12*2 +
        ' 1.5 = 25.5.
        Assert.Equal(25.5, calc.EvaluateDouble("attrvalue(""len"")*2 + constvalue(""K"")"))
        Assert.Equal("steel/Red/100", calc.EvaluateString("constvalue(""T"") & ""/"" & attrdescr2(""COL"") & ""/"" & rootattrvalue(""LEN"")"))
        Assert.Equal("Червен", calc.EvaluateString("attrdescr(""COL"")"))
        ' A component type of 0 is expected to count as a detail and not as a node.
        Assert.True(calc.EvaluateBool("isdetail() and attrexists(""COL"") and not isnode()"))
        Assert.False(calc.EvaluateBool("attrexists(""W"")"))
        ' The only EUR rate is dated before the CurrencyDate, and both currencyrate and
        ' currencyratebuy are expected to return it.
        Assert.Equal(1.95583, calc.EvaluateDouble("currencyrate(""EUR"")"))
        Assert.Equal(1.9, calc.EvaluateDouble("currencyratebuy(""EUR"")"))
        ' Division by zero is expected to yield 0 rather than an error, and an unknown function to
        ' yield an empty string.
        Assert.Equal(0.0, calc.EvaluateDouble("attrvalue(""LEN"") / 0"))
        Assert.Equal("", calc.EvaluateString("nosuchfunction(1)"))
        calc.Value_MaterialUnitCode = "kg"
        ' ClearContext is expected to drop the unit code set just before it.
        calc.ClearContext()
        Assert.Equal("", calc.EvaluateString("materialunitcode()"))
    End Sub

    <Fact>
    Public Sub TheCompatibleCalculationTakesAMissingValueAsAMatch()
        Dim base As New BaseFormulaCalc(db.Sql) With {.AttrData = Attrs("D", "20", 0)}
        Dim compat As New CompatFormulaCalc(db.Sql) With {.AttrData = Attrs("D", "20", 0)}
        ' X is missing, so even the contradictory = and <> tests are expected to hold in the
        ' compatible calculation.
        For Each f In {"attrvalue(""X"")=""A""", "attrvalue(""X"")>5", "attrvalue(""X"")<>""A"""}
            Assert.True(compat.EvaluateBool(f), f)
        Next
        Assert.False(base.EvaluateBool("attrvalue(""X"")=""A"""))
        ' Present values are compared as usual: 20 passes >=20, <=20 and <>"21" but fails ="21"
        ' and <5.
        Assert.True(compat.EvaluateBool("attrvalue(""D"")>=20 and attrvalue(""D"")<=20 and attrvalue(""D"")<>""21"""))
        Assert.False(compat.EvaluateBool("attrvalue(""D"")=""21"""))
        Assert.False(compat.EvaluateBool("attrvalue(""D"")<5"))
    End Sub

    ' A component's packing is the first packing whose use formula holds for it; its quantity formula counts.
    <Fact>
    Public Sub TheGroupPackingIsTheFirstWhoseFormulaHoldsForTheComponent()
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentAttr; DELETE FROM Component; DELETE FROM FormulaDef")
        ' Formulas 1 and 2 split the diameter at 50, and formula 3 turns it into a pack quantity.
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDef (ID, Text) VALUES (1, 'attrvalue(""D"")>50'), (2, 'attrvalue(""D"")<=50'), (3, '1000/attrvalue(""D"")')")
        ' OLD's use formula also holds for D=40, yet SMALL is the packing expected.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Name, Status, PackingUse_FormulaID, PackingQty_FormulaID) VALUES " &
                               "('BIG', 'Big box', 0, 1, NULL), ('SMALL', 'Small box', 0, 2, 3), ('OLD', 'Old box', 2, 2, NULL), ('P1', 'Pipe', 0, NULL, NULL)")
        db.Sql.ExecuteNonQuery("UPDATE Component SET Description='', DescriptionEng='', Type=0")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('P1', 'D', '40')")
        ' For D=40, BIG's 40>50 fails and SMALL's 40<=50 holds.
        Assert.Equal("SMALL", CommonDAL.FindGroupPackingID("P1"))
        ' SMALL's quantity formula gives 1000/40 = 25.
        Assert.Equal(25, CommonDAL.GetGroupPackQty("P1", "SMALL"))
        ' compcode() is expected to give the name "Pipe", not the ID "P1".
        Assert.Equal("Pipe-40", CommonDAL.CalcFormula("P1", "compcode() & ""-"" & attrvalue(""D"")"))
        Assert.Null(CommonDAL.CalcFormula("NONE", 3))
    End Sub
End Class
