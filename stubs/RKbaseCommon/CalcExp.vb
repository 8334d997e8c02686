' Stand-in for the ERP's expression evaluator (RKbaseCommon.CalcExp, with its token class mcSymbol and the
' event arguments CalcExternalFunctionEventArgs): a small working evaluator of formula texts, the base of
' the project's BaseFormulaCalc and the evaluator behind the formula editor (frmExpTest).
'
' The language:
'   - numbers with "." as the decimal separator whatever the culture (12, 2.5, .5, 1e3);
'   - text literals in double quotes, a doubled quote standing for one quote ("say ""hi""");
'   - variables: names from Variables (Variables.Add("_cv1", "X")), read when the expression is evaluated;
'   - function calls name(arg, ...), name() for none; the arguments are evaluated first, left to right,
'     then calc_function(name, args) is called (also for if/iif, so both branches are evaluated);
'   - parentheses;
'   - operators, from the loosest to the tightest binding (all left-associative):
'       or
'       and
'       not                                   (prefix)
'       =  <> (or # or !=)  >  <  >= (or })  <= (or {)
'       +  -  &
'       *  /
'       ^
'       -  +                                  (unary sign, so -2^2 = 4 and 2^-1 = 0.5)
'     The tokenizer turns >=, <=, <> into the tokens "}", "{", "#", which calc_op receives in op.Token; word
'     operators come as "and", "or", "not". Unary minus comes as "-" with op.IsUnary set and no operand2.
'   - built-in functions: if/iif(cond, a, b), round(x[, digits]) (half away from zero), abs(x), int(x)
'     (floor, as VB's Int), min(x, ...), max(x, ...), sqrt(x), len(s), left(s, n), right(s, n),
'     mid(s, start[, length]) (start counts from 1), trim(s), upper(s), lower(s), val(s) (the leading number
'     of a text, 0 when none, as VB's Val).
'   - every other function must be named in ExternalFunctions; the base raises CalcExternalFunction for it
'     unless a subclass's calc_function handles it first.
' Names (functions, variables, word operators) are case-insensitive; calc_function gets the name in lower
' case. Numbers are Doubles; comparisons, and, or, not give 1 or 0 (Double). A value is true when it is a
' nonzero number, True, or a text that reads "true" or a nonzero number.
' "+" on two texts joins them, otherwise it adds numbers; "&" always joins the texts of its operands.
' "=" and "<>" compare numbers when at least one side is a number and the other reads as one, else they
' compare the texts, ignoring case. The ordering operators compare numbers when both sides read as numbers,
' else the texts, ignoring case.
' Unbalanced brackets, syntax errors, unknown functions or variables, a wrong argument count, a text that
' must be a number and is not, and division by zero raise an exception.
Imports System.Collections
Imports System.Globalization
Imports System.Text

