' Stand-in for SQL Server: T-SQL text and stored procedure calls carried out on PostgreSQL.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Module Sql
    Public Class CallArg
        Public Name As String
        Public Value As Object = DBNull.Value
    End Class

    Public Class CallResult
        Public Outs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Status As Integer
    End Class

    Class ResultSet
        Public Names As New List(Of String), Types As New List(Of Type), Rows As New List(Of Object())
    End Class

    ' T-SQL functions and the string + operator, created in the database when missing.
    Const Helpers As String = "
SELECT pg_advisory_xact_lock(14330);
CREATE EXTENSION IF NOT EXISTS citext;
CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION charindex(text, text, integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS
 'SELECT CASE WHEN strpos(lower(substr($2, greatest($3, 1))), lower($1)) = 0 THEN 0 ELSE strpos(lower(substr($2, greatest($3, 1))), lower($1)) + greatest($3, 1) - 1 END';
CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp';
CREATE OR REPLACE FUNCTION ts_concat(text, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 || $2';
CREATE OR REPLACE FUNCTION ts_concat(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS 'SELECT ($1::text || $2::text)::citext';
DO $$BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = ts_concat);
    CREATE OPERATOR + (LEFTARG = citext, RIGHTARG = citext, FUNCTION = ts_concat);
  END IF;
END$$;
CREATE OR REPLACE FUNCTION ts_varchar(timestamp, integer DEFAULT 0) RETURNS text LANGUAGE sql STABLE AS $$SELECT to_char($1, CASE $2
  WHEN 101 THEN 'MM/DD/YYYY' WHEN 103 THEN 'DD/MM/YYYY' WHEN 104 THEN 'DD.MM.YYYY' WHEN 105 THEN 'DD-MM-YYYY' WHEN 108 THEN 'HH24:MI:SS'
  WHEN 112 THEN 'YYYYMMDD' WHEN 23 THEN 'YYYY-MM-DD' WHEN 120 THEN 'YYYY-MM-DD HH24:MI:SS' WHEN 121 THEN 'YYYY-MM-DD HH24:MI:SS.MS'
  ELSE 'Mon DD YYYY FMHH12:MIAM' END)$$;
CREATE OR REPLACE FUNCTION ts_varchar(date, integer DEFAULT 0) RETURNS text LANGUAGE sql STABLE AS 'SELECT ts_varchar($1::timestamp, $2)';
CREATE OR REPLACE FUNCTION ts_varchar(text, integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION ts_varchar(numeric, integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ts_varchar(integer, integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ts_varchar(bigint, integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ts_varchar(double precision, integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ts_datetime(text, integer DEFAULT 0) RETURNS timestamp LANGUAGE sql STABLE AS $$SELECT CASE
  WHEN btrim($1) = '' THEN timestamp '1900-01-01' WHEN $2 IN (101, 110) THEN to_timestamp($1, 'MM/DD/YYYY HH24:MI:SS')::timestamp
  ELSE $1::timestamp END$$;
CREATE OR REPLACE FUNCTION ts_datetime(timestamp, integer DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION ts_datetime(date, integer DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1::timestamp';
CREATE OR REPLACE FUNCTION ts_date(text, integer DEFAULT 0) RETURNS date LANGUAGE sql STABLE AS 'SELECT ts_datetime($1, $2)::date';
CREATE OR REPLACE FUNCTION ts_date(timestamp, integer DEFAULT 0) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT $1::date';
CREATE OR REPLACE FUNCTION ts_date(date, integer DEFAULT 0) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT $1';
"

    ''' <summary>
    ''' The helpers installed here differ from SQL Server in two ways. getdate() returns
    ''' localtimestamp, which PostgreSQL fixes at the start of the transaction, so every statement
    ''' in one request sees the same time, while SQL Server reads GETDATE() per statement.
    ''' charindex() always ignores case through lower(), while SQL Server follows the collation.
    ''' </summary>
    Function Connect() As NpgsqlConnection
        Dim c As New NpgsqlConnection(PgConnectionString)
        c.Open()
        Using cmd As New NpgsqlCommand("SELECT to_regprocedure('ts_date(date,integer)') IS NULL", c)
            If CBool(cmd.ExecuteScalar()) Then
                Using h As New NpgsqlCommand("BEGIN;" & Helpers & "COMMIT;", c)
                    h.ExecuteNonQuery()
                End Using
            End If
        End Using
        Return c
    End Function

    ' ---- SQL text (batches and sp_executesql) ----

    Sub ExecText(s As Session, text As String, prms As List(Of Prm), isRpc As Boolean)
        Dim lits As New List(Of String)
        Dim code = Regex.Replace(text, "(?<!\w)N?'(?:[^']|'')*'", Function(m)
                                                                    lits.Add(If(m.Value.StartsWith("N"), m.Value.Substring(1), m.Value))
                                                                    Return ChrW(1) & (lits.Count - 1) & ChrW(2)
                                                                End Function)
        ' These SET options are removed and have no effect, so SET NOCOUNT ON does not stop the
        ' row counts sent in DONE tokens, as it would in SQL Server.
        code = Regex.Replace(code, "\bset\s+(nocount|fmtonly|no_browsetable|xact_abort|ansi_\w+|arithabort|quoted_identifier|concat_null_yields_null|textsize|dateformat)\s+\w+\s*;?", "", RegexOptions.IgnoreCase)
        Dim doneTok = If(isRpc, &HFF, &HFD)
        Dim ex = Regex.Match(code, "^\s*exec(?:ute)?\s+(?:@(\w+)\s*=\s*)?([\w\.\[\]""]+)(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If ex.Success Then
            ExecProc(s, ex, lits, prms, isRpc)
            Return
        End If
        Dim used As New List(Of Prm)
        code = Regex.Replace(Rewrite(code), "(?<![\w@$])@(\w+)", Function(m)
                                                                      Dim p = prms.Find(Function(x) x.Name = m.Groups(1).Value.ToLowerInvariant())
                                                                      If p Is Nothing Then Return m.Value
                                                                      If Not used.Contains(p) Then used.Add(p)
                                                                      Return "$" & (used.IndexOf(p) + 1)
                                                                  End Function)
        code = Regex.Replace(code, ChrW(1) & "(\d+)" & ChrW(2), Function(m) lits(Integer.Parse(m.Groups(1).Value)))
        If code.Trim().Trim(";"c) <> "" Then
            Using cmd As New NpgsqlCommand(code, s.Pg)
                cmd.Parameters.AddRange(used.Select(Function(p) ToParameter(p.Value)).ToArray())
                Using r = cmd.ExecuteReader()
                    Dim nonQuery = False
                    Do
                        If r.FieldCount > 0 Then Emit(s.W, ReadAll(r), doneTok) Else nonQuery = True
                    Loop While r.NextResult()
                    If nonQuery Then s.W.Done(doneTok, &H11, &HC3, Math.Max(0, r.RecordsAffected))
                End Using
            End Using
        End If
        If isRpc Then EndRpc(s.W, prms, 2, 0, Function(p) p.Value) Else s.W.Done(&HFD, 0, 0, 0)
    End Sub

    ' RETURNSTATUS, the output parameters and DONEPROC that close an RPC.
    Sub EndRpc(w As TdsWriter, prms As List(Of Prm), firstOrdinal As Integer, status As Integer, valueOf As Func(Of Prm, Object))
        w.ReturnStatus(status)
        For i = 0 To prms.Count - 1
            If Not prms(i).Output Then Continue For
            Dim v = valueOf(prms(i))
            w.ReturnValue(i + firstOrdinal, prms(i).RawName, TdsWriter.OutCol(prms(i), v), v)
        Next
        w.Done(&HFE, 0, 0, 0)
    End Sub

    ' EXEC [@status =] proc [@name =] value [OUTPUT], ... as LINQ to SQL sends it.
    Sub ExecProc(s As Session, ex As Match, lits As List(Of String), prms As List(Of Prm), isRpc As Boolean)
        Dim args As New List(Of CallArg), outTargets As New Dictionary(Of String, String)
        Dim rest = ex.Groups(3).Value.Trim().TrimEnd(";"c)
        For Each a In If(rest = "", New List(Of String), SplitArgs(rest))
            Dim m = Regex.Match(a, "^\s*(?:@(\w+)\s*=\s*)?(.+?)(\s+(output|out))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = If(m.Groups(1).Success, m.Groups(1).Value.ToLowerInvariant(), Nothing)
            Dim v = m.Groups(2).Value.Trim()
            Dim arg As New CallArg With {.Name = name}
            If v.Equals("default", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim pm = Regex.Match(v, "^@(\w+)$"), lm = Regex.Match(v, "^" & ChrW(1) & "(\d+)" & ChrW(2) & "$")
            If pm.Success Then
                Dim p = prms.Find(Function(x) x.Name = pm.Groups(1).Value.ToLowerInvariant())
                If p IsNot Nothing Then arg.Value = p.Value
                If m.Groups(3).Success AndAlso name IsNot Nothing Then outTargets(pm.Groups(1).Value.ToLowerInvariant()) = name
            ElseIf lm.Success Then
                Dim lit = lits(Integer.Parse(lm.Groups(1).Value))
                arg.Value = lit.Substring(1, lit.Length - 2).Replace("''", "'")
            ElseIf Not v.Equals("null", StringComparison.OrdinalIgnoreCase) Then
                arg.Value = v
            End If
            args.Add(arg)
        Next
        Dim res = CallProc(s, ex.Groups(2).Value, args)
        Dim statusTarget = If(ex.Groups(1).Success, ex.Groups(1).Value.ToLowerInvariant(), Nothing)
        If Not isRpc Then
            s.W.Done(&HFD, 0, 0, 0)
        Else
            EndRpc(s.W, prms, 2, 0, Function(p)
                                        If p.Name = statusTarget Then Return res.Status
                                        If outTargets.ContainsKey(p.Name) AndAlso res.Outs.ContainsKey(outTargets(p.Name)) Then Return res.Outs(outTargets(p.Name))
                                        Return p.Value
                                    End Function)
        End If
    End Sub

    ' The T-SQL forms the site's SQL text uses, in their PostgreSQL spelling (string literals are masked).
    Function Rewrite(code As String) As String
        code = Regex.Replace(code, "\bAS\s+\[([^\]]+)\]", "AS ""$1""", RegexOptions.IgnoreCase)
        code = Regex.Replace(code, "\[([^\]]+)\]", Function(m) If(Regex.IsMatch(m.Groups(1).Value, "^\w+$"), m.Groups(1).Value, """" & m.Groups(1).Value & """"))
        code = Regex.Replace(code, "\bdbo\s*\.\s*", "", RegexOptions.IgnoreCase)
        ' lastval() is the session's last sequence value from any table, including one a trigger
        ' filled, so SCOPE_IDENTITY() here can return a value that SQL Server's current-scope rule
        ' would exclude.
        code = Regex.Replace(code, "@@identity|\bscope_identity\s*\(\s*\)", "lastval()", RegexOptions.IgnoreCase)
        code = Regex.Replace(code, "\bwith\s*\(\s*nolock\s*\)", "", RegexOptions.IgnoreCase)
        code = Regex.Replace(code, "([=<>])\s*\+", "$1 ")
        Do
            Dim m = Regex.Match(code, "\bconvert\s*\(", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            If Not m.Success Then Exit Do
            Dim closeAt As Integer
            Dim a = SplitArgs(code, m.Index + m.Length - 1, closeAt)
            Dim t = a(0).Trim().ToLowerInvariant(), style = If(a.Count > 2, ", " & a(2).Trim(), "")
            Dim repl As String
            If Regex.IsMatch(t, "^n?(var)?char\b") Then
                ' ts_varchar formats only the date styles listed in Helpers and uses the style-0
                ' layout for every other code, where SQL Server honours each documented style and
                ' rejects an invalid one.
                repl = "ts_varchar(" & a(1) & style & ")"
            ElseIf Regex.IsMatch(t, "^(small)?datetime2?$") Then
                repl = "ts_datetime(" & a(1) & style & ")"
            ElseIf t = "date" Then
                repl = "ts_date(" & a(1) & style & ")"
            Else
                repl = "CAST(" & a(1) & " AS " & PgType(t) & ")"
            End If
            code = code.Substring(0, m.Index) & repl & code.Substring(closeAt + 1)
        Loop
        code = Regex.Replace(code, "\bAS\s+(nvarchar|nchar|datetime2?|smalldatetime|tinyint|money|uniqueidentifier)\b(\s*\(\s*(max|\d+)\s*\))?", Function(m) "AS " & PgType(m.Value.Substring(2).Trim().ToLowerInvariant()), RegexOptions.IgnoreCase)
        Do
            Dim m = Regex.Match(code, "\bselect\s+(distinct\s+)?top\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
            If Not m.Success Then Exit Do
            Dim depth = 0, endAt = code.Length
            For i = m.Index + m.Length To code.Length - 1
                Dim ch = code(i)
                If ch = "("c Then
                    depth += 1
                ElseIf ch = ")"c OrElse (ch = ";"c AndAlso depth = 0) Then
                    If depth = 0 Then endAt = i : Exit For
                    depth -= 1
                End If
            Next
            code = code.Substring(0, m.Index) & "SELECT " & m.Groups(1).Value & code.Substring(m.Index + m.Length, endAt - m.Index - m.Length) &
                " LIMIT " & m.Groups(2).Value & code.Substring(endAt)
        Loop
        Return code
    End Function

    Function PgType(t As String) As String
        t = Regex.Replace(t, "\s+", "")
        Select Case True
            Case Regex.IsMatch(t, "^n?(var)?char(\(max\))?$") : Return "text"
            Case t.StartsWith("nvarchar") : Return t.Substring(1)
            Case t.StartsWith("nchar") : Return t.Substring(1)
            Case Regex.IsMatch(t, "^(small)?datetime2?$") : Return "timestamp"
            Case t = "int" : Return "integer"
            Case t = "tinyint" : Return "smallint"
            Case t = "float" : Return "double precision"
            Case t = "bit" : Return "boolean"
            Case t = "money" : Return "numeric(19,4)"
            Case t = "uniqueidentifier" : Return "uuid"
            Case Else : Return t
        End Select
    End Function

    ' Splits "a, f(b, c), d" at its top-level commas; with an opening parenthesis index, up to the matching one.
    Function SplitArgs(code As String, Optional openAt As Integer = -1, Optional ByRef closeAt As Integer = 0) As List(Of String)
        Dim res As New List(Of String), depth = 0, start = openAt + 1
        For i = start To code.Length - 1
            Dim ch = code(i)
            If ch = "("c Then
                depth += 1
            ElseIf ch = ")"c AndAlso depth = 0 AndAlso openAt >= 0 Then
                res.Add(code.Substring(start, i - start)) : closeAt = i : Return res
            ElseIf ch = ")"c Then
                depth -= 1
            ElseIf ch = ","c AndAlso depth = 0 Then
                res.Add(code.Substring(start, i - start)) : start = i + 1
            End If
        Next
        res.Add(code.Substring(start))
        closeAt = code.Length - 1
        Return res
    End Function

    Function ToParameter(v As Object) As NpgsqlParameter
        If v Is Nothing OrElse IsDBNull(v) OrElse TypeOf v Is String Then
            Return New NpgsqlParameter With {.Value = If(v, DBNull.Value), .NpgsqlDbType = NpgsqlDbType.Unknown}
        End If
        If TypeOf v Is Byte Then v = CShort(v)
        Return New NpgsqlParameter With {.Value = v}
    End Function

    ' ---- stored procedures ----

    Const Lookup As String = "SELECT n.nspname, p.proname, p.proretset, format_type(p.prorettype, NULL),
 coalesce(p.proargnames, '{}'), coalesce(p.proargmodes::text[], '{}'),
 array(SELECT format_type(t, NULL) FROM unnest(coalesce(p.proallargtypes, p.proargtypes::oid[])) WITH ORDINALITY u(t, i) ORDER BY i)
 FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
 WHERE lower(p.proname) = $1 AND n.nspname NOT IN ('pg_catalog', 'information_schema') AND p.prokind = 'f'
 ORDER BY n.nspname = 'public' DESC LIMIT 1"
    Const Stat As String = "SELECT coalesce(sum(n_tup_ins + n_tup_upd + n_tup_del), 0)::bigint FROM pg_stat_xact_user_tables"

    ' Runs procedure X as the PostgreSQL function lower(X): arguments by name, OUT arguments back, refcursors as result sets.
    Function CallProc(s As Session, proc As String, args As List(Of CallArg)) As CallResult
        Dim fname = Regex.Replace(proc, "[\[\]""]", "").Trim()
        fname = Regex.Replace(fname, "^.*\.", "").ToLowerInvariant()
        Dim schema As String, pname As String, retset As Boolean, rettype As String, names As String(), modes As String(), types As String()
        Using cmd As New NpgsqlCommand(Lookup, s.Pg)
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = fname})
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Throw New Exception("Could not find stored procedure '" & proc & "'.")
                schema = r.GetString(0) : pname = r.GetString(1) : retset = r.GetBoolean(2) : rettype = r.GetString(3)
                names = r.GetFieldValue(Of String())(4) : modes = r.GetFieldValue(Of String())(5) : types = r.GetFieldValue(Of String())(6)
            End Using
        End Using
        If modes.Length = 0 Then modes = Enumerable.Repeat("i", types.Length).ToArray()
        If names.Length = 0 Then names = Enumerable.Repeat("", types.Length).ToArray()
        Dim inArgs = Enumerable.Range(0, types.Length).Where(Function(i) modes(i) = "i" OrElse modes(i) = "b" OrElse modes(i) = "v").ToList()
        Dim outArgs = Enumerable.Range(0, types.Length).Where(Function(i) modes(i) = "o" OrElse modes(i) = "b").ToList()
        Dim parts As New List(Of String), pars As New List(Of NpgsqlParameter), positional = 0
        For Each a In args
            Dim k As Integer
            If a.Name Is Nothing Then
                If positional >= inArgs.Count Then Throw New Exception("Procedure or function " & proc & " has too many arguments specified.")
                k = inArgs(positional) : positional += 1
            Else
                Dim idx = inArgs.FindIndex(Function(i) names(i).Equals(a.Name, StringComparison.OrdinalIgnoreCase))
                If idx < 0 AndAlso outArgs.Any(Function(i) names(i).Equals(a.Name, StringComparison.OrdinalIgnoreCase)) Then Continue For
                If idx < 0 Then Throw New Exception("Procedure or function " & proc & " has no parameter named @" & a.Name & ".")
                k = inArgs(idx)
            End If
            Dim v = ToPgText(a.Value, types(k))
            pars.Add(New NpgsqlParameter With {.Value = v, .NpgsqlDbType = If(TypeOf v Is Byte(), NpgsqlDbType.Bytea, NpgsqlDbType.Text)})
            parts.Add(If(a.Name Is Nothing, "", """" & names(k) & """ => ") & "$" & pars.Count & "::" & types(k))
        Next
        Dim sql = "SELECT " & If(rettype = "void", "NULL", "*") & " FROM """ & schema & """.""" & pname & """(" & String.Join(", ", parts) & ")"
        Dim before = CLng(Scalar(s, Stat))
        Dim result As New CallResult
        Dim rs As ResultSet
        Using cmd As New NpgsqlCommand(sql, s.Pg)
            cmd.Parameters.AddRange(pars.ToArray())
            Using r = cmd.ExecuteReader()
                rs = ReadAll(r)
            End Using
        End Using
        If retset Then
            Emit(s.W, rs, &HFF)
        ElseIf rs.Rows.Count > 0 Then
            Dim row = rs.Rows(0)
            Dim cursors As New List(Of String)
            If outArgs.Count > 0 Then
                For i = 0 To rs.Names.Count - 1
                    result.Outs(rs.Names(i)) = row(i)
                Next
                For Each k In outArgs
                    If types(k) = "refcursor" AndAlso result.Outs.ContainsKey(names(k)) AndAlso Not IsDBNull(result.Outs(names(k))) Then cursors.Add(CStr(result.Outs(names(k))))
                Next
                ' Unless the function has an OUT argument named return_value, Status stays 0,
                ' where SQL Server returns the value of the procedure's RETURN statement.
                If result.Outs.ContainsKey("return_value") AndAlso Not IsDBNull(result.Outs("return_value")) Then result.Status = CInt(result.Outs("return_value"))
            ElseIf rettype = "refcursor" Then
                If Not IsDBNull(row(0)) Then cursors.Add(CStr(row(0)))
            ElseIf rettype <> "void" Then
                Emit(s.W, rs, &HFF)
            End If
            For Each c In cursors
                Dim q = """" & c.Replace("""", """""") & """"
                Using cmd As New NpgsqlCommand("FETCH ALL FROM " & q, s.Pg)
                    Using r = cmd.ExecuteReader()
                        Emit(s.W, ReadAll(r), &HFF)
                    End Using
                End Using
                s.Exec("CLOSE " & q)
            Next
        End If
        s.W.Done(&HFF, &H11, &HE0, CLng(Scalar(s, Stat)) - before)
        Return result
    End Function

    ' A value as the text PostgreSQL casts to the argument type, with SQL Server's implicit conversions.
    Function ToPgText(v As Object, pgType As String) As Object
        If v Is Nothing OrElse IsDBNull(v) OrElse TypeOf v Is Byte() Then Return If(v, DBNull.Value)
        Dim numeric = Regex.IsMatch(pgType, "^(integer|bigint|smallint|numeric|real|double precision)$")
        Dim whole = Regex.IsMatch(pgType, "^(integer|bigint|smallint)$")
        If TypeOf v Is Boolean Then Return If(pgType = "boolean", If(CBool(v), "true", "false"), If(CBool(v), "1", "0"))
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture)
        If whole AndAlso (TypeOf v Is Decimal OrElse TypeOf v Is Double) Then v = Math.Truncate(CDec(v))
        Dim str = Convert.ToString(v, CultureInfo.InvariantCulture)
        If str.Trim() = "" Then
            If numeric Then Return "0"
            ' A blank string becomes NULL for date and timestamp arguments, where SQL Server
            ' converts it to 1900-01-01 00:00:00.
            If pgType.StartsWith("timestamp") OrElse pgType = "date" Then Return DBNull.Value
        End If
        Return str
    End Function

    Function Scalar(s As Session, text As String) As Object
        Using cmd As New NpgsqlCommand(text, s.Pg)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Function ReadAll(r As NpgsqlDataReader) As ResultSet
        Dim rs As New ResultSet
        For i = 0 To r.FieldCount - 1
            rs.Names.Add(r.GetName(i))
            Dim t As Type
            Try
                t = r.GetFieldType(i)
            Catch
                t = GetType(String)
            End Try
            rs.Types.Add(t)
        Next
        While r.Read()
            Dim vals(r.FieldCount - 1) As Object
            For i = 0 To r.FieldCount - 1
                vals(i) = If(rs.Types(i) Is GetType(String) AndAlso Not r.IsDBNull(i), r.GetFieldValue(Of String)(i), r.GetValue(i))
            Next
            rs.Rows.Add(vals)
        End While
        Return rs
    End Function

    Sub Emit(w As TdsWriter, rs As ResultSet, doneTok As Integer)
        Dim cols As New List(Of Col)
        For i = 0 To rs.Names.Count - 1
            Dim k = i
            cols.Add(TdsWriter.ColFor(If(rs.Names(i) = "?column?", "", rs.Names(i)), rs.Types(i), rs.Rows.Select(Function(x) x(k))))
        Next
        w.ColMeta(cols)
        For Each row In rs.Rows
            w.Row(cols, row)
        Next
        w.Done(doneTok, &H11, &HC1, rs.Rows.Count)
    End Sub
End Module
