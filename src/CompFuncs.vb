Option Compare Text

Imports System.Globalization
Imports System.Net
Imports System.Text
Imports RKbaseCommon

''' <summary>
''' Base of the customer classes (TelrariaCommon and, through it, the other clients' classes): the
''' shared helpers they call without a class name. Lists joined for SQL text, formula conditions as
''' SQL, the row order of detail tables and the translation call.
''' </summary>
Public Class CompFuncs

#Region "Text"

    ''' <summary>
    ''' The items' texts joined with <paramref name="separator"/>, or
    ''' <paramref name="valueIfEmpty"/> when there is no item. Nothing items give empty texts.
    ''' </summary>
    Public Shared Function Concatenate(Of T)(ByVal items As IEnumerable(Of T), ByVal separator As String, ByVal valueIfEmpty As String) As String
        If items Is Nothing Then Return valueIfEmpty
        Dim texts As New List(Of String)
        For Each item As T In items
            texts.Add(If(item Is Nothing, String.Empty, Convert.ToString(item, CultureInfo.InvariantCulture)))
        Next
        If texts.Count = 0 Then Return valueIfEmpty
        Return String.Join(separator, texts)
    End Function

#End Region

#Region "Detail rows"

    ''' <summary>
    ''' Numbers the rows of a detail table before it is saved, in the column LineNo (else
    ''' SortOrder): rows that already hold a number first, in that number's order, then the others
    ''' in the order they were added. With <paramref name="keepExistingNumbers"/> the numbered rows
    ''' keep their numbers and only the others get the next ones; otherwise every row is numbered
    ''' 1, 2, 3, … Deleted rows are left alone. A table without either column is not changed.
    ''' </summary>
    Public Shared Sub ApplySort(ByVal dt As DataTable, ByVal keepExistingNumbers As Boolean)
        If dt Is Nothing Then Return
        Dim col As String = Nothing
        If dt.Columns.Contains("LineNo") Then
            col = "LineNo"
        ElseIf dt.Columns.Contains("SortOrder") Then
            col = "SortOrder"
        End If
        If col Is Nothing Then Return
        ' Deleted rows are left out because reading the current value of a deleted DataRow throws;
        ' they keep whatever number they had.
        Dim live As List(Of DataRow) = dt.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted).ToList()
        ' Rows are sorted by the numeric value that CommonRes.GetDbl reads, and OrderBy is stable,
        ' so rows with equal numbers keep their table order. For example, numbers 10, 3, 10 sort
        ' as 3, 10, 10.
        Dim numbered As List(Of DataRow) = live.Where(Function(r) Not r.IsNull(col)).OrderBy(Function(r) CommonRes.GetDbl(r(col))).ToList()
        ' Unnumbered rows stay in the order of the Rows collection, which is the order they were
        ' added.
        Dim others As List(Of DataRow) = live.Where(Function(r) r.IsNull(col)).ToList()
        ' n is the last number handed out; the unnumbered rows continue from n+1 in both modes.
        Dim n As Integer = 0
        If keepExistingNumbers Then
            ' In keep mode, numbering continues after the largest existing number, rounded up. For
            ' example, existing 2 and 7.5 give n=8, so two new rows get 9 and 10; gaps and ties
            ' among the existing numbers stay as they are.
            If numbered.Count > 0 Then n = CInt(Math.Ceiling(numbered.Max(Function(r) CommonRes.GetDbl(r(col)))))
        Else
            ' In renumber mode, the sorted rows become 1, 2, 3, …, so 3, 10, 10 turn into 1, 2, 3.
            For Each r As DataRow In numbered
                n += 1
                ' Only rows whose number actually changes are written.
                If CommonRes.GetDbl(r(col)) <> n Then r(col) = n
            Next
        End If
        ' With n=3 and two unnumbered rows, those rows get 4 and 5.
        For Each r As DataRow In others
            n += 1
            r(col) = n
        Next
    End Sub

#End Region

