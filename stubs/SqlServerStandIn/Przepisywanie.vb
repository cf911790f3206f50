' Stand-in for Microsoft SQL Server (not the real thing): rewrites the program's T-SQL into PostgreSQL SQL.
' Regex rules over text whose literals are masked (comments dropped), one paren-depth scanner for TOP,
' a few whole-statement templates, @name -> $n for RPC parameters, and the label case map.

''' <summary>One statement of a batch after the rewrite.</summary>
Public Class Polecenie
    Public Sql As String                                  ' PostgreSQL text ("" = answer with a bare DONE)
    Public MapaNazw As Dictionary(Of String, String)      ' lower-case label -> spelling in the T-SQL text
    Public Parametry As New List(Of String)               ' RPC parameter names in the order of $1, $2, ...
End Class

Public Module Przepisywanie

    Private Const IS_ As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private ReadOnly rxMaska As New Regex("--[^\n]*|/\*.*?\*/|(?<!\w)N?'(?:[^']|'')*'", RegexOptions.Singleline)
    Private ReadOnly rxLit As New Regex("\x00(\d+)\x00")
    Private ReadOnly rxUnia As New Regex("\G(UNION|EXCEPT|INTERSECT)\b", RegexOptions.IgnoreCase)

    Private Function R(s As String, wzor As String, zamiana As String) As String
        Return Regex.Replace(s, wzor, zamiana, IS_)
    End Function

    ''' <summary>Splits a batch on top-level ';' and rewrites each statement.</summary>
    ''' <param name="kolumnyBit">regex of the boolean columns (col = 0/1 -> false/true), or Nothing</param>
    ''' <param name="parametry">names (with @, lower case) of the RPC parameters, or Nothing for a plain batch</param>
    Public Function PrzepiszPaczke(tsql As String, kolumnyBit As Regex, parametry As ICollection(Of String)) As List(Of Polecenie)
        Dim lits As New List(Of String)
        Dim s = rxMaska.Replace(tsql, Function(m)
                                          If m.Value.StartsWith("-") OrElse m.Value.StartsWith("/") Then Return " "
                                          Dim t = m.Value
                                          If t(0) = "N"c OrElse t(0) = "n"c Then t = t.Substring(1)
                                          lits.Add(t)
                                          Return ChrW(0) & (lits.Count - 1).ToString() & ChrW(0)
                                      End Function)
        ' if exists (select * from sysobjects where id = object_id('t') and xtype = 'U') drop table t
        s = R(s, "\bif\s+exists\s*\(\s*select\s+\*\s+from\s+(?:dbo\.)?sysobjects\s+where\s+id\s*=\s*object_id\s*\(\s*\x00\d+\x00\s*\)\s*and\s+xtype\s*=\s*\x00\d+\x00\s*\)\s*drop\s+table\s+([\w.\[\]]+)",
              "DROP TABLE IF EXISTS $1;")
        Dim wynik As New List(Of Polecenie)
        For Each czesc In Podziel(s)
            If czesc.Trim() = "" Then Continue For
            Dim p As New Polecenie With {.MapaNazw = MapaNazw(czesc)}
            Dim pg = PrzepiszPolecenie(czesc, lits, kolumnyBit)
            If pg <> "" AndAlso parametry IsNot Nothing Then
                pg = Regex.Replace(pg, "(?<![@\w])@(\w+)", Function(m)
                                                               Dim n = "@" & m.Groups(1).Value.ToLowerInvariant()
                                                               If Not parametry.Contains(n) Then Return m.Value
                                                               If Not p.Parametry.Contains(n) Then p.Parametry.Add(n)
                                                               Return "$" & (p.Parametry.IndexOf(n) + 1).ToString()
                                                           End Function)
            End If
            p.Sql = rxLit.Replace(pg, Function(m) lits(CInt(m.Groups(1).Value)))
            wynik.Add(p)
        Next
        Return wynik
    End Function

    Private Function Podziel(s As String) As List(Of String)
        Dim czesci As New List(Of String)
        Dim glebokosc = 0, poczatek = 0
        For k = 0 To s.Length - 1
            Select Case s(k)
                Case "("c : glebokosc += 1
                Case ")"c : glebokosc -= 1
                Case ";"c
                    If glebokosc = 0 Then czesci.Add(s.Substring(poczatek, k - poczatek)) : poczatek = k + 1
            End Select
        Next
        czesci.Add(s.Substring(poczatek))
        Return czesci
    End Function

    Private Function PrzepiszPolecenie(s As String, lits As List(Of String), kolumnyBit As Regex) As String
        Dim st = s.Trim()
        ' ---- whole-statement rules
        If Regex.IsMatch(st, "^SET\s+(LANGUAGE|DATEFORMAT|DATEFIRST|NOCOUNT|ANSI_\w+|ARITHABORT|QUOTED_IDENTIFIER|CONCAT_NULL_YIELDS_NULL|NUMERIC_ROUNDABORT|XACT_ABORT|NO_BROWSETABLE|FMTONLY|TEXTSIZE|LOCK_TIMEOUT|DEADLOCK_PRIORITY|IMPLICIT_TRANSACTIONS|TRANSACTION\s+ISOLATION)\b", IS_) Then Return ""
        If Regex.IsMatch(st, "^ALTER\s+TABLE\s+[\w.\[\]]+\s+SET\s*\(\s*LOCK_ESCALATION\s*=\s*\w+\s*\)$", IS_) Then Return ""
        ' EXEC sp_rename 'a', 'b' -> ALTER TABLE a RENAME TO b
        st = Regex.Replace(st, "^EXEC(?:UTE)?\s+(?:dbo\.)?sp_rename\s+\x00(\d+)\x00\s*,\s*\x00(\d+)\x00$",
                           Function(m)
                               Dim a = lits(CInt(m.Groups(1).Value)).Trim("'"c).Replace("[", "").Replace("]", "")
                               Dim b = lits(CInt(m.Groups(2).Value)).Trim("'"c).Replace("[", "").Replace("]", "").Split("."c).Last()
                               Return "ALTER TABLE " & a & " RENAME TO " & b
                           End Function, IS_)
        ' EXEC proc @a = v, ... -> SELECT * FROM proc(a => v, ...)
        Dim mo = Regex.Match(st, "^EXEC(?:UTE)?\s+([\w.\[\]]+)\s*(.*)$", IS_)
        If mo.Success AndAlso Not Regex.IsMatch(mo.Groups(1).Value, "^(dbo\.)?sp_", RegexOptions.IgnoreCase) Then
            Dim args = mo.Groups(2).Value.Split(","c).Select(Function(a) a.Trim()).Where(Function(a) a <> "").
                Select(Function(a)
                           Dim am = Regex.Match(a, "^@(\w+)\s*=\s*(.+)$", RegexOptions.Singleline)
                           Return If(am.Success, am.Groups(1).Value & " => " & am.Groups(2).Value.Trim(), a)
                       End Function)
            st = "SELECT * FROM " & mo.Groups(1).Value & "(" & String.Join(", ", args) & ")"
        End If
        ' ---- token rules
        st = R(st, "\bWITH\s*\(\s*NOLOCK\s*\)", " ")
        st = R(st, "\bWITH\s*\(\s*ONLINE\s*=\s*\w+\s*\)", " ")
        st = Regex.Replace(st, "\[([^\]\x00]+)\]", "$1")
        st = R(st, "\bCOLLATE\s+\w+", " ")
        st = R(st, "\bON\s+PRIMARY\b", " ")
        st = R(st, "\b(NON)?CLUSTERED\b", " ")
        st = Regex.Replace(st, "\bsys\.databases\b(\s+(?:AS\s+)?(?!(?:WHERE|ORDER|GROUP|INNER|LEFT|RIGHT|FULL|CROSS|JOIN|ON|UNION|HAVING)\b)\w+)?",
                           Function(m) "(SELECT datname AS name FROM pg_catalog.pg_database WHERE NOT datistemplate AND datname <> 'postgres')" &
                                       If(m.Groups(1).Success, m.Groups(1).Value, " AS databases"), IS_)
        st = R(st, "@@SPID\b", "pg_backend_pid()")
        st = R(st, "\bn?varchar\s*\(\s*MAX\s*\)", "text")
        st = R(st, "\bvarbinary\s*\(\s*(MAX|\d+)\s*\)", "bytea")
        st = R(st, "\bnvarchar\b", "varchar")
        st = R(st, "\b(small)?datetime2?\b", "timestamp")
        st = R(st, "\bmoney\b", "numeric(19,4)")
        st = R(st, "\bimage\b", "bytea")
        st = R(st, "\bbit\b", "boolean")
        st = R(st, "\bISNULL\s*\(", "COALESCE(")
        st = R(st, "(?<!\bAS\s+)\bCHAR\s*\(", "CHR(")
        st = R(st, "\bDATEADD\s*\(\s*(DD|DAY|D)\s*,", "DATEADD('dd',")
        ' STUFF((SELECT x FROM y FOR XML PATH('')),1,1,'') -> SUBSTR((SELECT STRING_AGG(x,'') FROM y),2)
        st = R(st, "\bSTUFF\s*\(\s*\(\s*SELECT\s+(.*?)\s+FROM\s+(.*?)\s+FOR\s+XML\s+PATH\s*\(\s*\x00\d+\x00\s*\)\s*\)\s*,\s*1\s*,\s*1\s*,\s*\x00\d+\x00\s*\)",
               "SUBSTR((SELECT STRING_AGG($1, '') FROM $2), 2)")
        ' CAST('' as varchar) as pwd_Data/Liczba/Kwota.. (UNION with typed columns) -> NULL
        st = Regex.Replace(st, "CAST\s*\(\s*\x00(\d+)\x00\s+as\s+varchar\s*\)(\s+as\s+pwd_(?:Data|Liczba|Kwota)\w*)",
                           Function(m) If(lits(CInt(m.Groups(1).Value)) = "''", "NULL" & m.Groups(2).Value, m.Value), IS_)
        If kolumnyBit IsNot Nothing Then
            st = kolumnyBit.Replace(st, Function(m) m.Groups(1).Value & " " & m.Groups(2).Value & " " & If(m.Groups(3).Value = "1", "true", "false"))
        End If
        Return TopNaLimit(st)
    End Function

    ''' <summary>Regex for "[alias.]col (=|&lt;&gt;|!=) 0|1" over the given boolean columns.</summary>
    Public Function RegexKolumnBit(kolumny As IEnumerable(Of String)) As Regex
        Dim lista = kolumny.OrderByDescending(Function(k) k.Length).Select(Function(k) Regex.Escape(k)).ToList()
        If lista.Count = 0 Then Return Nothing
        Return New Regex("\b((?:\w+\.)?(?:" & String.Join("|", lista) & "))\s*(=|<>|!=)\s*([01])\b", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Every "SELECT [DISTINCT] TOP n" -> drop TOP n, append LIMIT n where that SELECT's level ends.</summary>
    Private Function TopNaLimit(s As String) As String
        Do
            Dim ms = Regex.Matches(s, "\bSELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s+", IS_)
            If ms.Count = 0 Then Return s
            Dim m = ms(ms.Count - 1)                                ' the last one first: inner or later selects
            Dim reszta = s.Substring(m.Index + m.Length)
            Dim glebokosc = 0, koniec = reszta.Length, unia = False
            For k = 0 To reszta.Length - 1
                Dim c = reszta(k)
                If c = "("c Then
                    glebokosc += 1
                ElseIf c = ")"c Then
                    If glebokosc = 0 Then koniec = k : Exit For
                    glebokosc -= 1
                ElseIf glebokosc = 0 AndAlso (k = 0 OrElse Not Char.IsLetterOrDigit(reszta(k - 1))) AndAlso rxUnia.IsMatch(reszta, k) Then
                    koniec = k : unia = True : Exit For
                End If
            Next
            Dim n = m.Groups(2).Value
            s = s.Substring(0, m.Index) & If(unia, "(", "") & "SELECT " & m.Groups(1).Value & reszta.Substring(0, koniec).TrimEnd() &
                " LIMIT " & n & If(unia, ") ", " ") & reszta.Substring(koniec)
        Loop
    End Function

    ''' <summary>lower-case name -> spelling in the T-SQL text (an alias after AS wins).</summary>
    Private Function MapaNazw(tsql As String) As Dictionary(Of String, String)
        Dim m As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each x As Match In Regex.Matches(tsql, "\b[\p{L}_]\w*")
            If Not m.ContainsKey(x.Value) Then m(x.Value) = x.Value
        Next
        For Each x As Match In Regex.Matches(tsql, "\bAS\s+\[?([\p{L}_]\w*)", RegexOptions.IgnoreCase)
            m(x.Groups(1).Value) = x.Groups(1).Value
        Next
        Return m
    End Function

End Module
