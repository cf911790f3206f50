Imports System.Data.SqlClient

' Shared module of the program and the plug-in (which links it from here): messages, SQL helpers,
' date/text conversions and the ERP look-ups the callers need. Each part compiles it into its own root
' namespace, where its callers find it as Wspolne_RALSAZA.

''' <summary>
''' Period kinds of GT_WyborDatyZst. The values are saved in templates (konf_int1): kinds are
''' >= 0 (-3/-2 are taken there for a range list and no period); BrakWyboru means nothing chosen.
''' </summary>
Public Enum enumWyborDatyOkresyZst
    BrakWyboru = -1
    Nieokreslony = 0
    BiezacyDzien = 1
    BiezacyTydzien = 2
    BiezacyMiesiac = 3
    PoprzedniMiesiac = 4
    BiezacyKwartal = 5
    BiezacyRok = 6
    Ostatnie7Dni = 7
    Ostatnie30Dni = 8
    Ostatnie60Dni = 9
    DowolnyMiesiac = 10
    DowolnyRok = 11
    DowolnyOkres = 12
    PrzedzialDat = 13
End Enum

Public Module Wspolne_RALSAZA

    ''' <summary>One grid column: a fixed one or a custom field (negative IDPola). TypPola is the
    ''' signed width: > 0 shown, &lt; 0 hidden.</summary>
    Public Class PolaWlasne
        Public IDPola As Integer
        Public NazwaPola As String
        Public PoleSQL As String
        Public TypPola As Integer
        Public SlownikSelect As String

        Public Sub New(IDPola As Integer, NazwaPola As String, PoleSQL As String, TypPola As Integer, SlownikSelect As String, Dostepne As Boolean)
            Me.IDPola = IDPola
            Me.NazwaPola = NazwaPola
            Me.PoleSQL = PoleSQL
            Me.TypPola = TypPola
            Me.SlownikSelect = SlownikSelect
        End Sub
    End Class

    ''' <summary>Connection and logged-in user of the stand-alone program.</summary>
    Public Structure StructBazaSQL_NonCOM
        Public SqlConn As SqlConnection
        Public SqlSrv As String
        Public SqlBaza As String
        Public SqlLogin As String
        Public SqlHaslo As String
        Public WinAuth As Boolean
        Public GTUserId As Integer
        Public GTUserNazwiskoImie As String
        Public GTUserHaslo As String
        Public GTMagazynId As Integer
        Public GTKasaId As Integer
        Public GTNazwaPodmiotu As String
        Public GTPodmiotIdx As Integer
        Public GTWersja As Integer
    End Structure

    Public Enum Daty2StrEnum
        Dt2StrPolska
        Dt2StrSQL
        Dt2StrSQLCast
    End Enum

    Public Enum Str2DateEnum
        BrakWyboru
        yyyymmdd
    End Enum

    Public Enum PolaWlasneTypEnum
        StandardoweKontrahenci
        StandardoweTowary
        Tekst
        Data
        Liczba
        Kwota
    End Enum

    Public Enum pdSesjaApplicationId
        Subiekt = 1
    End Enum

    Private ReadOnly KluczPass As Integer() = {&H3A, &H71, &H1C, &H55, &HF, &H62, &H27}

    '------------------------------------------------------------------ komunikaty

    ''' <summary>Error box; with ex its message is added. Okno = owner window, Tytul = caption.</summary>
    Public Sub blad(Tekst As String, Optional ex As Exception = Nothing, Optional Okno As Object = Nothing, Optional Tytul As Object = Nothing)
        MessageBox.Show(TryCast(Okno, IWin32Window), Tekst & If(ex Is Nothing, "", NewLine(1) & ex.Message),
                        CStr(If(Tytul, "Błąd")), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub info(Tekst As String)
        MessageBox.Show(Tekst, "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>Short hint under the control for Sekundy seconds.</summary>
    Public Sub TipShowUni(ctl As Control, tip As ToolTip, Tekst As String, Balon As Boolean, Sekundy As Decimal)
        If tip Is Nothing Then tip = New ToolTip
        tip.IsBalloon = Balon
        tip.Show(Tekst, ctl, ctl.Width \ 2, ctl.Height, CInt(Sekundy * 1000))
    End Sub

    Public Sub TipShowUni(ctl As Control, Tekst As String, Balon As Boolean, Sekundy As Decimal)
        TipShowUni(ctl, New ToolTip, Tekst, Balon, Sekundy)
    End Sub

    ''' <summary>Dla okien ustawionych na topmost, przywrócenie im wartości.</summary>
    Public Sub MeTopMost(frm As Form)
        If frm.TopMost Then
            frm.TopMost = False
            frm.TopMost = True
        End If
    End Sub

    ''' <summary>Position of ctl in the client area of its top-level window.</summary>
    Public Function ControlXYRelativeTopMost(ctl As Control) As Point
        Dim p As New Point(0, 0)
        Dim c As Control = ctl
        While c IsNot Nothing AndAlso c IsNot ctl.TopLevelControl
            p.Offset(c.Left, c.Top)
            c = c.Parent
        End While
        Return p
    End Function

    ''' <summary>Visible columns (headers and formatted values) as tab-separated text to the
    ''' clipboard; False on error.</summary>
    Public Function kopiuj_grid_do_schowka(dgv As DataGridView, TylkoZaznaczone As Boolean) As Boolean
        Try
            Dim kolumny As New List(Of DataGridViewColumn)
            For Each k As DataGridViewColumn In dgv.Columns
                If k.Visible Then kolumny.Add(k)
            Next
            kolumny.Sort(Function(a, b) a.DisplayIndex.CompareTo(b.DisplayIndex))
            Dim pola As New List(Of String)
            Dim sb As New System.Text.StringBuilder
            For Each k As DataGridViewColumn In kolumny
                pola.Add(k.HeaderText)
            Next
            sb.Append(String.Join(vbTab, pola)).Append(vbCrLf)
            For Each w As DataGridViewRow In dgv.Rows
                If Not w.IsNewRow AndAlso (Not TylkoZaznaczone OrElse w.Selected) Then
                    pola.Clear()
                    For Each k As DataGridViewColumn In kolumny
                        pola.Add(If(w.Cells(k.Index).FormattedValue, "").ToString)
                    Next
                    sb.Append(String.Join(vbTab, pola)).Append(vbCrLf)
                End If
            Next
            Clipboard.SetText(sb.ToString)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '------------------------------------------------------------------ teksty i daty

    Public Function NewLine(n As Integer) As String
        Return Replace(Space(n), " ", vbCrLf)
    End Function

    ''' <summary>Text for inside an SQL / RowFilter literal: apostrophes doubled.</summary>
    Public Function str2sql(s As String) As String
        Return If(s, "").Replace("'", "''")
    End Function

    ''' <summary>Complete quoted SQL literal; NullGdyPusty gives NULL for empty text.</summary>
    Public Function str2sqlQuot(s As String, NullGdyPusty As Boolean) As String
        If NullGdyPusty AndAlso String.IsNullOrEmpty(s) Then Return "NULL"
        Return "'" & str2sql(s) & "'"
    End Function

    ''' <summary>Polska: yyyy-MM-dd; SQL: 'yyyyMMdd'; SQLCast: CAST('yyyyMMdd' AS DATETIME).</summary>
    Public Function dt2str(d As Date, fmt As Daty2StrEnum) As String
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Select Case fmt
            Case Daty2StrEnum.Dt2StrSQL
                Return "'" & d.ToString("yyyyMMdd", inv) & "'"
            Case Daty2StrEnum.Dt2StrSQLCast
                Return "CAST('" & d.ToString("yyyyMMdd", inv) & "' AS DATETIME)"
            Case Else
                Return d.ToString("yyyy-MM-dd", inv)
        End Select
    End Function

    ''' <summary>Reads a date written by dt2str(.., Dt2StrPolska); Date.MinValue when unreadable.</summary>
    Public Function Str2Date(s As String, fmt As Str2DateEnum) As Date
        Dim d As Date
        If Not Date.TryParseExact(s, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Date.TryParse(s, d)
        Return d
    End Function

    ''' <summary>Date as 10 characters yyyy-MM-dd.</summary>
    Public Function Str2Date(d As Date, fmt As Str2DateEnum) As String
        Return d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reversible scrambling: 4 hex digits per character, so the result never holds the
    ''' Chr(253)/Chr(254) separators.</summary>
    Public Function PassCode(s As String) As String
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 0 To If(s, "").Length - 1
            sb.Append((AscW(s(i)) Xor KluczPass(i Mod KluczPass.Length)).ToString("X4"))
        Next
        Return sb.ToString
    End Function

    ''' <summary>Inverse of PassCode; "" for text that PassCode cannot have made.</summary>
    Public Function PassDeCode(s As String) As String
        Dim sb As New System.Text.StringBuilder
        If s Is Nothing OrElse s.Length Mod 4 <> 0 Then Return ""
        Try
            For i As Integer = 0 To s.Length \ 4 - 1
                sb.Append(ChrW(Convert.ToInt32(s.Substring(i * 4, 4), 16) Xor KluczPass(i Mod KluczPass.Length)))
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return sb.ToString
    End Function

    ''' <summary>n hex digits per character (its ANSI code, Asc).</summary>
    Public Function Str2Hex(s As String, n As Integer) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In If(s, "")
            sb.Append(Hex(Asc(c)).PadLeft(n, "0"c))
        Next
        Return sb.ToString
    End Function

    ''' <summary>Inverse of Str2Hex(s, n).</summary>
    Public Function Hex2Str(s As String, n As Integer) As String
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 0 To If(s, "").Length - n Step n
            sb.Append(Chr(Convert.ToInt32(s.Substring(i, n), 16)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>Text of the child element Nazwa of node, or "".</summary>
    Public Function FindDataXml(node As System.Xml.XmlNode, Nazwa As String) As String
        Dim el As System.Xml.XmlElement = If(node Is Nothing, Nothing, node.Item(Nazwa))
        Return If(el Is Nothing, "", el.InnerText)
    End Function

    '------------------------------------------------------------------ SQL

    ''' <summary>Replaces dt's rows with the query result. ObslugaBledow = True: an error is shown
    ''' (when BladTekst is given) and False returned; False: the exception goes to the caller.</summary>
    Public Function sql_Select(conn As SqlConnection, ObslugaBledow As Boolean, ByRef dt As DataTable, sql As String, BladTekst As String,
                               trans As SqlTransaction, Timeout As Integer, params As SqlParameter()) As Boolean
        Try
            If dt Is Nothing Then dt = New DataTable
            Using cmd As New SqlCommand(sql, conn, trans)
                cmd.CommandTimeout = Timeout
                If params IsNot Nothing Then cmd.Parameters.AddRange(params)
                dt.Clear()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                cmd.Parameters.Clear()
            End Using
            Return True
        Catch ex As Exception When ObslugaBledow
            If Not String.IsNullOrEmpty(BladTekst) Then blad(BladTekst, ex)
            Return False
        End Try
    End Function

    ''' <summary>Column Pole of the first row into Wartosc; a missing row or NULL leaves it as it was.</summary>
    Public Function sql_Select_Value(conn As SqlConnection, ObslugaBledow As Boolean, ByRef Wartosc As Object, sql As String, Pole As String, BladTekst As String,
                                     trans As SqlTransaction, Timeout As Integer, params As SqlParameter()) As Boolean
        Dim dt As New DataTable
        If Not sql_Select(conn, ObslugaBledow, dt, sql, BladTekst, trans, Timeout, params) Then Return False
        If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)(Pole)) Then Wartosc = dt.Rows(0)(Pole)
        Return True
    End Function

    Public Function sql_Exec(conn As SqlConnection, ObslugaBledow As Boolean, sql As String, BladTekst As String,
                             trans As SqlTransaction, params As SqlParameter(), Timeout As Integer) As Boolean
        Return sql_Exec(conn, ObslugaBledow, New String() {sql}, BladTekst, trans, params, Timeout)
    End Function

    ''' <summary>Runs the statements one by one (same rules as sql_Select).</summary>
    Public Function sql_Exec(conn As SqlConnection, ObslugaBledow As Boolean, sql As String(), BladTekst As String,
                             trans As SqlTransaction, params As SqlParameter(), Timeout As Integer) As Boolean
        Try
            For Each s As String In sql
                If Not String.IsNullOrEmpty(s) Then
                    Using cmd As New SqlCommand(s, conn, trans)
                        cmd.CommandTimeout = Timeout
                        If params IsNot Nothing Then cmd.Parameters.AddRange(params)
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.Clear()
                    End Using
                End If
            Next
            Return True
        Catch ex As Exception When ObslugaBledow
            If Not String.IsNullOrEmpty(BladTekst) Then blad(BladTekst, ex)
            Return False
        End Try
    End Function

    ''' <summary>Reserves Ile ids of Tabela in ins_Ident (ido_Wartosc = last id given) and returns
    ''' the first one; 0 on failure.</summary>
    Public Function tbl_insIdent_max_id(conn As SqlConnection, Tabela As String, Ile As Integer, trans As SqlTransaction) As Integer
        Dim wynik As Object = 0
        If Not sql_Exec(conn, True, "UPDATE dbo.ins_Ident SET ido_Wartosc=ido_Wartosc+@ile WHERE ido_Nazwa=@nazwa", "Błąd pobrania identyfikatora dla " & Tabela,
                        trans, {New SqlParameter("@ile", Ile), New SqlParameter("@nazwa", Tabela)}, 1500) Then Return 0
        If Not sql_Select_Value(conn, True, wynik, "SELECT ido_Wartosc FROM dbo.ins_Ident WHERE ido_Nazwa=@nazwa", "ido_Wartosc", "Błąd pobrania identyfikatora dla " & Tabela,
                                trans, 1500, {New SqlParameter("@nazwa", Tabela)}) Then Return 0
        Return If(CInt(wynik) > 0, CInt(wynik) - Ile + 1, 0)
    End Function

    ''' <summary>Comma-separated column list of Schemat.Tabela ("" on error); Nawiasy puts each in [].</summary>
    Public Function sql_ListaPolDoSQLaDB(conn As SqlConnection, Tabela As String, Baza As String, Schemat As String, trans As SqlTransaction, Nawiasy As Boolean) As String
        Dim dt As New DataTable
        Dim lista As String = ""
        If sql_Select(conn, True, dt, "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA=@schemat AND TABLE_NAME=@tabela ORDER BY ORDINAL_POSITION",
                      "Błąd odczytu listy pól tabeli " & Tabela, trans, 1500, {New SqlParameter("@schemat", Schemat), New SqlParameter("@tabela", Tabela)}) Then
            For Each r As DataRow In dt.Rows
                lista &= If(lista.Length > 0, ",", "") & If(Nawiasy, "[" & r(0).ToString & "]", r(0).ToString)
            Next
        End If
        Return lista
    End Function

    ''' <summary>Opens Baza.SqlConn from its server/login fields and sets the session language.</summary>
    Public Function UstawSQL(ByRef Baza As StructBazaSQL_NonCOM, RegProj As String, frm As Form) As Boolean
        Try
            Dim csb As New SqlConnectionStringBuilder With {.DataSource = Baza.SqlSrv, .InitialCatalog = Baza.SqlBaza, .ConnectTimeout = 0}
            If Baza.WinAuth Then
                csb.IntegratedSecurity = True
            Else
                csb.UserID = Baza.SqlLogin
                csb.Password = Baza.SqlHaslo
            End If
            Baza.SqlConn = New SqlConnection(csb.ConnectionString)
            Baza.SqlConn.Open()
        Catch ex As Exception
            blad("Błąd połączenia z bazą danych", ex, frm, RegProj)
            Return False
        End Try
        Return sql_Exec(Baza.SqlConn, True, "SET LANGUAGE ENGLISH", "Błąd inicjalizacji połączenia SQL", Nothing, Nothing, 1500)
    End Function

    ''' <summary>True when the company's NIP equals Nip (dashes and spaces ignored). PokazBlad shows
    ''' a message on a mismatch or a read error.</summary>
    Public Function SprawdzNip(conn As SqlConnection, Nip As String, PokazBlad As Boolean, trans As SqlTransaction) As Boolean
        Dim nipFirmy As Object = ""
        Dim czysc = Function(t As String) If(t, "").Replace("-", "").Replace(" ", "")
        If Not sql_Select_Value(conn, True, nipFirmy, "SELECT pd_NIP FROM dbo.pd_Podmiot", "pd_NIP", If(PokazBlad, "Błąd odczytu NIP podmiotu", Nothing), trans, 1500, Nothing) Then Return False
        Dim zgodny As Boolean = czysc(Nip).Length > 0 AndAlso czysc(Nip) = czysc(nipFirmy.ToString)
        If Not zgodny AndAlso PokazBlad Then blad("NIP podmiotu jest inny niż " & Nip)
        Return zgodny
    End Function

    ''' <summary>Registers the session of the user in pd_Sesja.</summary>
    Public Function SetInsertGT_pd_Sesja(UserId As Integer, App As pdSesjaApplicationId, conn As SqlConnection) As Boolean
        Return sql_Exec(conn, True, "INSERT INTO dbo.pd_Sesja (ses_IdUzytkownika, ses_IdAplikacji) VALUES (@uzytkownik, @aplikacja)", Nothing, Nothing,
                        {New SqlParameter("@uzytkownik", UserId), New SqlParameter("@aplikacja", CInt(App))}, 1500)
    End Function

    ''' <summary>Custom fields of TypObiektu (-12 contractors, -14 products) of the kinds in Typy:
    ''' IDPola = -pwp_Id, PoleSQL = pw_Dane column, SlownikSelect = Prefiks + column.</summary>
    Public Function ListaPolPolWlasnych(conn As SqlConnection, Rodzaj As PolaWlasneTypEnum, Typy As PolaWlasneTypEnum(), TypObiektu As Integer,
                                        Prefiks As String, trans As SqlTransaction) As List(Of PolaWlasne)
        Dim lista As New List(Of PolaWlasne)
        Dim dt As New DataTable
        If sql_Select(conn, True, dt, "SELECT pwp_Id, pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=@typ ORDER BY pwp_Id",
                      "Błąd odczytu listy pól własnych", trans, 1500, {New SqlParameter("@typ", TypObiektu)}) Then
            For Each r As DataRow In dt.Rows
                Dim pole As String = r("pwp_Pole").ToString
                For Each t As PolaWlasneTypEnum In Typy
                    If pole.StartsWith("pwd_" & t.ToString, StringComparison.OrdinalIgnoreCase) Then
                        lista.Add(New PolaWlasne(-CInt(r("pwp_Id")), r("pwp_Nazwa").ToString, pole, 150, Prefiks & pole, True))
                    End If
                Next
            Next
        End If
        Return lista
    End Function

End Module