Namespace RKbaseCommon

    ''' <summary>One token of an expression.</summary>
    Public Class mcSymbol

        Public Enum SymbolKind
            Number
            Text
            Name
            FunctionName
            [Operator]
            LeftBracket
            RightBracket
            Comma
            Invalid
        End Enum

        ''' <summary>
        ''' The token: the operator ("+", "=", "#", "}", "{", "and", …), the name in lower case, or the literal
        ''' as written.
        ''' </summary>
        Public Property Token As String
        ''' <summary>The token as written in the expression.</summary>
        Public Property Text As String
        Public Property Kind As SymbolKind
        ''' <summary>Double for a number, String for a text literal.</summary>
        Public Property Value As Object
        ''' <summary>Zero-based position in the expression.</summary>
        Public Property Position As Integer
        ''' <summary>Set on a prefix operator ("-", "+", "not") once the expression is parsed.</summary>
        Public Property IsUnary As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal kind As SymbolKind, ByVal token As String, ByVal text As String, ByVal position As Integer)
            Me.Kind = kind
            Me.Token = token
            Me.Text = text
            Me.Position = position
        End Sub

        Public Overrides Function ToString() As String
            Return Token
        End Function

    End Class

    ''' <summary>Arguments of CalcExp.CalcExternalFunction: the handler sets Result.</summary>
    Public Class CalcExternalFunctionEventArgs
        Inherits EventArgs

        Private ReadOnly mFuncName As String
        Private ReadOnly mFuncArgs As ArrayList

        Public Sub New(ByVal funcName As String, ByVal funcArgs As ArrayList)
            mFuncName = funcName
            mFuncArgs = If(funcArgs, New ArrayList())
        End Sub

        ''' <summary>The function's name in lower case.</summary>
        Public ReadOnly Property FuncName As String
            Get
                Return mFuncName
            End Get
        End Property

        ''' <summary>The evaluated arguments, in order.</summary>
        Public ReadOnly Property FuncArgs As ArrayList
            Get
                Return mFuncArgs
            End Get
        End Property

        Public Property Result As Object

    End Class

    ''' <summary>Evaluates formula texts; see the top of this file for the language.</summary>
    Public Class CalcExp

        ''' <summary>Raised for a function named in ExternalFunctions that calc_function does not handle.</summary>
        Public Event CalcExternalFunction(ByVal e As CalcExternalFunctionEventArgs)

        Private Shared ReadOnly BuiltInFunctions As String() = {
            "if", "iif", "round", "abs", "int", "min", "max", "sqrt",
            "len", "left", "right", "mid", "trim", "upper", "lower", "val"}

        Private Shared ReadOnly WordOperators As String() = {"and", "or", "not"}

        Private mExternalFunctions As String() = New String() {}
        Private ReadOnly mVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private mTokens As New List(Of mcSymbol)
        Private mLastTree As Node
        Private mParsePos As Integer

        ''' <summary>Used wherever a value becomes text or text becomes a number. Invariant by default.</summary>
        Public Property formatProvider As IFormatProvider = CultureInfo.InvariantCulture

        ''' <summary>Names of the functions outside the built-in ones that expressions may call.</summary>
        Public Property ExternalFunctions As String()
            Get
                Return mExternalFunctions
            End Get
            Set(ByVal value As String())
                mExternalFunctions = If(value, New String() {})
            End Set
        End Property

        ''' <summary>Named values usable in expressions; names ignore case.</summary>
        Public ReadOnly Property Variables As Dictionary(Of String, Object)
            Get
                Return mVariables
            End Get
        End Property

#Region "Evaluation"

        ''' <summary>Parses and evaluates the expression; it is kept for re_evaluate.</summary>
        Public Function evaluate(ByVal expression As String) As Object
            If expression Is Nothing OrElse expression.Trim() = "" Then
                Throw New ArgumentException("The expression is empty.")
            End If
            If Not CheckBrackets(expression) Then
                Throw New FormatException("Unbalanced brackets in the expression: " & expression)
            End If
            mLastTree = Nothing
            DoTokens(expression)
            mParsePos = 0
            Dim tree = ParseOr()
            If mParsePos < mTokens.Count Then
                Throw SyntaxError(mTokens(mParsePos), "unexpected '" & mTokens(mParsePos).Text & "'")
            End If
            mLastTree = tree
            Return EvalNode(tree)
        End Function

        ''' <summary>Evaluates the last expression again, with the current variables and data.</summary>
        Public Function re_evaluate() As Object
            If mLastTree Is Nothing Then
                Throw New InvalidOperationException("There is no expression to evaluate again.")
            End If
            Return EvalNode(mLastTree)
        End Function

        Public Overridable Function EvaluateBool(ByVal expression As String) As Boolean
            If String.IsNullOrEmpty(expression) Then Return False
            Return CBool_(evaluate(expression))
        End Function

        Public Overridable Function EvaluateDouble(ByVal expression As String) As Double
            If String.IsNullOrEmpty(expression) Then Return 0.0R
            Return CDbl_(evaluate(expression))
        End Function

        Public Overridable Function EvaluateString(ByVal expression As String) As String
            If String.IsNullOrEmpty(expression) Then Return ""
            Return CStr_(evaluate(expression))
        End Function

        Public Overridable Function ReEvaluateDouble() As Double
            Return CDbl_(re_evaluate())
        End Function

        Public Overridable Function ReEvaluateString() As String
            Return CStr_(re_evaluate())
        End Function

#End Region

#Region "Tokens"

        ''' <summary>True when every "(" outside text literals has its ")" and no ")" comes first.</summary>
        Public Function CheckBrackets(ByVal text As String) As Boolean
            If text Is Nothing Then Return True
            Dim depth As Integer = 0
            Dim inText As Boolean = False
            For Each ch As Char In text
                If ch = """"c Then
                    inText = Not inText
                ElseIf Not inText Then
                    If ch = "("c Then
                        depth += 1
                    ElseIf ch = ")"c Then
                        depth -= 1
                        If depth < 0 Then Return False
                    End If
                End If
            Next
            Return depth = 0
        End Function

        ''' <summary>
        ''' Splits the text into tokens (kept for GetKeywords and the parser). Never fails: what can't be read
        ''' becomes an Invalid token, which evaluate reports.
        ''' </summary>
        Public Sub DoTokens(ByVal text As String)
            Dim tokens As New List(Of mcSymbol)
            If text Is Nothing Then text = ""
            Dim i As Integer = 0
            Dim n As Integer = text.Length
            While i < n
                Dim ch As Char = text(i)
                Dim start As Integer = i
                If Char.IsWhiteSpace(ch) Then
                    i += 1
                    Continue While
                End If

                If Char.IsDigit(ch) OrElse (ch = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(text(i + 1))) Then
                    While i < n AndAlso Char.IsDigit(text(i))
                        i += 1
                    End While
                    If i < n AndAlso text(i) = "."c Then
                        i += 1
                        While i < n AndAlso Char.IsDigit(text(i))
                            i += 1
                        End While
                    End If
                    If i < n AndAlso (text(i) = "e"c OrElse text(i) = "E"c) Then
                        Dim j As Integer = i + 1
                        If j < n AndAlso (text(j) = "+"c OrElse text(j) = "-"c) Then j += 1
                        If j < n AndAlso Char.IsDigit(text(j)) Then
                            i = j
                            While i < n AndAlso Char.IsDigit(text(i))
                                i += 1
                            End While
                        End If
                    End If
                    Dim numText = text.Substring(start, i - start)
                    Dim sym As New mcSymbol(mcSymbol.SymbolKind.Number, numText, numText, start)
                    Dim d As Double
                    If Double.TryParse(numText, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
                        sym.Value = d
                    Else
                        sym.Kind = mcSymbol.SymbolKind.Invalid
                    End If
                    tokens.Add(sym)
                    Continue While
                End If

                If ch = """"c Then
                    Dim sb As New StringBuilder()
                    Dim closed As Boolean = False
                    i += 1
                    While i < n
                        If text(i) = """"c Then
                            If i + 1 < n AndAlso text(i + 1) = """"c Then
                                sb.Append(""""c)
                                i += 2
                            Else
                                i += 1
                                closed = True
                                Exit While
                            End If
                        Else
                            sb.Append(text(i))
                            i += 1
                        End If
                    End While
                    Dim lit = text.Substring(start, i - start)
                    Dim sym As New mcSymbol(If(closed, mcSymbol.SymbolKind.Text, mcSymbol.SymbolKind.Invalid), lit, lit, start)
                    sym.Value = sb.ToString()
                    tokens.Add(sym)
                    Continue While
                End If

                If Char.IsLetter(ch) OrElse ch = "_"c Then
                    While i < n AndAlso (Char.IsLetterOrDigit(text(i)) OrElse text(i) = "_"c)
                        i += 1
                    End While
                    Dim word = text.Substring(start, i - start)
                    Dim lower = word.ToLowerInvariant()
                    Dim kind As mcSymbol.SymbolKind
                    If Array.IndexOf(WordOperators, lower) >= 0 Then
                        kind = mcSymbol.SymbolKind.Operator
                    Else
                        ' A name followed by "(" is a function call.
                        Dim j As Integer = i
                        While j < n AndAlso Char.IsWhiteSpace(text(j))
                            j += 1
                        End While
                        kind = If(j < n AndAlso text(j) = "("c, mcSymbol.SymbolKind.FunctionName, mcSymbol.SymbolKind.Name)
                    End If
                    tokens.Add(New mcSymbol(kind, lower, word, start))
                    Continue While
                End If

                Dim two As String = If(i + 1 < n, text.Substring(i, 2), "")
                Dim op As String = Nothing
                Select Case two
                    Case ">=" : op = "}"
                    Case "<=" : op = "{"
                    Case "<>", "!=" : op = "#"
                End Select
                If op IsNot Nothing Then
                    tokens.Add(New mcSymbol(mcSymbol.SymbolKind.Operator, op, two, start))
                    i += 2
                    Continue While
                End If

                Select Case ch
                    Case "("c
                        tokens.Add(New mcSymbol(mcSymbol.SymbolKind.LeftBracket, "(", "(", start))
                    Case ")"c
                        tokens.Add(New mcSymbol(mcSymbol.SymbolKind.RightBracket, ")", ")", start))
                    Case ","c
                        tokens.Add(New mcSymbol(mcSymbol.SymbolKind.Comma, ",", ",", start))
                    Case "+"c, "-"c, "*"c, "/"c, "^"c, "&"c, "="c, "<"c, ">"c, "#"c, "{"c, "}"c
                        tokens.Add(New mcSymbol(mcSymbol.SymbolKind.Operator, ch.ToString(), ch.ToString(), start))
                    Case Else
                        tokens.Add(New mcSymbol(mcSymbol.SymbolKind.Invalid, ch.ToString(), ch.ToString(), start))
                End Select
                i += 1
            End While
            mTokens = tokens
        End Sub

        ''' <summary>
        ''' The keywords of the text given to the last DoTokens (or evaluate): built-in function names and
        ''' word operators, as written, in the order they appear (repeated ones each time).
        ''' </summary>
        Public Function GetKeywords() As List(Of String)
            Dim result As New List(Of String)
            For Each sym In mTokens
                If sym.Kind = mcSymbol.SymbolKind.Operator AndAlso Array.IndexOf(WordOperators, sym.Token) >= 0 Then
                    result.Add(sym.Text)
                ElseIf sym.Kind = mcSymbol.SymbolKind.FunctionName AndAlso Array.IndexOf(BuiltInFunctions, sym.Token) >= 0 Then
                    result.Add(sym.Text)
                End If
            Next
            Return result
        End Function

#End Region

#Region "Parser"

        Private Enum NodeKind
            Constant
            Variable
            FunctionCall
            [Operator]
        End Enum

        Private Class Node
            Public Kind As NodeKind
            Public Symbol As mcSymbol
            Public Value As Object
            Public Children As New List(Of Node)
        End Class

        Private Function Peek() As mcSymbol
            Return If(mParsePos < mTokens.Count, mTokens(mParsePos), Nothing)
        End Function

        Private Function PeekOperator(ByVal ParamArray ops As String()) As Boolean
            Dim sym = Peek()
            Return sym IsNot Nothing AndAlso sym.Kind = mcSymbol.SymbolKind.Operator AndAlso Array.IndexOf(ops, sym.Token) >= 0
        End Function

        Private Function SyntaxError(ByVal sym As mcSymbol, ByVal message As String) As Exception
            If sym Is Nothing Then Return New FormatException("Syntax error: " & message & " at the end of the expression.")
            Return New FormatException("Syntax error: " & message & " at position " & (sym.Position + 1) & ".")
        End Function

        Private Function OperatorNode(ByVal sym As mcSymbol, ByVal ParamArray operands As Node()) As Node
            Dim nd As New Node With {.Kind = NodeKind.Operator, .Symbol = sym}
            nd.Children.AddRange(operands)
            Return nd
        End Function

        Private Function ParseBinary(ByVal nextLevel As Func(Of Node), ByVal ParamArray ops As String()) As Node
            Dim left = nextLevel()
            While PeekOperator(ops)
                Dim sym = mTokens(mParsePos)
                mParsePos += 1
                left = OperatorNode(sym, left, nextLevel())
            End While
            Return left
        End Function

        Private Function ParseOr() As Node
            Return ParseBinary(AddressOf ParseAnd, "or")
        End Function

        Private Function ParseAnd() As Node
            Return ParseBinary(AddressOf ParseNot, "and")
        End Function

        Private Function ParseNot() As Node
            If PeekOperator("not") Then
                Dim sym = mTokens(mParsePos)
                sym.IsUnary = True
                mParsePos += 1
                Return OperatorNode(sym, ParseNot())
            End If
            Return ParseComparison()
        End Function

        Private Function ParseComparison() As Node
            Return ParseBinary(AddressOf ParseAdditive, "=", "#", ">", "<", "}", "{")
        End Function

        Private Function ParseAdditive() As Node
            Return ParseBinary(AddressOf ParseMultiplicative, "+", "-", "&")
        End Function

        Private Function ParseMultiplicative() As Node
            Return ParseBinary(AddressOf ParsePower, "*", "/")
        End Function

        Private Function ParsePower() As Node
            Return ParseBinary(AddressOf ParseUnary, "^")
        End Function

        Private Function ParseUnary() As Node
            If PeekOperator("-", "+") Then
                Dim sym = mTokens(mParsePos)
                sym.IsUnary = True
                mParsePos += 1
                Return OperatorNode(sym, ParseUnary())
            End If
            Return ParsePrimary()
        End Function

        Private Function ParsePrimary() As Node
            Dim sym = Peek()
            If sym Is Nothing Then Throw SyntaxError(Nothing, "a value is missing")
            Select Case sym.Kind
                Case mcSymbol.SymbolKind.Number, mcSymbol.SymbolKind.Text
                    mParsePos += 1
                    Return New Node With {.Kind = NodeKind.Constant, .Symbol = sym, .Value = sym.Value}

                Case mcSymbol.SymbolKind.Name
                    mParsePos += 1
                    Return New Node With {.Kind = NodeKind.Variable, .Symbol = sym}

                Case mcSymbol.SymbolKind.FunctionName
                    If Array.IndexOf(BuiltInFunctions, sym.Token) < 0 AndAlso Not IsExternalFunction(sym.Token) Then
                        Throw New ArgumentException("Unknown function '" & sym.Text & "' at position " & (sym.Position + 1) & ".")
                    End If
                    mParsePos += 2 ' the name and its "("
                    Dim nd As New Node With {.Kind = NodeKind.FunctionCall, .Symbol = sym}
                    Dim nxt = Peek()
                    If nxt IsNot Nothing AndAlso nxt.Kind = mcSymbol.SymbolKind.RightBracket Then
                        mParsePos += 1
                        Return nd
                    End If
                    Do
                        nd.Children.Add(ParseOr())
                        nxt = Peek()
                        If nxt IsNot Nothing AndAlso nxt.Kind = mcSymbol.SymbolKind.Comma Then
                            mParsePos += 1
                        ElseIf nxt IsNot Nothing AndAlso nxt.Kind = mcSymbol.SymbolKind.RightBracket Then
                            mParsePos += 1
                            Return nd
                        Else
                            Throw SyntaxError(nxt, "',' or ')' expected")
                        End If
                    Loop

                Case mcSymbol.SymbolKind.LeftBracket
                    mParsePos += 1
                    Dim inner = ParseOr()
                    Dim nxt = Peek()
                    If nxt Is Nothing OrElse nxt.Kind <> mcSymbol.SymbolKind.RightBracket Then
                        Throw SyntaxError(nxt, "')' expected")
                    End If
                    mParsePos += 1
                    Return inner

                Case mcSymbol.SymbolKind.Invalid
                    Throw SyntaxError(sym, "cannot read '" & sym.Text & "'")

                Case Else
                    Throw SyntaxError(sym, "unexpected '" & sym.Text & "'")
            End Select
        End Function

        Private Function IsExternalFunction(ByVal name As String) As Boolean
            For Each f In mExternalFunctions
                If f IsNot Nothing AndAlso String.Equals(f, name, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Private Function EvalNode(ByVal nd As Node) As Object
            Select Case nd.Kind
                Case NodeKind.Constant
                    Return nd.Value
                Case NodeKind.Variable
                    Dim value As Object = Nothing
                    If Not mVariables.TryGetValue(nd.Symbol.Token, value) Then
                        Throw New ArgumentException("Unknown name '" & nd.Symbol.Text & "' at position " & (nd.Symbol.Position + 1) & ".")
                    End If
                    Return value
                Case NodeKind.FunctionCall
                    Dim args As New ArrayList()
                    For Each child In nd.Children
                        args.Add(EvalNode(child))
                    Next
                    Return calc_function(nd.Symbol.Token, args)
                Case Else
                    If nd.Children.Count = 1 Then
                        Return calc_op(nd.Symbol, EvalNode(nd.Children(0)))
                    End If
                    Dim a = EvalNode(nd.Children(0))
                    Dim b = EvalNode(nd.Children(1))
                    Return calc_op(nd.Symbol, a, b)
            End Select
        End Function

#End Region

#Region "Operators and functions"

        ''' <summary>
        ''' Applies an operator. op.Token is the operator ("}" for >=, "{" for <=, "#" for not-equal); for a
        ''' prefix operator op.IsUnary is set and operand2 is not given.
        ''' </summary>
        Protected Overridable Function calc_op(ByVal op As mcSymbol, ByVal operand1 As Object, Optional ByVal operand2 As Object = Nothing) As Object
            If op.IsUnary Then
                Select Case op.Token
                    Case "-" : Return -CDbl_(operand1)
                    Case "+" : Return CDbl_(operand1)
                    Case "not" : Return If(CBool_(operand1), 0.0R, 1.0R)
                End Select
                Throw New InvalidOperationException("Unknown prefix operator '" & op.Text & "'.")
            End If

            Select Case op.Token
                Case "+"
                    If IsText(operand1) AndAlso IsText(operand2) Then Return CStr_(operand1) & CStr_(operand2)
                    Return CDbl_(operand1) + CDbl_(operand2)
                Case "-" : Return CDbl_(operand1) - CDbl_(operand2)
                Case "*" : Return CDbl_(operand1) * CDbl_(operand2)
                Case "/"
                    Dim divisor = CDbl_(operand2)
                    If divisor = 0 Then Throw New DivideByZeroException("Division by zero at position " & (op.Position + 1) & ".")
                    Return CDbl_(operand1) / divisor
                Case "^" : Return Math.Pow(CDbl_(operand1), CDbl_(operand2))
                Case "&" : Return CStr_(operand1) & CStr_(operand2)
                Case "=" : Return If(CompareValues(operand1, operand2, True) = 0, 1.0R, 0.0R)
                Case "#" : Return If(CompareValues(operand1, operand2, True) <> 0, 1.0R, 0.0R)
                Case ">" : Return If(CompareValues(operand1, operand2, False) > 0, 1.0R, 0.0R)
                Case "<" : Return If(CompareValues(operand1, operand2, False) < 0, 1.0R, 0.0R)
                Case "}" : Return If(CompareValues(operand1, operand2, False) >= 0, 1.0R, 0.0R)
                Case "{" : Return If(CompareValues(operand1, operand2, False) <= 0, 1.0R, 0.0R)
                Case "and" : Return If(CBool_(operand1) AndAlso CBool_(operand2), 1.0R, 0.0R)
                Case "or" : Return If(CBool_(operand1) OrElse CBool_(operand2), 1.0R, 0.0R)
            End Select
            Throw New InvalidOperationException("Unknown operator '" & op.Text & "'.")
        End Function

        ''' <summary>
        ''' Computes a function call with its evaluated arguments; func is in lower case. Handles the built-in
        ''' functions and raises CalcExternalFunction for a name in ExternalFunctions.
        ''' </summary>
        Protected Overridable Function calc_function(ByVal func As String, ByVal args As ArrayList) As Object
            Dim name = If(func, "").ToLowerInvariant()
            Select Case name
                Case "if", "iif"
                    CheckArgs(name, args, 3, 3)
                    Return If(CBool_(args(0)), args(1), args(2))
                Case "round"
                    CheckArgs(name, args, 1, 2)
                    Dim digits As Integer = If(args.Count > 1, CInt(Math.Truncate(CDbl_(args(1)))), 0)
                    Return RoundAway(CDbl_(args(0)), digits)
                Case "abs"
                    CheckArgs(name, args, 1, 1)
                    Return Math.Abs(CDbl_(args(0)))
                Case "int"
                    CheckArgs(name, args, 1, 1)
                    Return Math.Floor(CDbl_(args(0)))
                Case "min", "max"
                    CheckArgs(name, args, 1, Integer.MaxValue)
                    Dim res = CDbl_(args(0))
                    For k As Integer = 1 To args.Count - 1
                        Dim v = CDbl_(args(k))
                        res = If(name = "min", Math.Min(res, v), Math.Max(res, v))
                    Next
                    Return res
                Case "sqrt"
                    CheckArgs(name, args, 1, 1)
                    Dim v = CDbl_(args(0))
                    If v < 0 Then Throw New ArgumentException("sqrt of a negative number (" & CStr_(v) & ").")
                    Return Math.Sqrt(v)
                Case "len"
                    CheckArgs(name, args, 1, 1)
                    Return CDbl(CStr_(args(0)).Length)
                Case "left"
                    CheckArgs(name, args, 2, 2)
                    Dim s = CStr_(args(0))
                    Dim cnt = Math.Max(0, Math.Min(s.Length, CInt(Math.Truncate(CDbl_(args(1))))))
                    Return s.Substring(0, cnt)
                Case "right"
                    CheckArgs(name, args, 2, 2)
                    Dim s = CStr_(args(0))
                    Dim cnt = Math.Max(0, Math.Min(s.Length, CInt(Math.Truncate(CDbl_(args(1))))))
                    Return s.Substring(s.Length - cnt)
                Case "mid"
                    CheckArgs(name, args, 2, 3)
                    Dim s = CStr_(args(0))
                    Dim first = CInt(Math.Truncate(CDbl_(args(1))))
                    If first < 1 Then Throw New ArgumentException("mid: the start must be 1 or more.")
                    If first > s.Length Then Return ""
                    Dim cnt = s.Length - first + 1
                    If args.Count > 2 Then
                        Dim wanted = CInt(Math.Truncate(CDbl_(args(2))))
                        If wanted < 0 Then Throw New ArgumentException("mid: the length must not be negative.")
                        cnt = Math.Min(cnt, wanted)
                    End If
                    Return s.Substring(first - 1, cnt)
                Case "trim"
                    CheckArgs(name, args, 1, 1)
                    Return CStr_(args(0)).Trim()
                Case "upper"
                    CheckArgs(name, args, 1, 1)
                    Return CStr_(args(0)).ToUpper()
                Case "lower"
                    CheckArgs(name, args, 1, 1)
                    Return CStr_(args(0)).ToLower()
                Case "val"
                    CheckArgs(name, args, 1, 1)
                    Dim o = args(0)
                    If IsNumeric_(o) Then Return CDbl_(o)
                    Return Microsoft.VisualBasic.Conversion.Val(CStr_(o))
            End Select

            If IsExternalFunction(name) Then
                If CalcExternalFunctionEvent Is Nothing Then
                    Throw New InvalidOperationException("Nothing computes the function '" & name & "'.")
                End If
                Dim e As New CalcExternalFunctionEventArgs(name, args)
                RaiseEvent CalcExternalFunction(e)
                Return e.Result
            End If
            Throw New ArgumentException("Unknown function '" & func & "'.")
        End Function

        Private Shared Sub CheckArgs(ByVal name As String, ByVal args As ArrayList, ByVal least As Integer, ByVal most As Integer)
            If args.Count < least OrElse args.Count > most Then
                Dim wanted As String
                If least = most Then
                    wanted = least.ToString()
                ElseIf most = Integer.MaxValue Then
                    wanted = least & " or more"
                Else
                    wanted = least & " to " & most
                End If
                Throw New ArgumentException(name & "() takes " & wanted & " argument(s), not " & args.Count & ".")
            End If
        End Sub

        Private Shared Function RoundAway(ByVal value As Double, ByVal digits As Integer) As Double
            If digits >= 0 AndAlso digits <= 15 Then Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
            If digits > 15 Then Return value
            Dim factor = Math.Pow(10, -digits)
            Return Math.Round(value / factor, MidpointRounding.AwayFromZero) * factor
        End Function

#End Region

#Region "Conversions"

        Private Shared Function IsText(ByVal o As Object) As Boolean
            Return TypeOf o Is String OrElse TypeOf o Is Char
        End Function

        ''' <summary>True for a value of a number type (Boolean counts as 1 or 0).</summary>
        Private Shared Function IsNumeric_(ByVal o As Object) As Boolean
            If o Is Nothing OrElse IsText(o) Then Return False
            Select Case Type.GetTypeCode(o.GetType())
                Case TypeCode.Boolean, TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16,
                     TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64,
                     TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>Reads a text as a number ("." or "," as the decimal separator).</summary>
        Private Function TryReadNumber(ByVal s As String, ByRef result As Double) As Boolean
            If s Is Nothing Then Return False
            s = s.Trim()
            If s = "" Then Return False
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return True
            If Double.TryParse(s, NumberStyles.Float, formatProvider, result) Then Return True
            Return Double.TryParse(s.Replace(","c, "."c), NumberStyles.Float, CultureInfo.InvariantCulture, result)
        End Function

        ''' <summary>
        ''' A value as a number: Nothing, DBNull and "" give 0, True gives 1, a text must read as a number (or be
        ''' "true"/"false"), else FormatException.
        ''' </summary>
        Public Function CDbl_(ByVal o As Object) As Double
            If o Is Nothing OrElse IsDBNull(o) Then Return 0.0R
            If TypeOf o Is Boolean Then Return If(CBool(o), 1.0R, 0.0R)
            If IsNumeric_(o) Then Return Convert.ToDouble(o, CultureInfo.InvariantCulture)
            If TypeOf o Is Date Then Return CDate(o).ToOADate()
            Dim s = CStr_(o).Trim()
            If s = "" Then Return 0.0R
            Dim d As Double
            If TryReadNumber(s, d) Then Return d
            If String.Equals(s, "true", StringComparison.OrdinalIgnoreCase) Then Return 1.0R
            If String.Equals(s, "false", StringComparison.OrdinalIgnoreCase) Then Return 0.0R
            Throw New FormatException("'" & s & "' is not a number.")
        End Function

        ''' <summary>A value as text: Nothing and DBNull give "", numbers and dates use formatProvider.</summary>
        Public Function CStr_(ByVal o As Object) As String
            If o Is Nothing OrElse IsDBNull(o) Then Return ""
            If TypeOf o Is String Then Return CStr(o)
            Return Convert.ToString(o, formatProvider)
        End Function

        ''' <summary>A value as a truth: a nonzero number, True, or a text reading "true" or a nonzero number.</summary>
        Public Function CBool_(ByVal o As Object) As Boolean
            If o Is Nothing OrElse IsDBNull(o) Then Return False
            If TypeOf o Is Boolean Then Return CBool(o)
            If IsNumeric_(o) Then Return Convert.ToDouble(o, CultureInfo.InvariantCulture) <> 0
            Dim s = CStr_(o).Trim()
            If String.Equals(s, "true", StringComparison.OrdinalIgnoreCase) Then Return True
            Dim d As Double
            Return TryReadNumber(s, d) AndAlso d <> 0
        End Function

        ''' <summary>
        ''' Orders two values: as numbers when both are numbers, or (for equality) one is a number and the
        ''' other reads as one, or (for ordering) both read as numbers; otherwise as texts, ignoring case.
        ''' </summary>
        Private Function CompareValues(ByVal a As Object, ByVal b As Object, ByVal equality As Boolean) As Integer
            Dim da, db As Double
            Dim numA = IsNumeric_(a), numB = IsNumeric_(b)
            Dim useNumbers As Boolean
            If numA AndAlso numB Then
                useNumbers = True
            ElseIf equality AndAlso (numA OrElse numB) Then
                useNumbers = (numA OrElse TryReadNumber(CStr_(a), da)) AndAlso (numB OrElse TryReadNumber(CStr_(b), db))
            ElseIf Not equality Then
                useNumbers = (numA OrElse TryReadNumber(CStr_(a), da)) AndAlso (numB OrElse TryReadNumber(CStr_(b), db))
            End If
            If useNumbers Then
                Return CDbl_(a).CompareTo(CDbl_(b))
            End If
            Return String.Compare(CStr_(a), CStr_(b), StringComparison.OrdinalIgnoreCase)
        End Function

#End Region

    End Class

End Namespace
