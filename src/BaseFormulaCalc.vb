' Extends the CalcExp expression evaluator with named functions that read the current component's
' context: attribute tables, constants, currency rates, material data and the operation route. The
' caller fills the public context fields before evaluating, and ClearContext resets most of them
' between components. calc_function maps each function name to a lookup and passes unknown names
' to the base class. AttrDetails and ConstData are loaded from the database on first read and then
' reused. The Evaluate wrappers turn any exception into a default value. Option Compare Text makes
' string comparisons here, including the Select Case on function names, case-insensitive.
Option Compare Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports RKbaseCommon

Public Class BaseFormulaCalc
    Inherits RKbaseCommon.CalcExp
    Property SqlHelper As RKbaseCommon.MSSqlHelper
    Public Const FUNC_AttrValue As String = "attrvalue"
    Public Const FUNC_ParentAttrValue As String = "parentattrvalue"
    Public Const FUNC_RootAttrValue As String = "rootattrvalue"
    Public Const FUNC_AttrExists As String = "attrexists"
    Public Const FUNC_ParentAttrExists As String = "parentattrexists"
    Public Const FUNC_RootAttrExists As String = "rootattrexists"
    Public Const FUNC_ConstValue As String = "constvalue"
    Public Const FUNC_CurrencyRate As String = "currencyrate"
    Public Const FUNC_CurrencyRateBuy As String = "currencyratebuy"
    Public Const FUNC_CurrencyRateSell As String = "currencyratesell"
    Public Const FUNC_Value As String = "v"
    Public Const FUNC_LotAmount As String = "lotamount"
    Public Const FUNC_CompCode As String = "compcode"
    Public Const FUNC_ClassID As String = "classid"
    Public Const FUNC_QtyInParent As String = "qtyinparent"
    Public Const FUNC_CompDescr As String = "compdescr"
    Public Const FUNC_CompDescr2 As String = "compdescr2"
    Public Const FUNC_IsDetail As String = "isdetail"
    Public Const FUNC_IsNode As String = "isnode"
    Public Const FUNC_MatchMaterial As String = "matchmaterial"
    Public Const FUNC_MaterialDim As String = "materialdim"
    Public Const FUNC_MaterialUnitWeight As String = "materialunitweight"
    Public Const FUNC_MaterialUnitCode As String = "materialunitcode"
    Public Const FUNC_WorkUnitGroupBarRemnant As String = "barremnant"
    Public Const FUNC_Density As String = "density"
    Public Const FUNC_CurrentOper As String = "currentoper"
    Public Const FUNC_PreviousOper As String = "previousoper"
    Public Const FUNC_PassedOper As String = "passedoper"
    Public Const FUNC_AttrDescr As String = "attrdescr"
    Public Const FUNC_AttrDescr2 As String = "attrdescr2"
    ''' <summary>
    ''' The constructor hands this list to the base class as ExternalFunctions, so a function added
    ''' to calc_function also needs its name in this list.
    ''' </summary>
    Public Shared ReadOnly ALL_FUNC_NAMES As String() = New String() {
        FUNC_AttrValue,
        FUNC_ParentAttrValue,
        FUNC_RootAttrValue,
        FUNC_AttrExists,
        FUNC_RootAttrExists,
        FUNC_ParentAttrExists,
        FUNC_ConstValue,
        FUNC_CurrencyRate,
        FUNC_CurrencyRateBuy,
        FUNC_CurrencyRateSell,
        FUNC_Value,
        FUNC_LotAmount,
        FUNC_CompCode,
        FUNC_ClassID,
        FUNC_QtyInParent,
        FUNC_IsDetail,
        FUNC_IsNode,
        FUNC_MatchMaterial,
        FUNC_MaterialDim,
        FUNC_MaterialUnitWeight,
        FUNC_MaterialUnitCode,
        FUNC_WorkUnitGroupBarRemnant,
        FUNC_Density,
        FUNC_CurrentOper,
        FUNC_PreviousOper,
        FUNC_PassedOper,
        FUNC_AttrDescr,
        FUNC_AttrDescr2,
        FUNC_CompDescr,
        FUNC_CompDescr2
    }

    Private mAttrDetails As DataTable
    Private mConstData As DataTable
    Property CurrencyDate As Date?

    ''' <summary>
    ''' ExternalFunctions is set before the helper is stored, and the lazy table properties use
    ''' SqlHelper only on first read.
    ''' </summary>
    Public Sub New(sqlHelper As RKbaseCommon.MSSqlHelper)
        Me.ExternalFunctions = BaseFormulaCalc.ALL_FUNC_NAMES
        Me.SqlHelper = sqlHelper
    End Sub

    ''' <summary>
    ''' Loaded on the first Get while the field is still Nothing, then cached. Assigning Nothing
    ''' makes the next Get reload it from the database.
    ''' </summary>
    Public Property AttrDetails As DataTable
        Get
            If mAttrDetails Is Nothing Then
                mAttrDetails = SqlHelper.LoadDataTable("SELECT * FROM exact.AttrValueSetValues")
            End If
            Return mAttrDetails
        End Get
        Set(ByVal value As DataTable)
            mAttrDetails = value
        End Set
    End Property

    Public Property ConstData As DataTable
        Get
            If mConstData Is Nothing Then
                mConstData = SqlHelper.LoadDataTable("SELECT * FROM exact.FormulaConst")
            End If
            Return mConstData
        End Get
        Set(ByVal value As DataTable)
            mConstData = value
        End Set
    End Property


    ''' <summary>
    ''' Takes the first row whose Name matches. Type 0 gives a Double, Type 1 gives a String, and
    ''' any other type gives 0. A missing table or a missing name gives "". The name is inserted
    ''' into the filter text unescaped, so a quote inside it breaks the filter expression.
    ''' </summary>
    Function Calc_ConstValue(ByVal constData As DataTable, ByVal constName As String) As Object
        If constData Is Nothing Then Return ""
        Dim res As DataRow() = constData.Select($"Name='{constName}'")

        If res.Length > 0 Then
            If res(0)("Type") = 0 Then
                Return CDbl_(res(0)("Value"))
            ElseIf res(0)("Type") = 1 Then
                Return CStr_(res(0)("Value"))
            Else
                Return 0
            End If
        End If
        Return ""
    End Function


    ''' <summary>
    ''' The "v" function passes its argument as a string, and it is converted to Integer on the
    ''' call. A non-numeric argument therefore throws before the lookup runs.
    ''' </summary>
    Function Calc_AttrValueByID(ByVal attrData As DataTable, ByVal valueID As Integer) As Object
        If attrData Is Nothing Then Return ""
        Dim res As DataRow() = attrData.Select("ID=" & valueID)
        If res.Length > 0 Then
            Return res(0)("Value").ToString
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The rate comes from a database scalar function evaluated at CurrencyDate, and
    ''' CommonRes.GetDbl converts the result. The Buy and Sell variants below differ only in the
    ''' function they call.
    ''' </summary>
    Function Calc_CurrencyRate(ByVal currencyID As String) As Double
        Return CommonRes.GetDbl(SqlHelper.ExecuteScalar("SELECT exact.fGetCurencyRate(@PARAM0, @PARAM1)", currencyID, CurrencyDate))
    End Function

    Function Calc_CurrencyRateBuy(ByVal currencyID As String) As Double
        Return CommonRes.GetDbl(SqlHelper.ExecuteScalar("SELECT exact.fGetCurencyRateBuy(@PARAM0, @PARAM1)", currencyID, CurrencyDate))
    End Function

    Function Calc_CurrencyRateSell(ByVal currencyID As String) As Double
        Return CommonRes.GetDbl(SqlHelper.ExecuteScalar("SELECT exact.fGetCurencyRateSell(@PARAM0, @PARAM1)", currencyID, CurrencyDate))
    End Function

    ''' <summary>
    ''' RootAttrData and Value_QtyInParent are not reset here. They keep their last values until the
    ''' caller assigns them again.
    ''' </summary>
    Public Overridable Sub ClearContext()
        AttrData = Nothing
        ParentAttrData = Nothing
        OperData = Nothing
        OperRoute = Nothing
        Value_LotAmount = Nothing
        Value_ComponentCode = ""
        Value_ClassID = ""
        Value_ComponentDesription = ""
        Value_ComponentDesription2 = ""
        ' MinValue matches neither the detail type nor the node types, so isdetail and isnode both
        ' return False after a reset.
        Value_ComponentType = Integer.MinValue
        Value_MaterialID = ""
        Value_MaterialDimensions = ""
        Value_MaterialUnitWeight = 0
        Value_WorkUnitGroupBarRemnant = 0
        Value_MaterialUnitCode = ""
        Value_Density = 0
    End Sub

    ''' <summary>
    ''' Comparing a string to Nothing in VB is also true for "", so both null and empty expressions
    ''' return False without being evaluated.
    ''' </summary>
    Public Overridable Shadows Function EvaluateBool(ByVal expression As String) As Boolean
        Try
            If expression = Nothing Then
                Return False
            Else
                Return CBool(MyBase.evaluate(expression))
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overridable Shadows Function EvaluateDouble(ByVal expression As String) As Double
        Try
            If expression = Nothing Then
                Return 0.0R
            Else
                Return CDbl_(MyBase.evaluate(expression))
            End If
        Catch ex As Exception
            Return 0.0R
        End Try
    End Function

    ''' <summary>
    ''' Double results always use "." as the decimal separator, whatever the current culture. For
    ''' example, 2.5 becomes "2.5" even where the culture uses a comma. Other result types use their
    ''' own ToString.
    ''' </summary>
    Public Overridable Shadows Function EvaluateString(ByVal expression As String) As String
        Try
            If expression = Nothing Then
                Return ""
            Else
                Dim res = MyBase.evaluate(expression)
                If TypeOf res Is Double Then
                    Dim nfs = New NumberFormatInfo()
                    nfs.NumberDecimalSeparator = "."
                    Return CDbl(res).ToString(nfs)
                Else
                    Return res.ToString()
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Converts the result of the base re_evaluate. Any failure gives the same defaults as the
    ''' Evaluate wrappers.
    ''' </summary>
    Public Overridable Function ReEvaluateBool() As Boolean
        Try
            Return CBool(MyBase.re_evaluate())
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overridable Shadows Function ReEvaluateDouble() As Double
        Try
            Return CDbl_(MyBase.re_evaluate())
        Catch ex As Exception
            Return 0.0R
        End Try
    End Function

    Public Overridable Shadows Function ReEvaluateString() As String
        Try
            Return MyBase.re_evaluate().ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Every function except the plain value getters reads args(0), so calling one of those
    ''' functions with no arguments throws. Names are matched case-insensitively under Option
    ''' Compare Text.
    ''' </summary>
    Protected Overrides Function calc_function(ByVal func As String, ByVal args As System.Collections.ArrayList) As Object
        Select Case func
            Case FUNC_AttrValue : Return Calc_AttrValue(args(0).ToString())
            Case FUNC_ParentAttrValue : Return Calc_ParentAttrValue(args(0).ToString())
            Case FUNC_RootAttrValue : Return Calc_RootAttrValue(args(0).ToString())
            Case FUNC_AttrExists : Return Calc_AttrExists(args(0).ToString())
            Case FUNC_ParentAttrExists : Return Calc_ParentAttrExists(args(0).ToString())
            Case FUNC_RootAttrExists : Return Calc_RootAttrExists(args(0).ToString())
            Case FUNC_ConstValue : Return Calc_ConstValue(ConstData, args(0).ToString())
            Case FUNC_CurrencyRate : Return Calc_CurrencyRate(args(0).ToString())
            Case FUNC_CurrencyRateBuy : Return Calc_CurrencyRateBuy(args(0).ToString())
            Case FUNC_CurrencyRateSell : Return Calc_CurrencyRateSell(args(0).ToString())
            Case FUNC_Value : Return Calc_AttrValueByID(AttrDetails, args(0).ToString)
            Case FUNC_LotAmount : Return Value_LotAmount
            Case FUNC_CompCode : Return Value_ComponentCode
            Case FUNC_ClassID : Return Value_ClassID
            Case FUNC_QtyInParent : Return Value_QtyInParent
            ' Component type 0 counts as a detail. Types 2 and 5 count as nodes.
            Case FUNC_IsDetail : Return (Value_ComponentType = 0)
            Case FUNC_IsNode : Return (Value_ComponentType = 2) Or (Value_ComponentType = 5)
            Case FUNC_Density : Return Value_Density
            Case FUNC_MatchMaterial : Return Calc_MatchMaterial(args(0).ToString)
            Case FUNC_MaterialDim : Return Calc_MaterialDim(args(0).ToString)
            Case FUNC_MaterialUnitWeight : Return Value_MaterialUnitWeight
            Case FUNC_WorkUnitGroupBarRemnant : Return Value_WorkUnitGroupBarRemnant
            Case FUNC_MaterialUnitCode : Return Value_MaterialUnitCode
            Case FUNC_CurrentOper : Return Calc_OperFunc(args(0).ToString, 0)
            Case FUNC_PreviousOper : Return Calc_OperFunc(args(0).ToString, 1)
            Case FUNC_PassedOper : Return Calc_OperFunc(args(0).ToString, 2)
            Case FUNC_AttrDescr : Return Calc_AttrDescr(args(0).ToString)
            Case FUNC_AttrDescr2 : Return Calc_AttrDescr2(args(0).ToString)
            Case FUNC_CompDescr : Return Value_ComponentDesription
            Case FUNC_CompDescr2 : Return Value_ComponentDesription2
            Case Else : Return MyBase.calc_function(func, args)
        End Select
    End Function

    ''' <summary>
    ''' Reading AttrDetails in the guard triggers the lazy load, so mAttrDetails is already filled
    ''' when the filter below runs. The attribute's AttrValueSetID and Value select the description
    ''' row, and Description is returned. Any missing step gives "".
    ''' </summary>
    Protected Overridable Function Calc_AttrDescr(ByVal attrID As String) As String
        If AttrData Is Nothing OrElse AttrDetails Is Nothing Then Return ""
        Dim res1 As DataRow() = AttrData.Select("AttrID='" & attrID & "'")
        If res1.Length > 0 Then
            Dim foundRows As DataRow() = mAttrDetails.Select("AttrValueSetID='" & res1(0)("AttrValueSetID").ToString() & "' and Value='" & res1(0)("Value").ToString() & "'")
            If foundRows.Length > 0 Then
                Return foundRows(0)("Description").ToString
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as Calc_AttrDescr, but returns the DescriptionEng column.
    ''' </summary>
    Protected Overridable Function Calc_AttrDescr2(ByVal attrID As String) As String
        If AttrData Is Nothing OrElse AttrDetails Is Nothing Then Return ""
        Dim res1 As DataRow() = AttrData.Select("AttrID='" & attrID & "'")
        If res1.Length > 0 Then
            Dim foundRows As DataRow() = mAttrDetails.Select("AttrValueSetID='" & res1(0)("AttrValueSetID").ToString() & "' and Value='" & res1(0)("Value").ToString() & "'")
            If foundRows.Length > 0 Then
                Return foundRows(0)("DescriptionEng").ToString
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Uses the first row with a matching AttrID and trims the value. A missing table or attribute
    ''' gives "". The parent and root variants below work the same way on their own tables.
    ''' </summary>
    Protected Overridable Function Calc_AttrValue(ByVal attrID As String) As String
        If AttrData Is Nothing Then Return ""
        Dim res As DataRow() = AttrData.Select("AttrID='" & attrID & "'")
        If res.Length > 0 Then
            Return res(0)("Value").ToString.Trim()
        End If
        Return ""
    End Function

    Protected Overridable Function Calc_ParentAttrValue(ByVal attrID As String) As String
        If ParentAttrData Is Nothing Then Return ""
        Dim res As DataRow() = ParentAttrData.Select("AttrID='" & attrID & "'")
        If res.Length > 0 Then
            Return res(0)("Value").ToString.Trim()
        End If
        Return ""
    End Function

    Protected Overridable Function Calc_RootAttrValue(ByVal attrID As String) As String
        If RootAttrData Is Nothing Then Return ""
        Dim res As DataRow() = RootAttrData.Select("AttrID='" & attrID & "'")
        If res.Length > 0 Then
            Return res(0)("Value").ToString.Trim()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Return Nothing in a Boolean function yields False, so a missing table reads the same as a
    ''' missing attribute.
    ''' </summary>
    Protected Overridable Function Calc_AttrExists(ByVal attrID As String) As Boolean
        If AttrData Is Nothing Then Return Nothing
        Dim res As DataRow() = AttrData.Select("AttrID='" & attrID & "'")
        Return res.Length > 0
    End Function

    Protected Overridable Function Calc_ParentAttrExists(ByVal attrID As String) As Boolean
        If ParentAttrData Is Nothing Then Return Nothing
        Dim res As DataRow() = ParentAttrData.Select("AttrID='" & attrID & "'")
        Return res.Length > 0
    End Function

    Protected Overridable Function Calc_RootAttrExists(ByVal attrID As String) As Boolean
        If RootAttrData Is Nothing Then Return Nothing
        Dim res As DataRow() = RootAttrData.Select("AttrID='" & attrID & "'")
        Return res.Length > 0
    End Function

    ''' <summary>
    ''' The last entry of OperRoute is treated as the current operation. If the Number is not found,
    ''' curOperID stays 0 and is looked up as ID 0. Example with route {10, 20, 30}: ID 30 is
    ''' current. ID 20 is previous and also passed. ID 10 is only passed. Every not-found case
    ''' returns Nothing, which is False.
    ''' </summary>
    Protected Overridable Function Calc_OperFunc(ByVal operNumber As String, ByVal pos As Integer) As Boolean
        If OperData Is Nothing OrElse OperRoute Is Nothing Then Return Nothing

        Dim curOperID As Integer
        Dim curOperIDX As Integer = -1

        Dim resCur As DataRow() = OperData.Select("Number='" & operNumber & "'")
        If resCur.Length > 0 Then
            curOperID = resCur(0)("ID")
        End If

        curOperIDX = OperRoute.IndexOf(curOperID)
        If curOperIDX < 0 Then Return Nothing
        If pos = 0 Then Return curOperIDX = OperRoute.Count - 1 'текущая
        If pos = 1 Then Return curOperIDX = OperRoute.Count - 2 'предыдущая
        If pos = 2 Then Return curOperIDX < OperRoute.Count - 1 'уже пройденная

        Return Nothing

    End Function

    Public AttrData As DataTable
    Public ParentAttrData As DataTable
    Public RootAttrData As DataTable
    Public OperData As DataTable
    Public OperRoute As List(Of Integer)
    ''' <summary>
    ''' Assigning Nothing to an Integer stores 0.
    ''' </summary>
    Public Value_LotAmount As Integer = Nothing
    Public Value_ComponentCode As String = ""
    Public Value_ClassID As String = ""
    Public Value_ComponentDesription As String
    Public Value_ComponentDesription2 As String
    Public Value_ComponentType As Integer = Integer.MinValue
    Public Value_MaterialID As String = ""
    Public Value_MaterialUnitCode As String = ""
    Public Value_MaterialDimensions As String = ""
    Public Value_MaterialUnitWeight As Double = 0
    Public Value_WorkUnitGroupBarRemnant As Double = 0
    Public Value_Density As Double = 0
    Public Value_QtyInParent As Double = 0

    ''' <summary>
    ''' Material IDs are compared segment by segment. Example: material "100-200-300" with pattern
    ''' "100-0-0" matches, because segment 0 is equal and segment 1 is "0". A pattern whose first
    ''' segment is "0" exits before any comparison, so it returns False. Extra pattern segments
    ''' beyond the material's length are ignored.
    ''' </summary>
    Protected Overridable Function Calc_MatchMaterial(ByVal materialID As String) As Boolean
        'returns true if mat number match material id (nnn-nnn-nnn) for component
        'trailing '0' in mat. number is any value
        'parts of material id split via '-' symbol
        Dim res As Boolean
        Dim matID() = Value_MaterialID.Split("-")
        Dim foundID() = materialID.Split("-")

        For nlevel As Integer = 0 To foundID.Length - 1
            ' Or evaluates both sides, but the left one does not index matID, so nothing goes out
            ' of range.
            If foundID(nlevel) = "0" Or nlevel >= matID.Length Then Exit For
            res = matID(nlevel) = foundID(nlevel)
            If Not res Then Exit For
        Next
        Return res
    End Function

    ''' <summary>
    ''' Example: dimensions "20x30x5" with pos "2" return 30. A position below 1 or beyond the part
    ''' count returns 0, and so does any exception.
    ''' </summary>
    Protected Overridable Function Calc_MaterialDim(ByVal pos As String) As Double
        'возвращает размер материала, указанный размер: 1 - х1, 2 - х2, n - хn
        Dim res As Double = 0
        Try
            Dim dim_num As Integer = CommonRes.GetInt(pos)

            Dim str_dims() = Value_MaterialDimensions.Split("x")
            If dim_num > 0 And dim_num <= str_dims.Length Then
                res = CommonRes.GetDoubleOrEmpty(str_dims(dim_num - 1))
            End If
        Catch ex As Exception
            'Nop
        End Try
        Return res
    End Function


End Class
