' Stand-in for Microsoft SQL Server (not the real thing): one client connection of the TDS front —
' PRELOGIN, LOGIN7, SQL batches, RPC sp_executesql and transaction requests, run on PostgreSQL through Npgsql.
Imports System.Net.Sockets
Imports System.Threading
Imports NpgsqlTypes

Public Class Sesja
    Private ReadOnly klient As TcpClient
    Private ReadOnly kanal As KanalTds
    Private pg As NpgsqlConnection
    Private kolumnyBit As Regex
    Private transakcja As Long                ' descriptor of the open transaction, 0 = none
    Private Shared licznikTransakcji As Long

    Public Sub New(k As TcpClient)
        klient = k
        kanal = New KanalTds(k.GetStream())
    End Sub

    Public Sub Obsluz()
        Try
            Do
                Dim typ As Byte, status As Byte
                Dim dane = kanal.Czytaj(typ, status)
                If dane Is Nothing Then Exit Do
                ' RESETCONNECTION of a pooled connection: drop what the previous user left open
                If (status And &H18) <> 0 AndAlso transakcja <> 0 Then Wykonaj("ROLLBACK") : transakcja = 0
                Dim o As New OdpowiedzTds()
                Select Case typ
                    Case &H12 : Prelogin(o)
                    Case &H10
                        If Not Login(dane, o) Then kanal.Wyslij(4, o.Tablica()) : Exit Do
                    Case 1
                        Dim c As New CzytnikTds(dane)
                        c.PominNaglowki()
                        WykonajPaczke(Encoding.Unicode.GetString(dane, c.Poz, dane.Length - c.Poz), Nothing, o, False)
                    Case 3 : Rpc(dane, o)
                    Case 14 : ZadanieTransakcji(dane, o)
                    Case 6 : o.Done(&HFD, OdpowiedzTds.DONE_ATTN, 0)
                    Case Else : Exit Do
                End Select
                kanal.Wyslij(4, o.Tablica())
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.WriteLine("sesja: " & ex.ToString())
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            klient.Close()
        End Try
    End Sub

    Private Sub Prelogin(o As OdpowiedzTds)
        ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS off
        Dim opcje = {(0, 6), (1, 1), (2, 1), (3, 0), (4, 1)}
        Dim pozycja = opcje.Length * 5 + 1
        For Each op In opcje
            o.Bajt(op.Item1) : o.Bajt(pozycja >> 8) : o.Bajt(pozycja And 255) : o.Bajt(0) : o.Bajt(op.Item2)
            pozycja += op.Item2
        Next
        o.Bajt(&HFF)
        ' The version is fixed and encryption is refused, so the login packet and its password
        ' arrive unencrypted, whereas SQL Server supports TLS encryption at this step.
        o.Bajty({12, 0, 7, &HD0, 0, 0}) : o.Bajt(2) : o.Bajt(0) : o.Bajt(0)
    End Sub

    Private Function Login(dane As Byte(), o As OdpowiedzTds) As Boolean
        Dim c As New CzytnikTds(dane)
        c.Poz = 8
        Dim rozmiar = c.I32()
        Dim Pole = Function(nr As Integer) As String
                       c.Poz = 36 + 4 * nr
                       Dim od = c.U16(), dl = c.U16()
                       c.Poz = od
                       Return c.Tekst(dl)
                   End Function
        Dim uzytkownik = Pole(1), baza = Pole(8)
        c.Poz = 44
        Dim odH = c.U16(), dlH = c.U16()
        c.Poz = odH
        Dim bajty = c.Bajty(2 * dlH)
        For i = 0 To bajty.Length - 1
            Dim b = bajty(i) Xor &HA5
            bajty(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim haslo = Encoding.Unicode.GetString(bajty)
        If baza = "" Then baza = "master"
        Dim cs As New NpgsqlConnectionStringBuilder With {
            .Host = Ustawienie("STANDIN_PG_HOST", "127.0.0.1"), .Port = CInt(Ustawienie("STANDIN_PG_PORT", "5432")),
            .Username = uzytkownik, .Password = haslo, .SearchPath = "dbo, public", .CommandTimeout = 0,
            .ApplicationName = "SqlServerStandIn",
            .Database = If(baza.Equals("master", StringComparison.OrdinalIgnoreCase), "postgres", baza)}
        Try
            pg = New NpgsqlConnection(cs.ConnectionString)
            pg.Open()
            CzytajKolumnyBit()
        Catch ex As Exception
            Console.WriteLine("login " & uzytkownik & "/" & baza & ": " & ex.Message)
            ' The PostgreSQL reason is appended to the message, unlike SQL Server, which tells the
            ' client only that the login failed.
            o.Blad(18456, 14, "Login failed for user '" & uzytkownik & "'. " & ex.Message)
            o.Done(&HFD, OdpowiedzTds.DONE_ERROR, 0)
            Return False
        End Try
        If rozmiar < 512 OrElse rozmiar > 32767 Then rozmiar = 4096
        o.ZmianaTekst(1, baza, "master")
        o.ZmianaBajty(7, OdpowiedzTds.Kolacja, {})
        o.ZmianaTekst(2, "us_english", "")
        o.LoginAck()
        o.ZmianaTekst(4, rozmiar.ToString(), "4096")
        o.Done(&HFD, 0, 0)
        kanal.RozmiarPakietu = rozmiar
        Return True
    End Function

    Private Sub CzytajKolumnyBit()
        Dim kolumny As New List(Of String)
        Using cmd As New NpgsqlCommand("SELECT DISTINCT column_name::text FROM information_schema.columns WHERE data_type = 'boolean' " &
                                       "AND table_schema NOT IN ('pg_catalog', 'information_schema')", pg)
            Using r = cmd.ExecuteReader()
                While r.Read() : kolumny.Add(r.GetString(0)) : End While
            End Using
        End Using
        kolumnyBit = RegexKolumnBit(kolumny)
    End Sub

    Private Sub Rpc(dane As Byte(), o As OdpowiedzTds)
        Dim c As New CzytnikTds(dane)
        c.PominNaglowki()
        Dim dl = c.U16()
        Dim nazwa = If(dl = &HFFFF, If(c.U16() = 10, "sp_executesql", "?"), c.Tekst(dl))
        c.U16()
        Dim tekst As Object = Nothing
        Dim parametry As New Dictionary(Of String, Object)
        Dim nr = 0
        Try
            While c.Poz < dane.Length AndAlso dane(c.Poz) <> &H80 AndAlso dane(c.Poz) <> &HFF
                Dim nazwaP = c.Tekst(c.Bajt()).ToLowerInvariant()
                c.Bajt()
                Dim v = c.Wartosc()
                If nr = 0 Then
                    tekst = v                                                     ' @stmt
                ElseIf nr > 1 OrElse (nazwaP <> "" AndAlso nazwaP <> "@params") Then
                    parametry(nazwaP) = v
                End If
                nr += 1
            End While
        Catch ex As NotSupportedException
            ' A parameter type that CzytnikTds.Wartosc does not read surfaces as error 2812 naming
            ' that type, where SQL Server accepts further types such as xml or sql_variant.
            nazwa = ex.Message
        End Try
        If Not nazwa.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse tekst Is Nothing Then
            ' Only sp_executesql runs here; SQL Server also runs other procedures, by name or by
            ' ID such as sp_prepare, and its 2812 text reads Could not find stored procedure.
            o.Blad(2812, 16, "Could not run procedure '" & nazwa & "'.")
            o.Done(&HFE, OdpowiedzTds.DONE_ERROR, 0)
            Return
        End If
        If WykonajPaczke(tekst.ToString(), parametry, o, True) Then
            o.Bajt(&H79) : o.I32(0)
            o.Done(&HFE, 0, 0)
        Else
            o.Done(&HFE, OdpowiedzTds.DONE_ERROR, 0)
        End If
    End Sub

    Private Sub ZadanieTransakcji(dane As Byte(), o As OdpowiedzTds)
        Dim c As New CzytnikTds(dane)
        c.PominNaglowki()
        Dim rodzaj = c.U16()
        Try
            Select Case rodzaj
                Case 5                                                        ' TM_BEGIN_XACT
                    ' The isolation level and name sent with the request are not read, unlike SQL
                    ' Server, which applies the level.
                    Rozpocznij(o)
                Case 7, 8                                                     ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                    c.Tekst(c.Bajt())
                    Dim flagi = If(c.Poz < dane.Length, c.Bajt(), 0)
                    If transakcja <> 0 Then
                        Wykonaj(If(rodzaj = 7, "COMMIT", "ROLLBACK"))
                        o.ZmianaBajty(If(rodzaj = 7, 9, 10), {}, BitConverter.GetBytes(transakcja))
                        transakcja = 0
                    End If
                    If (flagi And 1) <> 0 Then Rozpocznij(o)
                Case Else
                    ' Requests other than begin, commit and rollback, such as saving a
                    ' transaction, get an error here, while SQL Server supports them.
                    Throw New NotSupportedException("Transaction manager request " & rodzaj & " is not supported.")
            End Select
            o.Done(&HFD, 0, 0)
        Catch ex As Exception
            o.Blad(50000, 16, ex.Message)
            o.Done(&HFD, OdpowiedzTds.DONE_ERROR, 0)
        End Try
    End Sub

    Private Sub Rozpocznij(o As OdpowiedzTds)
        Wykonaj("BEGIN")
        transakcja = Interlocked.Increment(licznikTransakcji)
        o.ZmianaBajty(8, BitConverter.GetBytes(transakcja), {})
    End Sub

    Private Sub Wykonaj(sql As String)
        Using cmd As New NpgsqlCommand(sql, pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs the statements of a batch (or of sp_executesql when wProcedurze); False after an error.</summary>
    Private Function WykonajPaczke(tsql As String, parametry As Dictionary(Of String, Object), o As OdpowiedzTds, wProcedurze As Boolean) As Boolean
        Dim token = If(wProcedurze, &HFF, &HFD)
        Dim polecenia As List(Of Polecenie) = Nothing
        Try
            polecenia = PrzepiszPaczke(tsql, kolumnyBit, If(parametry Is Nothing, Nothing, parametry.Keys))
            If polecenia.Count = 0 Then o.Done(token, If(wProcedurze, OdpowiedzTds.DONE_MORE, 0), 0)
            For i = 0 To polecenia.Count - 1
                Dim wiecej = If(wProcedurze OrElse i < polecenia.Count - 1, OdpowiedzTds.DONE_MORE, 0)
                WykonajPolecenie(polecenia(i), parametry, o, token, wiecej)
            Next
            Return True
        Catch ex As Exception
            Dim tresc = If(TypeOf ex Is PostgresException, DirectCast(ex, PostgresException).MessageText, ex.Message)
            Console.WriteLine("blad: " & tresc & vbLf & "  T-SQL: " & tsql & vbLf & "  PG: " &
                              If(polecenia Is Nothing, "", String.Join(" ;; ", polecenia.Select(Function(p) p.Sql))))
            ' Every failure is reported as error 50000, severity 16, with the PostgreSQL text, in
            ' place of the SQL Server error number for that case.
            o.Blad(50000, 16, tresc)
            o.Done(token, OdpowiedzTds.DONE_ERROR Or If(wProcedurze, OdpowiedzTds.DONE_MORE, 0), 0)
            Return False
        End Try
    End Function

    Private Sub WykonajPolecenie(p As Polecenie, parametry As Dictionary(Of String, Object), o As OdpowiedzTds, token As Integer, wiecej As Integer)
        If p.Sql.Trim() = "" Then o.Done(token, wiecej, 0) : Return
        Dim kolumny As List(Of Kolumna) = Nothing
        Dim wiersze As New List(Of Object())
        Dim zmienione As Integer
        Dim punkt = transakcja <> 0
        If punkt Then Wykonaj("SAVEPOINT standin")
        Try
            Using cmd As New NpgsqlCommand(p.Sql, pg)
                For Each n In p.Parametry
                    Dim v = parametry(n)
                    Dim par As New NpgsqlParameter With {.Value = v}
                    If TypeOf v Is DBNull OrElse TypeOf v Is String Then par.NpgsqlDbType = NpgsqlDbType.Unknown
                    cmd.Parameters.Add(par)
                Next
                Using r = cmd.ExecuteReader()
                    If r.FieldCount > 0 Then
                        While r.Read()
                            Dim w(r.FieldCount - 1) As Object
                            For i = 0 To r.FieldCount - 1
                                w(i) = r.GetValue(i)
                                If TypeOf w(i) Is DateOnly Then w(i) = DirectCast(w(i), DateOnly).ToDateTime(TimeOnly.MinValue)
                            Next
                            wiersze.Add(w)
                        End While
                        kolumny = OpiszKolumny(r, wiersze, p.MapaNazw)
                    End If
                    r.Close()
                    zmienione = r.RecordsAffected
                End Using
            End Using
        Catch
            If punkt Then Wykonaj("ROLLBACK TO SAVEPOINT standin")
            Throw
        End Try
        If punkt Then Wykonaj("RELEASE SAVEPOINT standin")
        If Regex.IsMatch(p.Sql, "^\s*(CREATE|ALTER|DROP)\s+TABLE\b", RegexOptions.IgnoreCase) Then CzytajKolumnyBit()
        If kolumny IsNot Nothing Then
            o.Metadane(kolumny)
            For Each w In wiersze : o.Wiersz(kolumny, w) : Next
            o.Done(token, wiecej Or OdpowiedzTds.DONE_COUNT, wiersze.Count)
        ElseIf zmienione >= 0 Then
            o.Done(token, wiecej Or OdpowiedzTds.DONE_COUNT, zmienione)
        Else
            o.Done(token, wiecej, 0)
        End If
    End Sub

    ''' <summary>TDS column types for a PostgreSQL result.</summary>
    Private Function OpiszKolumny(r As NpgsqlDataReader, wiersze As List(Of Object()), mapa As Dictionary(Of String, String)) As List(Of Kolumna)
        Dim lista As New List(Of Kolumna)
        For i = 0 To r.FieldCount - 1
            Dim nazwa = r.GetName(i)
            If nazwa = "?column?" Then nazwa = ""
            Dim pisownia As String = Nothing
            If mapa.TryGetValue(nazwa, pisownia) Then nazwa = pisownia
            Dim k As New Kolumna With {.Nazwa = nazwa, .Typ = &HE7, .Dlugosc = &HFFFF}
            Dim nazwaTypu = r.GetDataTypeName(i)
            Dim typmod = Regex.Match(nazwaTypu, "\((\d+)(?:,(\d+))?\)")
            Dim t = r.GetFieldType(i)
            If t Is GetType(Short) Then
                k.Typ = &H26 : k.Dlugosc = 2
            ElseIf t Is GetType(Integer) Then
                k.Typ = &H26 : k.Dlugosc = 4
            ElseIf t Is GetType(Long) Then
                k.Typ = &H26 : k.Dlugosc = 8
            ElseIf t Is GetType(Boolean) Then
                k.Typ = &H68 : k.Dlugosc = 1
            ElseIf t Is GetType(Double) Then
                k.Typ = &H6D : k.Dlugosc = 8
            ElseIf t Is GetType(Single) Then
                k.Typ = &H6D : k.Dlugosc = 4
            ElseIf t Is GetType(DateTime) OrElse t Is GetType(DateOnly) Then
                ' PostgreSQL date values also go out as DATETIMN here, while SQL Server sends date
                ' columns as DATEN.
                k.Typ = &H6F : k.Dlugosc = 8
            ElseIf t Is GetType(Byte()) Then
                k.Typ = &HA5
            ElseIf t Is GetType(Decimal) Then
                k.Typ = &H6A : k.Precyzja = 38
                If typmod.Success AndAlso typmod.Groups(2).Success Then
                    k.Precyzja = CByte(typmod.Groups(1).Value) : k.Skala = CByte(typmod.Groups(2).Value)
                Else
                    Dim indeks = i
                    k.Skala = CByte(wiersze.Select(Function(w) If(TypeOf w(indeks) Is Decimal, (Decimal.GetBits(CDec(w(indeks)))(3) >> 16) And 255, 0)).
                                    DefaultIfEmpty(0).Max())
                End If
            ElseIf t Is GetType(String) AndAlso typmod.Success AndAlso CInt(typmod.Groups(1).Value) <= 4000 Then
                k.Dlugosc = 2 * CInt(typmod.Groups(1).Value)
            End If
            lista.Add(k)
        Next
        Return lista
    End Function
End Class