#Region "Formula conditions as SQL"

    ''' <summary>
    ''' The kind of value a generated SQL piece yields; every operator and function uses it to pick
    ''' the conversion its operands need.
    ''' </summary>
    Private Enum SqlKind
        Bool
        Number
        Text
    End Enum

    ''' <summary>
    ''' A piece of generated SQL with its kind. The parser builds these bottom-up and coerces them
    ''' with AsBool, AsNumber and AsText when combining them.
    ''' </summary>
    Private Class SqlPart
        Public Sql As String
        Public Kind As SqlKind
        Public Sub New(ByVal sql As String, ByVal kind As SqlKind)
            Me.Sql = sql
            Me.Kind = kind
        End Sub
    End Class

    ''' <summary>
    ''' Turns the text of a formula (the language of BaseFormulaCalc) into a SQL condition on the
    ''' component alias c (exact.Component), so the components a formula holds for can be selected.
    ''' attrvalue("X"), attrexists("X"), attrdescr("X"), attrdescr2("X"), constvalue("X"),
    ''' classid(), compcode(), compdescr(), compdescr2(), isdetail(), isnode(), the built-in functions (if/iif, round, abs, int, min,
    ''' max, sqrt, len, left, right, mid, trim, upper, lower, val) and the operators (or, and, not,
    ''' comparisons, + - &amp; * / ^) have a SQL form. Text compared with or computed with numbers is
    ''' read as a number (exact.ParseFloat), as the formula evaluator does. Functions that depend on
    ''' the parent, the lot, the operation or the currency have none and raise an ArgumentException.
    ''' </summary>
    Public Shared Function FormulaToSQL(ByVal formula As String) As String
        ' A blank formula becomes a condition that every component passes.
        If String.IsNullOrWhiteSpace(formula) Then Return "1=1"
        ' The constructor already reads the first token, so parsing can start at once.
        Dim p As New FormulaSqlParser(formula)
        Dim res As SqlPart = p.ParseAll()
        ' The result is forced into a predicate so it can stand in a WHERE clause; a plain formula
        ' "1" yields "(1)<>0".
        Return AsBool(res)
    End Function

    ''' <summary>
    ''' A number counts as true when non-zero. A text counts as true when exact.ParseFloat gives a
    ''' non-zero value, or when it reads TRUE in any case with surrounding spaces ignored, e.g. '
    ''' true '.
    ''' </summary>
    Private Shared Function AsBool(ByVal p As SqlPart) As String
        Select Case p.Kind
            Case SqlKind.Bool : Return p.Sql
            Case SqlKind.Number : Return "(" & p.Sql & ")<>0"
            Case Else : Return "(ISNULL(exact.ParseFloat(" & p.Sql & "),0)<>0 OR UPPER(LTRIM(RTRIM(" & p.Sql & ")))='TRUE')"
        End Select
    End Function

    ''' <summary>
    ''' Predicates cannot be used as values in T-SQL, so a Bool becomes 1/0 through CASE. A text
    ''' goes through exact.ParseFloat, and a NULL result counts as 0.
    ''' </summary>
    Private Shared Function AsNumber(ByVal p As SqlPart) As String
        Select Case p.Kind
            Case SqlKind.Number : Return p.Sql
            Case SqlKind.Bool : Return "(CASE WHEN " & p.Sql & " THEN 1 ELSE 0 END)"
            Case Else : Return "ISNULL(exact.ParseFloat(" & p.Sql & "),0)"
        End Select
    End Function

    ''' <summary>
    ''' Numbers are cast to varchar(50) so that a later + concatenates instead of adding; Bools
    ''' become '1' or '0'.
    ''' </summary>
    Private Shared Function AsText(ByVal p As SqlPart) As String
        Select Case p.Kind
            Case SqlKind.Text : Return p.Sql
            Case SqlKind.Bool : Return "(CASE WHEN " & p.Sql & " THEN '1' ELSE '0' END)"
            Case Else : Return "CAST(" & p.Sql & " AS varchar(50))"
        End Select
    End Function

    ''' <summary>
    ''' Single quotes are doubled so that a quote inside the text cannot end the literal: O'Neil
    ''' becomes 'O''Neil'.
    ''' </summary>
    Private Shared Function SqlLiteral(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Private Shared Function AttrSql(ByVal column As String, ByVal attrID As String) As String
        ' TOP 1 takes one row when the component has several rows for the attribute. A missing
        ' attribute yields '' instead of NULL, so text comparisons see an empty value.
        Return "ISNULL((SELECT TOP 1 ca." & column & " FROM exact.ComponentAttr ca WHERE ca.ComponentID=c.ID AND ca.AttrID=" & SqlLiteral(attrID) & "),'')"
    End Function

    ''' <summary>A recursive-descent reader of the formula with the evaluator's precedence.</summary>
    Private Class FormulaSqlParser
        ''' <summary>
        ''' mText is the whole formula, mPos the index of the next unread character, and
        ''' mTok/mTokKind the one-token lookahead. Each Parse method inspects the lookahead and
        ''' calls NextToken to consume it.
        ''' </summary>
        Private ReadOnly mText As String
        Private mPos As Integer
        Private mTok As String
        Private mTokKind As Char ' N number, S text, I name, O operator, ( ) , E end

        Public Sub New(ByVal text As String)
            mText = text
            mPos = 0
            ' Primes the lookahead before ParseAll runs.
            NextToken()
        End Sub

        Public Function ParseAll() As SqlPart
            Dim res As SqlPart = ParseOr()
            ' A token left over after a complete expression, as in "1 2", means the formula is
            ' malformed.
            If mTokKind <> "E"c Then Throw New ArgumentException("Unexpected '" & mTok & "' in the formula: " & mText)
            Return res
        End Function

        Private Sub NextToken()
            While mPos < mText.Length AndAlso Char.IsWhiteSpace(mText(mPos))
                mPos += 1
            End While
            If mPos >= mText.Length Then
                ' At the end, the token is empty with kind E, and further calls keep returning E.
                mTok = "" : mTokKind = "E"c : Return
            End If
            Dim ch As Char = mText(mPos)
            ' A number starts with a digit or with a dot followed by a digit, so ".5" is a number,
            ' while a lone "." falls through to the operator branch and raises.
            If Char.IsDigit(ch) OrElse (ch = "."c AndAlso mPos + 1 < mText.Length AndAlso Char.IsDigit(mText(mPos + 1))) Then
                Dim start As Integer = mPos
                ' Digits and dots are taken greedily; Double.Parse in ParsePrimary decides whether
                ' the token is a valid number.
                While mPos < mText.Length AndAlso (Char.IsDigit(mText(mPos)) OrElse mText(mPos) = "."c)
                    mPos += 1
                End While
                ' This handles an optional exponent with an optional sign, such as 1e-3 or 2E+5.
                If mPos < mText.Length AndAlso (mText(mPos) = "e"c OrElse mText(mPos) = "E"c) Then
                    mPos += 1
                    If mPos < mText.Length AndAlso (mText(mPos) = "+"c OrElse mText(mPos) = "-"c) Then mPos += 1
                    While mPos < mText.Length AndAlso Char.IsDigit(mText(mPos))
                        mPos += 1
                    End While
                End If
                mTok = mText.Substring(start, mPos - start) : mTokKind = "N"c
            ElseIf ch = """"c Then
                ' Text is in double quotes, and a doubled quote inside stands for one quote, so
                ' "a""b" reads as a"b.
                Dim sb As New StringBuilder()
                mPos += 1
                Do
                    If mPos >= mText.Length Then Throw New ArgumentException("Unclosed text in the formula: " & mText)
                    If mText(mPos) = """"c Then
                        If mPos + 1 < mText.Length AndAlso mText(mPos + 1) = """"c Then
                            sb.Append(""""c) : mPos += 2
                        Else
                            mPos += 1 : Exit Do
                        End If
                    Else
                        sb.Append(mText(mPos)) : mPos += 1
                    End If
                Loop
                ' The token holds the unescaped content; SqlLiteral escapes it again for SQL.
                mTok = sb.ToString() : mTokKind = "S"c
            ElseIf Char.IsLetter(ch) OrElse ch = "_"c Then
                Dim start As Integer = mPos
                While mPos < mText.Length AndAlso (Char.IsLetterOrDigit(mText(mPos)) OrElse mText(mPos) = "_"c)
                    mPos += 1
                End While
                ' Names are lowercased so that keyword checks and the function switch match any
                ' spelling the formula uses, e.g. AttrValue.
                mTok = mText.Substring(start, mPos - start).ToLowerInvariant()
                ' The words and, or and not are operators; every other word is a function name.
                mTokKind = If(mTok = "and" OrElse mTok = "or" OrElse mTok = "not", "O"c, "I"c)
            Else
                ' Two-character operators are tried first so that "<=" is not read as "<" followed
                ' by "=". "!=" is stored as "<>".
                Dim two As String = If(mPos + 1 < mText.Length, mText.Substring(mPos, 2), "")
                Select Case two
                    Case ">=", "<=", "<>", "!="
                        mTok = If(two = "!=", "<>", two) : mPos += 2 : mTokKind = "O"c : Return
                End Select
                mPos += 1
                Select Case ch
                    Case "("c, ")"c, ","c : mTok = ch.ToString() : mTokKind = ch
                    ' "#", "}" and "{" are alternate spellings for <>, >= and <=.
                    Case "#"c : mTok = "<>" : mTokKind = "O"c
                    Case "}"c : mTok = ">=" : mTokKind = "O"c
                    Case "{"c : mTok = "<=" : mTokKind = "O"c
                    Case "+"c, "-"c, "*"c, "/"c, "^"c, "&"c, "="c, "<"c, ">"c : mTok = ch.ToString() : mTokKind = "O"c
                    Case Else : Throw New ArgumentException("Unexpected character '" & ch & "' in the formula: " & mText)
                End Select
            End If
        End Sub

        Private Function IsOp(ByVal ParamArray ops() As String) As Boolean
            ' Requiring kind O keeps a text literal such as "or" from being taken for the
            ' operator.
            Return mTokKind = "O"c AndAlso ops.Contains(mTok)
        End Function

        ''' <summary>
        ''' Precedence rises from or, and, not, comparisons, + - &amp;, * /, ^, unary sign, to
        ''' primaries. Each binary level loops, so it groups to the left: a or b or c becomes ((a OR
        ''' b) OR c).
        ''' </summary>
        Private Function ParseOr() As SqlPart
            Dim left As SqlPart = ParseAnd()
            While IsOp("or")
                NextToken()
                Dim right As SqlPart = ParseAnd()
                ' Both operands are coerced to predicates, so 1 or 0 becomes ((1)<>0 OR (0)<>0).
                left = New SqlPart("(" & AsBool(left) & " OR " & AsBool(right) & ")", SqlKind.Bool)
            End While
            Return left
        End Function

        Private Function ParseAnd() As SqlPart
            Dim left As SqlPart = ParseNot()
            While IsOp("and")
                NextToken()
                Dim right As SqlPart = ParseNot()
                left = New SqlPart("(" & AsBool(left) & " AND " & AsBool(right) & ")", SqlKind.Bool)
            End While
            Return left
        End Function

        Private Function ParseNot() As SqlPart
            ' Recursion allows "not not x". Because not sits above comparisons, "not a = b" means
            ' NOT (a = b).
            If IsOp("not") Then
                NextToken()
                Return New SqlPart("(NOT " & AsBool(ParseNot()) & ")", SqlKind.Bool)
            End If
            Return ParseCompare()
        End Function

        Private Function ParseCompare() As SqlPart
            Dim left As SqlPart = ParseAdd()
            ' Comparisons chain to the left: a<b<c compares the 1/0 of a<b with c.
            While IsOp("=", "<>", ">", "<", ">=", "<=")
                Dim op As String = mTok
                NextToken()
                Dim right As SqlPart = ParseAdd()
                ' Two texts are compared without regard to case through UPPER. Otherwise both
                ' sides become numbers: attrvalue("L") > 10 becomes
                ' (ISNULL(exact.ParseFloat(...),0)>10).
                If left.Kind = SqlKind.Text AndAlso right.Kind = SqlKind.Text Then
                    left = New SqlPart("(UPPER(" & left.Sql & ")" & op & "UPPER(" & right.Sql & "))", SqlKind.Bool)
                Else
                    left = New SqlPart("(" & AsNumber(left) & op & AsNumber(right) & ")", SqlKind.Bool)
                End If
            End While
            Return left
        End Function

        Private Function ParseAdd() As SqlPart
            Dim left As SqlPart = ParseMul()
            While IsOp("+", "-", "&")
                Dim op As String = mTok
                NextToken()
                Dim right As SqlPart = ParseMul()
                ' & always concatenates, and + concatenates only when both sides are text. So "a"
                ' & 1 gives ('a'+CAST(1 AS varchar(50))), while "2" + 1 adds numerically.
                If op = "&" OrElse (op = "+" AndAlso left.Kind = SqlKind.Text AndAlso right.Kind = SqlKind.Text) Then
                    left = New SqlPart("(" & AsText(left) & "+" & AsText(right) & ")", SqlKind.Text)
                Else
                    left = New SqlPart("(" & AsNumber(left) & op & AsNumber(right) & ")", SqlKind.Number)
                End If
            End While
            Return left
        End Function

        Private Function ParseMul() As SqlPart
            Dim left As SqlPart = ParsePow()
            While IsOp("*", "/")
                Dim op As String = mTok
                NextToken()
                Dim right As SqlPart = ParsePow()
                If op = "/" Then
                    ' NULLIF turns division by zero into NULL instead of a SQL error. The NULL
                    ' then spreads, and a comparison with NULL is never true, so such components
                    ' are not selected.
                    left = New SqlPart("(" & AsNumber(left) & "/NULLIF(" & AsNumber(right) & ",0))", SqlKind.Number)
                Else
                    left = New SqlPart("(" & AsNumber(left) & "*" & AsNumber(right) & ")", SqlKind.Number)
                End If
            End While
            Return left
        End Function

        Private Function ParsePow() As SqlPart
            Dim left As SqlPart = ParseUnary()
            ' ^ groups to the left here, so 2^3^2 becomes POWER(POWER(2,3),2), which is 64. Since
            ' operands come from ParseUnary, -2^2 is POWER((-2),2), which is 4.
            While IsOp("^")
                NextToken()
                Dim right As SqlPart = ParseUnary()
                left = New SqlPart("POWER(" & AsNumber(left) & "," & AsNumber(right) & ")", SqlKind.Number)
            End While
            Return left
        End Function

        Private Function ParseUnary() As SqlPart
            If IsOp("-") Then
                NextToken()
                ' The recursion allows "--1". The sign binds tighter than ^ and * /.
                Return New SqlPart("(-" & AsNumber(ParseUnary()) & ")", SqlKind.Number)
            ElseIf IsOp("+") Then
                NextToken()
                ' Unary plus only forces its operand to a number.
                Return New SqlPart(AsNumber(ParseUnary()), SqlKind.Number)
            End If
            Return ParsePrimary()
        End Function

        Private Function ParsePrimary() As SqlPart
            Select Case mTokKind
                Case "N"c
                    ' The number is parsed and re-emitted in round-trip form with the invariant
                    ' culture, so 1e3 becomes 1000 and .5 becomes 0.5.
                    Dim d As Double = Double.Parse(mTok, CultureInfo.InvariantCulture)
                    NextToken()
                    Return New SqlPart(d.ToString("R", CultureInfo.InvariantCulture), SqlKind.Number)
                Case "S"c
                    Dim s As String = mTok
                    NextToken()
                    Return New SqlPart(SqlLiteral(s), SqlKind.Text)
                Case "("c
                    NextToken()
                    ' Parentheses restart at the lowest precedence, and the closing one is
                    ' required.
                    Dim inner As SqlPart = ParseOr()
                    Expect(")"c)
                    Return inner
                Case "I"c
                    Dim name As String = mTok
                    NextToken()
                    ' A name is valid only as a function call; a bare name, such as a variable,
                    ' has no SQL form.
                    If mTokKind <> "("c Then Throw New ArgumentException("The name '" & name & "' has no SQL form (formula: " & mText & ")")
                    NextToken()
                    Dim args As New List(Of SqlPart)
                    ' An empty argument list is allowed, as in compcode().
                    If mTokKind <> ")"c Then
                        args.Add(ParseOr())
                        While mTokKind = ","c
                            NextToken()
                            args.Add(ParseOr())
                        End While
                    End If
                    Expect(")"c)
                    Return CallSql(name, args)
                Case Else
                    Throw New ArgumentException("Unexpected '" & mTok & "' in the formula: " & mText)
            End Select
        End Function

        Private Sub Expect(ByVal kind As Char)
            ' Checks the current token's kind and consumes it.
            If mTokKind <> kind Then Throw New ArgumentException("Expected '" & kind & "' in the formula: " & mText)
            NextToken()
        End Sub

        Private Function TextArg(ByVal args As List(Of SqlPart), ByVal name As String) As String
            ' The argument must be a single text literal. Its SQL then starts with a quote, unlike
            ' computed texts such as UPPER(...) or (a+b), which are rejected.
            If args.Count < 1 OrElse args(0).Kind <> SqlKind.Text OrElse Not args(0).Sql.StartsWith("'") Then
                Throw New ArgumentException(name & " needs a text argument (formula: " & mText & ")")
            End If
            Dim s As String = args(0).Sql
            ' This strips the surrounding quotes and undoes the doubling to recover the raw ID;
            ' callers escape it again with SqlLiteral.
            Return s.Substring(1, s.Length - 2).Replace("''", "'")
        End Function

        Private Sub NeedArgs(ByVal args As List(Of SqlPart), ByVal name As String, ByVal min As Integer, ByVal max As Integer)
            ' min and max are inclusive bounds on the argument count.
            If args.Count < min OrElse args.Count > max Then Throw New ArgumentException("Wrong argument count for " & name & " (formula: " & mText & ")")
        End Sub

        Private Function CallSql(ByVal name As String, ByVal args As List(Of SqlPart)) As SqlPart
            ' Names arrive lowercased, matching the lowercase constants of BaseFormulaNames.
            Select Case name
                Case BaseFormulaNames.AttrValue
                    Return New SqlPart(AttrSql("Value", TextArg(args, name)), SqlKind.Text)
                Case BaseFormulaNames.AttrExists
                    Return New SqlPart("EXISTS (SELECT * FROM exact.ComponentAttr ca WHERE ca.ComponentID=c.ID AND ca.AttrID=" & SqlLiteral(TextArg(args, name)) & ")", SqlKind.Bool)
                Case BaseFormulaNames.AttrDescr, BaseFormulaNames.AttrDescr2
                    ' attrdescr reads Description and attrdescr2 reads DescriptionEng. Both look
                    ' up the description of the attribute's value in its value set, joined on set
                    ' ID and value, and give '' when none is found.
                    Dim descCol As String = If(name = BaseFormulaNames.AttrDescr, "Description", "DescriptionEng")
                    Return New SqlPart("ISNULL((SELECT TOP 1 av." & descCol & " FROM exact.ComponentAttr ca JOIN exact.AttrValueSetValues av ON av.AttrValueSetID=ca.AttrValueSetID AND av.Value=ca.Value" &
                                       " WHERE ca.ComponentID=c.ID AND ca.AttrID=" & SqlLiteral(TextArg(args, name)) & "),'')", SqlKind.Text)
                Case BaseFormulaNames.ConstValue
                    ' A formula constant is looked up by name; a missing constant yields ''.
                    Return New SqlPart("ISNULL((SELECT TOP 1 fc.Value FROM exact.FormulaConst fc WHERE fc.Name=" & SqlLiteral(TextArg(args, name)) & "),'')", SqlKind.Text)
                Case BaseFormulaNames.ClassID : Return New SqlPart("ISNULL(c.ClassID,'')", SqlKind.Text)
                Case BaseFormulaNames.CompCode : Return New SqlPart("c.ID", SqlKind.Text)
                Case BaseFormulaNames.CompDescr : Return New SqlPart("ISNULL(c.Description,'')", SqlKind.Text)
                Case BaseFormulaNames.CompDescr2 : Return New SqlPart("ISNULL(c.DescriptionEng,'')", SqlKind.Text)
                Case BaseFormulaNames.IsDetail : Return New SqlPart("(c.Type=0)", SqlKind.Bool)
                Case BaseFormulaNames.IsNode : Return New SqlPart("(c.Type IN (2,5))", SqlKind.Bool)
                Case "if", "iif"
                    NeedArgs(args, name, 3, 3)
                    ' If either branch is text, both branches become text: if(x>1,"big",0) casts 0
                    ' to varchar. Otherwise the result is numeric.
                    If args(1).Kind = SqlKind.Text OrElse args(2).Kind = SqlKind.Text Then
                        Return New SqlPart("(CASE WHEN " & AsBool(args(0)) & " THEN " & AsText(args(1)) & " ELSE " & AsText(args(2)) & " END)", SqlKind.Text)
                    End If
                    Return New SqlPart("(CASE WHEN " & AsBool(args(0)) & " THEN " & AsNumber(args(1)) & " ELSE " & AsNumber(args(2)) & " END)", SqlKind.Number)
                Case "round"
                    NeedArgs(args, name, 1, 2)
                    ' Without a digits argument, round rounds to 0 decimals.
                    Return New SqlPart("ROUND(" & AsNumber(args(0)) & "," & If(args.Count > 1, AsNumber(args(1)), "0") & ")", SqlKind.Number)
                Case "abs" : NeedArgs(args, name, 1, 1) : Return New SqlPart("ABS(" & AsNumber(args(0)) & ")", SqlKind.Number)
                ' int maps to FLOOR, so int(-1.5) is -2.
                Case "int" : NeedArgs(args, name, 1, 1) : Return New SqlPart("FLOOR(" & AsNumber(args(0)) & ")", SqlKind.Number)
                Case "sqrt" : NeedArgs(args, name, 1, 1) : Return New SqlPart("SQRT(" & AsNumber(args(0)) & ")", SqlKind.Number)
                Case "min", "max"
                    ' With no arguments, NeedArgs raises before args(0) is read.
                    If args.Count = 0 Then NeedArgs(args, name, 1, Integer.MaxValue)
                    Dim acc As String = AsNumber(args(0))
                    For i As Integer = 1 To args.Count - 1
                        Dim b As String = AsNumber(args(i))
                        ' Each further argument wraps the running expression in a CASE, and that
                        ' expression is repeated, so max(a,b,c) picks the larger of a and b and
                        ' then compares it with c; the SQL grows with every argument.
                        acc = "(CASE WHEN " & acc & If(name = "min", "<=", ">=") & b & " THEN " & acc & " ELSE " & b & " END)"
                    Next
                    Return New SqlPart(acc, SqlKind.Number)
                Case "len" : NeedArgs(args, name, 1, 1) : Return New SqlPart("LEN(" & AsText(args(0)) & ")", SqlKind.Number)
                Case "left" : NeedArgs(args, name, 2, 2) : Return New SqlPart("LEFT(" & AsText(args(0)) & "," & AsNumber(args(1)) & ")", SqlKind.Text)
                Case "right" : NeedArgs(args, name, 2, 2) : Return New SqlPart("RIGHT(" & AsText(args(0)) & "," & AsNumber(args(1)) & ")", SqlKind.Text)
                Case "mid"
                    NeedArgs(args, name, 2, 3)
                    ' Without a length, mid takes up to 4000 characters from the 1-based start
                    ' position.
                    Return New SqlPart("SUBSTRING(" & AsText(args(0)) & "," & AsNumber(args(1)) & "," & If(args.Count > 2, AsNumber(args(2)), "4000") & ")", SqlKind.Text)
                Case "trim" : NeedArgs(args, name, 1, 1) : Return New SqlPart("LTRIM(RTRIM(" & AsText(args(0)) & "))", SqlKind.Text)
                Case "upper" : NeedArgs(args, name, 1, 1) : Return New SqlPart("UPPER(" & AsText(args(0)) & ")", SqlKind.Text)
                Case "lower" : NeedArgs(args, name, 1, 1) : Return New SqlPart("LOWER(" & AsText(args(0)) & ")", SqlKind.Text)
                Case "val" : NeedArgs(args, name, 1, 1) : Return New SqlPart("ISNULL(exact.ParseFloat(" & AsText(args(0)) & "),0)", SqlKind.Number)
                Case Else
                    ' The remaining names, such as functions of the parent, lot, operation or
                    ' currency, or unknown names, raise here.
                    Throw New ArgumentException("The function '" & name & "' depends on data a component query does not have and has no SQL form (formula: " & mText & ")")
            End Select
        End Function
    End Class

    ''' <summary>The formula function names that have a SQL form (as BaseFormulaCalc spells them).</summary>
    Private NotInheritable Class BaseFormulaNames
        ''' <summary>
        ''' These are lowercase because the tokenizer lowercases every name before CallSql compares
        ''' it.
        ''' </summary>
        Public Const AttrValue As String = "attrvalue"
        Public Const AttrExists As String = "attrexists"
        Public Const AttrDescr As String = "attrdescr"
        Public Const AttrDescr2 As String = "attrdescr2"
        Public Const ConstValue As String = "constvalue"
        Public Const ClassID As String = "classid"
        Public Const CompCode As String = "compcode"
        Public Const CompDescr As String = "compdescr"
        Public Const CompDescr2 As String = "compdescr2"
        Public Const IsDetail As String = "isdetail"
        Public Const IsNode As String = "isnode"
    End Class

#End Region

#Region "Translation"

    ''' <summary>
    ''' Translates a text with the translation service at the address of the setting
    ''' GoogleTranslate.Url (config file), a plain HTTP GET. The address may hold {0} for the source
    ''' language, {1} for the target language and {2} for the text (URL-escaped); without
    ''' placeholders they are added as the query parameters sl, tl and q. The answer may be the
    ''' service's nested array ([[["text","source",…],…],…]), a JSON object with translatedText
    ''' (also under data.translations) or the plain translated text. An empty text is returned as it
    ''' is, without a call.
    ''' </summary>
    Public Shared Function GoogleTranslate(ByVal fromLang As String, ByVal toLang As String, ByVal text As String) As String
        ' A Nothing or empty text comes back unchanged, without any request.
        If String.IsNullOrEmpty(text) Then Return text
        Dim address As String = CommonRes.ConfigStr("GoogleTranslate.Url", "")
        If String.IsNullOrWhiteSpace(address) Then
            Throw New InvalidOperationException("The setting GoogleTranslate.Url (the translation service's address) is not set.")
        End If
        Dim url As String
        ' Only {2} is checked. When it is present, all three values are escaped and formatted into
        ' the address.
        If address.Contains("{2}") Then
            url = String.Format(CultureInfo.InvariantCulture, address, Uri.EscapeDataString(fromLang), Uri.EscapeDataString(toLang), Uri.EscapeDataString(text))
        Else
            ' A "?" already in the address means a query exists, so the parameters are appended
            ' with "&". For en, de and "a b", the address gets "?sl=en&tl=de&q=a%20b".
            url = address & If(address.Contains("?"), "&", "?") & "sl=" & Uri.EscapeDataString(fromLang) & "&tl=" & Uri.EscapeDataString(toLang) & "&q=" & Uri.EscapeDataString(text)
        End If
        Dim body As String
        Using wc As New WebClient()
            ' The answer is decoded as UTF-8 so non-ASCII translations read correctly.
            wc.Encoding = Encoding.UTF8
            ' Network or HTTP failures surface as WebException from DownloadString.
            body = wc.DownloadString(url)
        End Using
        Return ReadTranslation(body)
    End Function

    ''' <summary>
    ''' The shape of the answer is chosen by its first character after trimming.
    ''' </summary>
    Private Shared Function ReadTranslation(ByVal body As String) As String
        Dim t As String = If(body, "").Trim()
        If t.StartsWith("[") Then
            Dim arr = Newtonsoft.Json.Linq.JArray.Parse(t)
            Dim sb As New StringBuilder()
            ' In the nested array, the first element of each segment in arr(0) is joined:
            ' [[["Hallo ","Hello "],["Welt","world"]]] gives "Hallo Welt".
            If arr.Count > 0 AndAlso arr(0).Type = Newtonsoft.Json.Linq.JTokenType.Array Then
                For Each seg In arr(0)
                    If seg.Type = Newtonsoft.Json.Linq.JTokenType.Array AndAlso seg.Count > 0 Then sb.Append(CStr(seg(0)))
                Next
            ElseIf arr.Count > 0 Then
                ' A flat array yields its first element.
                sb.Append(CStr(arr(0)))
            End If
            Return sb.ToString()
        ElseIf t.StartsWith("{") Then
            Dim obj = Newtonsoft.Json.Linq.JObject.Parse(t)
            Dim tok = obj.SelectToken("translatedText")
            ' If translatedText is not at the top level, the nested data.translations form is
            ' tried.
            If tok Is Nothing Then tok = obj.SelectToken("data.translations[0].translatedText")
            If tok Is Nothing Then Throw New InvalidOperationException("The translation service answered without a translation: " & t)
            Return CStr(tok)
        End If
        ' Any other answer is taken as the translated text itself, trimmed.
        Return t
    End Function

#End Region

End Class
