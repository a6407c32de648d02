' Part of the replacement of Oracle's client (Oracle.DataAccess.Client): the small rewrite of Oracle SQL that
' PostgreSQL cannot take as written and that src/Database/oracle_compat.sql cannot supply (keywords and syntax, not
' functions or views). String literals and quoted names are left untouched.
'   :name binds -> @name;  TABLE(expr) alias + COLUMN_VALUE -> unnest(expr) WITH ORDINALITY alias(column_value,
'   column_pos), a window's ORDER BY NULL then follows that order;  ROWNUM conditions -> LIMIT;  derived table
'   without alias -> alias added;  SYSDATE -> LOCALTIMESTAMP(0);  trailing ';' dropped;
'   CREATE OR REPLACE FUNCTION .. RETURN .. IS .. END (PL/SQL) -> PL/pgSQL, collection.count -> cardinality().
Imports System.Text.RegularExpressions

Namespace Oracle.DataAccess.Client

    Friend Module OracleSqlRewrite

        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Private Const Keywords As String = "WHERE|ON|JOIN|INNER|LEFT|RIGHT|FULL|CROSS|GROUP|ORDER|HAVING|UNION|INTERSECT|EXCEPT|MINUS|LIMIT|CONNECT|START|FETCH|WINDOW"

        ' The PostgreSQL text of an Oracle statement; names receives the bind names in order of first use.
        Friend Function Rewrite(sql As String, names As List(Of String)) As String
            Dim plsql = RewritePlSqlFunction(sql)
            If plsql IsNot Nothing Then Return plsql

            Dim lits As New List(Of String)
            Dim s = Regex.Replace(sql, "'(?:[^']|'')*'|""[^""]*""", Function(m)
                                                                      lits.Add(m.Value)
                                                                      Return ChrW(1) & (lits.Count - 1).ToString() & ChrW(2)
                                                                  End Function)
            s = s.Trim().TrimEnd(";"c)

            s = Regex.Replace(s, "(?<![:\w]):([A-Za-z_]\w*)", Function(m)
                                                                  If Not names.Contains(m.Groups(1).Value) Then names.Add(m.Groups(1).Value)
                                                                  Return "@" & m.Groups(1).Value
                                                              End Function)

            Dim n As Integer = 0
            s = Regex.Replace(s, "\bTABLE\s*\(\s*([^()]*?)\s*\)(?:\s+(?!(?:" & Keywords & ")\b)([A-Za-z_]\w*))?",
                              Function(m)
                                  n += 1
                                  Dim alias1 = If(m.Groups(2).Success, m.Groups(2).Value, "tab_" & n.ToString())
                                  Return "unnest(" & m.Groups(1).Value & ") WITH ORDINALITY AS " & alias1 & "(column_value, column_pos)"
                              End Function, Opt)
            Dim s0 = s
            s = Regex.Replace(s, "\bORDER\s+BY\s+NULL(?=\s*\))", Function(m)
                                                                      Dim t = Regex.Match(s0.Substring(m.Index), "WITH ORDINALITY AS (\w+)\(column_value")
                                                                      Return If(t.Success, "ORDER BY " & t.Groups(1).Value & ".column_pos", m.Value)
                                                                  End Function, Opt)

            Dim limit As Integer = -1
            s = Regex.Replace(s, "\b(AND|WHERE)\s*(\()?\s*ROWNUM\s*(<=|<|=)\s*(\d+)\s*(?(2)\))(\s+AND\b)?",
                              Function(m)
                                  Dim v = CInt(m.Groups(4).Value)
                                  limit = If(m.Groups(3).Value = "<=", v, If(m.Groups(3).Value = "<", v - 1, If(v = 1, 1, 0)))
                                  Return If(m.Groups(1).Value.ToUpper() = "WHERE", If(m.Groups(5).Success, "WHERE", ""), "")
                              End Function, Opt)
            If limit >= 0 Then s &= " LIMIT " & limit.ToString()

            For Each m As Match In Regex.Matches(s, "\b(?:FROM|JOIN)\s*\(\s*SELECT\b", Opt).Cast(Of Match)().Reverse()
                Dim i = s.IndexOf("("c, m.Index), depth = 0
                Do
                    If s(i) = "("c Then depth += 1 Else If s(i) = ")"c Then depth -= 1
                    i += 1
                Loop While depth > 0 AndAlso i < s.Length
                If Not Regex.IsMatch(s.Substring(i), "^\s*(?:AS\s+)?(?!(?:" & Keywords & ")\b)[A-Za-z_]", Opt) Then
                    s = s.Insert(i, " sub_" & m.Index.ToString())
                End If
            Next

            s = Regex.Replace(s, "\bSYSDATE\b", "LOCALTIMESTAMP(0)", Opt)

            Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(2), Function(m) lits(CInt(m.Groups(1).Value)))
        End Function

        ' CREATE OR REPLACE FUNCTION f(a IN t, ..) RETURN t IS|AS [declarations] BEGIN .. END [f];  -> PL/pgSQL
        Private Function RewritePlSqlFunction(sql As String) As String
            Dim m = Regex.Match(sql, "^\s*CREATE\s+OR\s+REPLACE\s+FUNCTION\s+(\w+)\s*\((.*?)\)\s*RETURN\s+(\w+)\s+(?:IS|AS)\s+(.*?)\bEND(?:\s+\w+)?\s*;?\s*$", Opt)
            If Not m.Success Then Return Nothing
            Dim params = Regex.Replace(m.Groups(2).Value, "\b(\w+)\s+IN\s+(?!OUT\b)", "$1 ", Opt)
            Dim body = Regex.Replace(m.Groups(4).Value, "\b(\w+)\.count\b", "cardinality($1)", Opt)
            If Not Regex.IsMatch(body, "^\s*BEGIN\b", Opt) Then body = "DECLARE " & body
            Return "CREATE OR REPLACE FUNCTION " & m.Groups(1).Value & "(" & params & ") RETURNS " & m.Groups(3).Value &
                   " LANGUAGE plpgsql AS $plsql$ " & body & " END; $plsql$"
        End Function

    End Module

End Namespace
