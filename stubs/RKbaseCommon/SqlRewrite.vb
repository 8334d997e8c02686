' Part of the stand-in for the ERP's SQL helper: turns the SQL Server forms that the project's SQL uses into
' PostgreSQL. What a function or operator in stubs/db can do (ISNULL, GETDATE, LEN, + on strings, IIF,
' DATEADD, ...) is done there; this only rewrites what PostgreSQL can't be taught.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace RKbaseCommon

    Public Module SqlRewrite

        Private ReadOnly Literal As New Regex("N?'(?:[^']|'')*'", RegexOptions.Compiled)

        Public Function ToPostgres(ByVal sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            ' String literals are set aside, so that nothing below touches their text.
            Dim literals As New List(Of String)
            Dim s = Literal.Replace(sql, Function(m)
                                             literals.Add(If(m.Value.StartsWith("N"), m.Value.Substring(1), m.Value))
                                             Return ChrW(1) & (literals.Count - 1) & ChrW(2)
                                         End Function)
            ' SQL Server's bracketed type names in a CREATE TABLE.
            s = Regex.Replace(s, "\[(varchar|nvarchar|int|bit|float|datetime)\](?=\s*[(,)]|\s+(NOT\s+)?NULL\b)", Function(m) TypeNames(m.Groups(1).Value.ToLowerInvariant()), RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\[([^\]\u0001]+)\]", Function(m) """" & m.Groups(1).Value.ToLowerInvariant() & """")
            s = Regex.Replace(s, "@@IDENTITY|SCOPE_IDENTITY\s*\(\s*\)", "lastval()", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bWITH\s*\(\s*(NOLOCK|NOEXPAND)\s*\)", "", RegexOptions.IgnoreCase)
            ' A ";WITH" header's CTEs may refer to themselves (the folder tree of the entity groups), which
            ' PostgreSQL allows only after WITH RECURSIVE; it changes nothing for the others.
            s = Regex.Replace(s, ";(\s*)WITH\b(?!\s+RECURSIVE\b)", ";$1WITH RECURSIVE", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bn?varchar\s*\(\s*(max|\d+)\s*\)", "text", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\b(DATEADD|DATEDIFF|DATEPART|DATENAME)\s*\(\s*(\w+)\s*,", "$1('$2',", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bCROSS\s+APPLY\b", "CROSS JOIN LATERAL", RegexOptions.IgnoreCase)
            s = OuterApply(s)
            ' Query hints (OPTION (RECOMPILE), ...) have no PostgreSQL form: they go.
            s = Regex.Replace(s, "\bOPTION\s*\(\s*(RECOMPILE|MAXDOP|OPTIMIZE|FORCE|HASH|LOOP|MERGE|FAST|KEEP|MAXRECURSION)\b[^()]*\)", "", RegexOptions.IgnoreCase)
            ' A number run into the next keyword (...=0UNION) is two tokens on SQL Server.
            s = Regex.Replace(s, "(?<=[^\w.]\d+)(UNION|AND|OR|ORDER|GROUP|FROM|WHERE|THEN|ELSE|END|WHEN)\b", " $1", RegexOptions.IgnoreCase)
            ' IF OBJECT_ID('t', 'U') IS NOT NULL DROP TABLE t
            s = Regex.Replace(s, "\bIF\s+OBJECT_ID\s*\([^()]*\)\s+IS\s+NOT\s+NULL\s+DROP\s+TABLE\b", "DROP TABLE IF EXISTS", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bNOT\s+LIKE\b", "!~~~", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bLIKE\b", "~~~", RegexOptions.IgnoreCase)
            ' DELETE table WHERE (no FROM) is SQL Server's short form.
            s = Regex.Replace(s, "\bDELETE\s+(?!FROM\b)([\w\.""]+)(?=\s+WHERE\b|\s*$|\s*;)", "DELETE FROM $1", RegexOptions.IgnoreCase)
            ' INSERT ... OUTPUT inserted.X VALUES/SELECT ... returns X with RETURNING at the statement's end.
            s = Regex.Replace(s, "\bOUTPUT\s+(inserted\.\w+(?:\s*,\s*inserted\.\w+)*)\s+((?:VALUES|SELECT)\b(?:[^()';]|\([^()]*(?:\([^()]*\)[^()]*)*\))*)",
                              Function(m) m.Groups(2).Value.TrimEnd() & " RETURNING " & Regex.Replace(m.Groups(1).Value, "inserted\.", "", RegexOptions.IgnoreCase) & " ", RegexOptions.IgnoreCase)
            ' UPDATE alias SET ... FROM Table alias [JOIN A a ON cond1 JOIN B b ON cond2 ...] WHERE becomes
            ' UPDATE Table alias SET ... [FROM A a, B b] WHERE [(cond1) AND (cond2) AND].
            s = Regex.Replace(s, "\bUPDATE\s+(\w+)\s+SET\s+((?:(?!\bFROM\b).)+?)\s+FROM\s+([\w\.""]+)\s+(?:AS\s+)?\1((?:\s+(?:INNER\s+)?JOIN\s+[\w\.""]+\s+(?:AS\s+)?\w+\s+ON\s+(?:(?!\b(?:WHERE|INNER|JOIN)\b).)+?)*)\s+WHERE\b",
                              AddressOf UpdateFrom, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' CONVERT(type, expr[, style]) is a CAST (the style is left out); TRY_CAST(expr AS INT) is try_cast_int(expr).
            s = Regex.Replace(s, "\bCONVERT\s*\(\s*(\w+(?:\s*\(\s*\d+\s*\))?)\s*,\s*((?:[^(),]|\([^()]*\))+?)\s*(?:,\s*\d+\s*)?\)", "CAST($2 AS $1)", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bTRY_CAST\s*\(\s*((?:[^()]|\([^()]*\))+?)\s+AS\s+INT\s*\)", "try_cast_int($1)", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bEXEC(?:UTE)?\s+([\w\.""]+)\s*([^;]*)", AddressOf Exec, RegexOptions.IgnoreCase)
            ' A table variable (DECLARE @x TABLE (...)) is a temporary table of the session.
            For Each tv As Match In Regex.Matches(s, "\bDECLARE\s+@(\w+)\s+TABLE\b", RegexOptions.IgnoreCase)
                Dim name = "tv_" & tv.Groups(1).Value
                s = Regex.Replace(s, "\bDECLARE\s+@" & tv.Groups(1).Value & "\s+TABLE\b", "DROP TABLE IF EXISTS pg_temp." & name & "; CREATE TEMP TABLE " & name, RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "@" & tv.Groups(1).Value & "\b", name, RegexOptions.IgnoreCase)
            Next
            ' ISNULL(x, n) compared with '': SQL Server reads the empty text as the number 0.
            s = Regex.Replace(s, "(\bISNULL\s*\([^()]*,\s*\d+\s*\)\s*[<>=]+\s*)\u0001(\d+)\u0002", Function(m) m.Groups(1).Value & If(literals(CInt(m.Groups(2).Value)) = "''", "0", m.Value.Substring(m.Groups(1).Length)), RegexOptions.IgnoreCase)
            ' IN ('') for an empty list: the empty text is text, so that an integer column meets it as SQL Server's 0.
            s = Regex.Replace(s, "(\bIN\s*\(\s*)\u0001(\d+)\u0002(\s*\))", Function(m) If(literals(CInt(m.Groups(2).Value)) = "''", m.Value.Substring(0, m.Length - m.Groups(3).Length) & "::text" & m.Groups(3).Value, m.Value), RegexOptions.IgnoreCase)
            s = Top(s)
            s = Batch(s)
            s = NullsOrder(s)
            s = Regex.Replace(s, "\bDELETE\s+(?:FROM\s+)?([\w.]+)\s+FROM\s+((?:[^;(]|\([^()]*\))+)", AddressOf DeleteFrom, RegexOptions.IgnoreCase)
            s = UnionOrder(s)
            ' The literals go back in place.
            Return Regex.Replace(s, "\u0001(\d+)\u0002", Function(m) literals(CInt(m.Groups(1).Value)))
        End Function

        Private ReadOnly TypeNames As New Dictionary(Of String, String) From {
            {"varchar", "character varying"}, {"nvarchar", "character varying"}, {"int", "integer"}, {"bit", "integer"}, {"float", "float8"}, {"datetime", "timestamp"}}

        ''' <summary>OUTER APPLY x alias becomes LEFT JOIN LATERAL x alias ON TRUE (x a subquery or a function call).</summary>
        Private Function OuterApply(ByVal s As String) As String
            Dim re As New Regex("\bOUTER\s+APPLY\s+", RegexOptions.IgnoreCase)
            Dim m = re.Match(s)
            While m.Success
                Dim start = m.Index + m.Length
                Dim close = ScopeEnd(s, s.IndexOf("("c, start) + 1)
                Dim aliasName = Regex.Match(s.Substring(close + 1), "^\s*(?:AS\s+)?\w+", RegexOptions.IgnoreCase)
                Dim after = close + 1 + aliasName.Length
                s = s.Substring(0, m.Index) & "LEFT JOIN LATERAL " & s.Substring(start, after - start) & " ON TRUE" & s.Substring(after)
                m = re.Match(s, m.Index)
            End While
            Return s
        End Function

        '''
        ''' DELETE alias FROM Table alias [JOIN Other o ON cond ...] [WHERE ...] (or DELETE [FROM] Table FROM Table
        ''' alias, Other o WHERE ...) becomes DELETE FROM Table alias USING Other o WHERE cond AND (...).
        '''
        Private Function DeleteFrom(ByVal m As Match) As String
            Dim target = m.Groups(1).Value
            Dim parts = Regex.Split(m.Groups(2).Value, "\bWHERE\b", RegexOptions.IgnoreCase)
            Dim where = If(parts.Length > 1, String.Join("WHERE", parts.Skip(1)).Trim(), "")
            Dim tables As New List(Of String), conds As New List(Of String)
            For Each t In Regex.Split(parts(0), "\b(?:INNER\s+)?JOIN\b", RegexOptions.IgnoreCase)
                Dim onAt = Regex.Match(t, "\bON\b", RegexOptions.IgnoreCase)
                If onAt.Success Then conds.Add("(" & t.Substring(onAt.Index + 2).Trim() & ")") : t = t.Substring(0, onAt.Index)
                tables.AddRange(t.Split(","c).Select(Function(x) x.Trim()))
            Next
            Dim words = Function(t As String) t.Split({" "c, ControlChars.Tab, ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)
            Dim main = If(tables.FirstOrDefault(Function(t) words(t).Last().Equals(target, StringComparison.OrdinalIgnoreCase)),
                          tables.FirstOrDefault(Function(t) words(t).First().Equals(target, StringComparison.OrdinalIgnoreCase)))
            If main Is Nothing Then Return m.Value
            tables.Remove(main)
            If where <> "" Then conds.Add("(" & where & ")")
            Return "DELETE FROM " & main & If(tables.Count > 0, " USING " & String.Join(", ", tables), "") &
                   If(conds.Count > 0, " WHERE " & String.Join(" AND ", conds), "") & " "
        End Function

        ''' <summary>SQL Server sorts NULL as the lowest value: each ORDER BY item gets NULLS FIRST ascending, NULLS LAST descending.</summary>
        Private Function NullsOrder(ByVal s As String) As String
            Dim stops As New Regex("\G(LIMIT|OFFSET|FOR|UNION)\b", RegexOptions.IgnoreCase)
            For Each m As Match In Regex.Matches(s, "\bORDER\s+BY\s+", RegexOptions.IgnoreCase).Cast(Of Match).Reverse()
                Dim start = m.Index + m.Length, depth = 0, i = start
                Dim items As New List(Of String), from = start
                While i < s.Length
                    Dim c = s(i)
                    If c = "("c Then
                        depth += 1
                    ElseIf c = ")"c Then
                        If depth = 0 Then Exit While
                        depth -= 1
                    ElseIf depth = 0 AndAlso (c = ";"c OrElse (Not Char.IsLetterOrDigit(s(i - 1)) AndAlso stops.IsMatch(s, i))) Then
                        Exit While
                    ElseIf depth = 0 AndAlso c = ","c Then
                        items.Add(s.Substring(from, i - from)) : from = i + 1
                    End If
                    i += 1
                End While
                items.Add(s.Substring(from, i - from))
                Dim list = String.Join(",", items.Select(Function(t)
                                                              Dim core = t.TrimEnd()
                                                              If core = "" OrElse Regex.IsMatch(core, "\bNULLS\s+(FIRST|LAST)$", RegexOptions.IgnoreCase) Then Return t
                                                              Return core & If(Regex.IsMatch(core, "\bDESC$", RegexOptions.IgnoreCase), " NULLS LAST", " NULLS FIRST") & t.Substring(core.Length)
                                                          End Function))
                s = s.Substring(0, start) & list & s.Substring(i)
            Next
            Return s
        End Function

        ''' <summary>The ORDER BY of a UNION names the result's columns: their table aliases go.</summary>
        Private Function UnionOrder(ByVal s As String) As String
            Dim depth = 0, union = False
            Dim i = 0
            While i < s.Length
                Select Case s(i)
                    Case "("c : depth += 1
                    Case ")"c : depth -= 1
                    Case ";"c : If depth = 0 Then union = False
                    Case Else
                        If depth = 0 AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(s(i - 1))) Then
                            If Regex.IsMatch(s.Substring(i), "^UNION\b", RegexOptions.IgnoreCase) Then union = True
                            Dim order = Regex.Match(s.Substring(i), "^ORDER\s+BY\b[^;()]*", RegexOptions.IgnoreCase)
                            If union AndAlso order.Success Then
                                Dim plain = Regex.Replace(order.Value, "\b\w+\.(?=\w)", "")
                                s = s.Substring(0, i) & plain & s.Substring(i + order.Length)
                                i += plain.Length - 1
                            End If
                        End If
                End Select
                i += 1
            End While
            Return s
        End Function

        ''' <summary>EXEC proc args becomes SELECT * FROM proc(args): the procedures are functions; @name= is named notation.</summary>
        Private Function Exec(ByVal m As Match) As String
            Dim args = Regex.Replace(m.Groups(2).Value.Trim(), "@(\w+)\s*=(?!=)\s*", "$1 => ")
            Return "SELECT * FROM " & m.Groups(1).Value & "(" & args & ")"
        End Function

        ''' <summary>The SET columns of UPDATE alias ... FROM lose their alias (PostgreSQL names them bare).</summary>
        Private Function UpdateFrom(ByVal m As Match) As String
            Dim a = m.Groups(1).Value
            Dim sets = Regex.Replace(m.Groups(2).Value, "(^|,)\s*" & a & "\.(\w+)\s*=", "$1$2=", RegexOptions.IgnoreCase)
            Dim tables As New List(Of String), conds As New List(Of String)
            For Each j In Regex.Split(m.Groups(4).Value, "\b(?:INNER\s+)?JOIN\b", RegexOptions.IgnoreCase).Skip(1)
                Dim onAt = Regex.Match(j, "\bON\b", RegexOptions.IgnoreCase)
                tables.Add(j.Substring(0, onAt.Index).Trim())
                conds.Add(" (" & j.Substring(onAt.Index + 2).Trim() & ") AND")
            Next
            Return "UPDATE " & m.Groups(3).Value & " " & a & " SET " & sets & If(tables.Count > 0, " FROM " & String.Join(", ", tables), "") & " WHERE" & String.Join("", conds)
        End Function

        ''' <summary>SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n at the end of its scope.</summary>
        Private Function Top(ByVal s As String) As String
            Dim re As New Regex("\bSELECT(\s+DISTINCT)?\s+TOP\s*(\(\s*([^)]+?)\s*\)|(\d+))(\s+PERCENT)?", RegexOptions.IgnoreCase)
            Dim m = re.Match(s)
            While m.Success
                Dim n = If(m.Groups(3).Success, m.Groups(3).Value, m.Groups(4).Value)
                Dim sb As New StringBuilder(s)
                sb.Remove(m.Index, m.Length)
                sb.Insert(m.Index, "SELECT" & m.Groups(1).Value)
                s = sb.ToString()
                Dim scopeStop = ScopeEnd(s, m.Index)
                s = s.Substring(0, scopeStop).TrimEnd() & " LIMIT " & n & s.Substring(scopeStop)
                m = re.Match(s)
            End While
            Return s
        End Function

        ''' <summary>
        ''' A T-SQL batch needs no ';' between its statements: a line that starts an INSERT, UPDATE, DELETE,
        ''' DECLARE or DROP after a statement that has a verb of its own (outside parentheses and comments) gets one;
        ''' so does a line that starts a SELECT after a statement that has its SELECT already, unless a UNION (or
        ''' the like) joins the two.
        ''' </summary>
        Private Function Batch(ByVal s As String) As String
            Dim verb As New Regex("^\s*(SELECT|INSERT|UPDATE|DELETE|DECLARE|CREATE|DROP)\b", RegexOptions.IgnoreCase)
            Dim word As New Regex("\G(SELECT|INSERT|UPDATE|DELETE|DECLARE|CREATE|DROP)\b", RegexOptions.IgnoreCase)
            Dim joined As New Regex("(\b(UNION|ALL|EXCEPT|INTERSECT)|[(,])\s*$", RegexOptions.IgnoreCase)
            Dim sb As New StringBuilder()
            Dim depth = 0, hasVerb = False, hasSelect = False, last = ""
            For Each line In s.Split(ChrW(10))
                If sb.Length > 0 Then sb.Append(ChrW(10))
                Dim isSelect = line.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase)
                If depth = 0 AndAlso hasVerb AndAlso verb.IsMatch(line) AndAlso (Not isSelect OrElse (hasSelect AndAlso Not joined.IsMatch(last))) Then
                    sb.Append(";") : hasVerb = False : hasSelect = False
                End If
                Dim code = If(line.Contains("--"), line.Substring(0, line.IndexOf("--")), line)
                For i = 0 To code.Length - 1
                    Select Case code(i)
                        Case "("c : depth += 1
                        Case ")"c : depth -= 1
                        Case ";"c : If depth = 0 Then hasVerb = False : hasSelect = False
                        Case Else
                            If depth = 0 AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(code(i - 1))) AndAlso word.Match(code, i).Success Then
                                hasVerb = True
                                If word.Match(code, i).Value.Equals("SELECT", StringComparison.OrdinalIgnoreCase) Then hasSelect = True
                            End If
                    End Select
                Next
                If code.Trim() <> "" Then last = code
                sb.Append(line)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Where the statement that starts at pos ends: its closing parenthesis, a ';' or the end.</summary>
        Private Function ScopeEnd(ByVal s As String, ByVal pos As Integer) As Integer
            Dim depth = 0
            For i = pos To s.Length - 1
                Select Case s(i)
                    Case "("c : depth += 1
                    Case ")"c
                        If depth = 0 Then Return i
                        depth -= 1
                    Case ";"c
                        If depth = 0 Then Return i
                End Select
            Next
            Return s.Length
        End Function

    End Module

End Namespace
