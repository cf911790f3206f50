' Stand-in for Microsoft SQL Server (not the real thing): TDS 7.4 packets, the token writer and the value reader.
Imports System.Net.Sockets
Imports System.Numerics

''' <summary>Packet framing: reads whole messages, writes a message split into packets.</summary>
Public Class KanalTds
    Private ReadOnly strumien As NetworkStream
    Public RozmiarPakietu As Integer = 4096
    Private numerPakietu As Byte

    Public Sub New(s As NetworkStream)
        strumien = s
    End Sub

    ''' <summary>Reads one message (all packets up to EOM); Nothing when the client has gone.</summary>
    Public Function Czytaj(ByRef typ As Byte, ByRef status As Byte) As Byte()
        Dim dane As New MemoryStream()
        Dim naglowek(7) As Byte
        Do
            If Not CzytajDokladnie(naglowek, 8) Then Return Nothing
            If dane.Length = 0 Then typ = naglowek(0) : status = naglowek(1)
            Dim dlugosc = naglowek(2) * 256 + naglowek(3) - 8
            Dim bufor(Math.Max(dlugosc, 0) - 1) As Byte
            If dlugosc > 0 AndAlso Not CzytajDokladnie(bufor, dlugosc) Then Return Nothing
            dane.Write(bufor, 0, bufor.Length)
            If (naglowek(1) And 1) <> 0 Then Return dane.ToArray()
        Loop
    End Function

    Private Function CzytajDokladnie(bufor As Byte(), n As Integer) As Boolean
        Dim przeczytane = 0
        While przeczytane < n
            Dim k = strumien.Read(bufor, przeczytane, n - przeczytane)
            If k <= 0 Then Return False
            przeczytane += k
        End While
        Return True
    End Function

    Public Sub Wyslij(typ As Byte, dane As Byte())
        Dim porcja = RozmiarPakietu - 8, pozycja = 0
        Do
            Dim n = Math.Min(porcja, dane.Length - pozycja)
            Dim ostatni = pozycja + n >= dane.Length
            Dim pakiet(n + 7) As Byte
            pakiet(0) = typ : pakiet(1) = If(ostatni, CByte(1), CByte(0))
            pakiet(2) = CByte((n + 8) >> 8) : pakiet(3) = CByte((n + 8) And 255)
            ' The SPID field is always 51 in this stub, whereas SQL Server puts each connection's
            ' own session ID here.
            pakiet(4) = 0 : pakiet(5) = 51 : pakiet(6) = numerPakietu : pakiet(7) = 0
            numerPakietu = CByte((numerPakietu + 1) And 255)
            Array.Copy(dane, pozycja, pakiet, 8, n)
            strumien.Write(pakiet, 0, pakiet.Length)
            pozycja += n
            If ostatni Then Exit Do
        Loop
        strumien.Flush()
    End Sub
End Class

''' <summary>Column of a result set and how its values go over the wire.</summary>
Public Class Kolumna
    Public Nazwa As String
    Public Typ As Byte           ' TDS type: &H26 INTN, &H68 BITN, &H6A DECIMALN, &H6D FLTN, &H6F DATETIMN, &HE7 NVARCHAR, &HA5 BIGVARBINARY
    Public Dlugosc As Integer    ' INTN/FLTN byte length; NVARCHAR/BIGVARBINARY max bytes, &HFFFF = MAX (PLP)
    Public Precyzja As Byte
    Public Skala As Byte
End Class

''' <summary>Builds the token stream of one response.</summary>
Public Class OdpowiedzTds
    Public ReadOnly Bufor As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(Bufor, Encoding.Unicode)
    ''' <summary>
    ''' Every string column and the login report this one collation, unlike SQL Server, which sends
    ''' each column's own collation.
    ''' </summary>
    Public Shared ReadOnly Kolacja As Byte() = {&H15, &H4, &HD0, &H0, &H0}    ' Polish_CI_AS, LCID 0x415

    Public Const DONE_MORE As Integer = 1, DONE_ERROR As Integer = 2, DONE_COUNT As Integer = &H10, DONE_ATTN As Integer = &H20

    Public Sub Bajt(b As Integer)
        w.Write(CByte(b))
    End Sub
    Public Sub U16(v As Integer)
        w.Write(CUShort(v))
    End Sub
    Public Sub I32(v As Integer)
        w.Write(v)
    End Sub
    Public Sub I64(v As Long)
        w.Write(v)
    End Sub
    Public Sub Bajty(b As Byte())
        w.Write(b)
    End Sub

    Public Sub BVarchar(s As String)
        Bajt(s.Length) : Bajty(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarchar(s As String)
        U16(s.Length) : Bajty(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub Done(token As Integer, status As Integer, liczba As Long)
        Bajt(token) : U16(status) : U16(0) : I64(liczba)
    End Sub

    Public Sub Blad(numer As Integer, klasa As Integer, tresc As String)
        Dim m As New OdpowiedzTds()
        ' The server name is always standin and the line number always 1, where SQL Server sends
        ' its own name, the procedure and the failing line.
        m.I32(numer) : m.Bajt(1) : m.Bajt(klasa) : m.UsVarchar(tresc) : m.BVarchar("standin") : m.BVarchar("") : m.I32(1)
        Dim b = m.Tablica()
        Bajt(&HAA) : U16(b.Length) : Bajty(b)
    End Sub

    ''' <summary>ENVCHANGE whose values are strings (B_VARCHAR).</summary>
    Public Sub ZmianaTekst(typ As Integer, nowa As String, stara As String)
        Bajt(&HE3) : U16(3 + 2 * (nowa.Length + stara.Length)) : Bajt(typ) : BVarchar(nowa) : BVarchar(stara)
    End Sub

    ''' <summary>ENVCHANGE whose values are bytes (B_VARBYTE): collation, transaction descriptors.</summary>
    Public Sub ZmianaBajty(typ As Integer, nowe As Byte(), stare As Byte())
        Bajt(&HE3) : U16(3 + nowe.Length + stare.Length) : Bajt(typ)
        Bajt(nowe.Length) : Bajty(nowe) : Bajt(stare.Length) : Bajty(stare)
    End Sub

    Public Sub LoginAck()
        Dim nazwa = "Microsoft SQL Server"
        Bajt(&HAD) : U16(1 + 4 + 1 + 2 * nazwa.Length + 4)
        Bajt(1) : Bajty({&H74, 0, 0, 4}) : BVarchar(nazwa) : Bajty({12, 0, 7, &HD0})
    End Sub

    Public Sub Metadane(kolumny As List(Of Kolumna))
        Bajt(&H81) : U16(kolumny.Count)
        For Each k In kolumny
            I32(0) : U16(1) : Bajt(k.Typ)
            Select Case k.Typ
                Case &H26, &H68, &H6D, &H6F : Bajt(k.Dlugosc)
                ' The length is always 17 bytes here, while SQL Server sizes DECIMALN data by
                ' precision (5, 9, 13 or 17 bytes).
                Case &H6A : Bajt(17) : Bajt(k.Precyzja) : Bajt(k.Skala)
                Case &HE7 : U16(k.Dlugosc) : Bajty(Kolacja)
                Case &HA5 : U16(k.Dlugosc)
            End Select
            BVarchar(k.Nazwa)
        Next
    End Sub

    Public Sub Wiersz(kolumny As List(Of Kolumna), wartosci As Object())
        Bajt(&HD1)
        For i = 0 To kolumny.Count - 1
            Dim k = kolumny(i), v = wartosci(i)
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                Select Case k.Typ
                    Case &HE7, &HA5
                        If k.Dlugosc = &HFFFF Then I64(-1) Else U16(&HFFFF)
                    Case Else : Bajt(0)
                End Select
                Continue For
            End If
            Select Case k.Typ
                Case &H26
                    Bajt(k.Dlugosc)
                    Select Case k.Dlugosc
                        Case 2 : w.Write(Convert.ToInt16(v))
                        Case 4 : w.Write(Convert.ToInt32(v))
                        Case Else : w.Write(Convert.ToInt64(v))
                    End Select
                Case &H68 : Bajt(1) : Bajt(If(CBool(v), 1, 0))
                Case &H6D
                    Bajt(k.Dlugosc)
                    If k.Dlugosc = 4 Then w.Write(Convert.ToSingle(v)) Else w.Write(Convert.ToDouble(v))
                Case &H6F : Bajt(8) : DataCzas(CDate(v))
                Case &H6A : Bajt(17) : Dziesietna(CDec(v), k.Skala)
                Case &HE7 : Dane(Encoding.Unicode.GetBytes(v.ToString()), k.Dlugosc = &HFFFF)
                Case &HA5 : Dane(CType(v, Byte()), k.Dlugosc = &HFFFF)
            End Select
        Next
    End Sub

    Private Sub Dane(b As Byte(), plp As Boolean)
        If plp Then
            I64(b.Length)
            If b.Length > 0 Then I32(b.Length) : Bajty(b)
            I32(0)
        Else
            U16(b.Length) : Bajty(b)
        End If
    End Sub

    Private Sub DataCzas(d As DateTime)
        Dim dni = (d.Date - New DateTime(1900, 1, 1)).Days
        Dim tyk = CLng(Math.Round((d - d.Date).Ticks * 300.0 / TimeSpan.TicksPerSecond))
        ' Times past the last 1/300-second tick of the day are held at 23:59:59.997 instead of
        ' rolling into the next day, as SQL Server's datetime rounding does.
        If tyk >= 300L * 86400 Then tyk = 300L * 86400 - 1
        I32(dni) : I32(CInt(tyk))
    End Sub

    Private Sub Dziesietna(v As Decimal, skala As Integer)
        Dim bity = Decimal.GetBits(v)
        Dim mantysa = (New BigInteger(bity(2) And &HFFFFFFFFL) << 64) + (New BigInteger(bity(1) And &HFFFFFFFFL) << 32) + New BigInteger(bity(0) And &HFFFFFFFFL)
        Dim skalaV = (bity(3) >> 16) And 255
        If skalaV < skala Then
            mantysa *= BigInteger.Pow(10, skala - skalaV)
        ElseIf skalaV > skala Then
            Dim dzielnik = BigInteger.Pow(10, skalaV - skala)
            mantysa = (mantysa + dzielnik / 2) / dzielnik
        End If
        Bajt(If(bity(3) < 0 AndAlso Not mantysa.IsZero, 0, 1))
        Dim b = mantysa.ToByteArray(), wynik(15) As Byte
        Array.Copy(b, wynik, Math.Min(b.Length, 16))
        Bajty(wynik)
    End Sub

    Public Function Tablica() As Byte()
        w.Flush()
        Return Bufor.ToArray()
    End Function
End Class

''' <summary>Reads the fields of a client message.</summary>
Public Class CzytnikTds
    Public ReadOnly Dane As Byte()
    Public Poz As Integer

    Public Sub New(d As Byte())
        Dane = d
    End Sub

    Public Function Bajt() As Integer
        Poz += 1 : Return Dane(Poz - 1)
    End Function
    Public Function U16() As Integer
        Poz += 2 : Return BitConverter.ToUInt16(Dane, Poz - 2)
    End Function
    Public Function I32() As Integer
        Poz += 4 : Return BitConverter.ToInt32(Dane, Poz - 4)
    End Function
    Public Function I64() As Long
        Poz += 8 : Return BitConverter.ToInt64(Dane, Poz - 8)
    End Function
    Public Function Bajty(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Dane, Poz, b, 0, n) : Poz += n : Return b
    End Function
    Public Function Tekst(znaki As Integer) As String
        Poz += 2 * znaki : Return Encoding.Unicode.GetString(Dane, Poz - 2 * znaki, 2 * znaki)
    End Function

    ''' <summary>Skips ALL_HEADERS (TDS 7.2+).</summary>
    Public Sub PominNaglowki()
        Dim dl = BitConverter.ToInt32(Dane, Poz)
        If dl >= 4 AndAlso dl <= Dane.Length - Poz Then Poz += dl
    End Sub

    ''' <summary>Reads TYPE_INFO and the value of an RPC parameter; returns DBNull for NULL.</summary>
    Public Function Wartosc() As Object
        Dim typ = Bajt()
        Select Case typ
            Case &H30 : Return CByte(Bajt())                                   ' INT1
            Case &H34 : Return CShort(U16())                                   ' INT2
            Case &H38 : Return I32()                                           ' INT4
            Case &H7F : Return I64()                                           ' INT8
            Case &H32 : Return Bajt() <> 0                                     ' BIT
            Case &H3E : Return BitConverter.Int64BitsToDouble(I64())           ' FLT8
            Case &H3B : Return CDbl(BitConverter.Int32BitsToSingle(I32()))     ' FLT4
            Case &H3C : Return Pieniadze(8)                                    ' MONEY
            Case &H7A : Return Pieniadze(4)                                    ' SMALLMONEY
            Case &H3D : Return DataCzas(8)                                     ' DATETIME
            Case &H3A : Return DataCzas(4)                                     ' SMALLDATETIME
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24                            ' INTN BITN FLTN MONEYN DATETIMN GUID
                Bajt()
                Dim n = Bajt()
                If n = 0 Then Return DBNull.Value
                Select Case typ
                    Case &H26 : Return If(n = 1, CObj(CByte(Bajt())), If(n = 2, CObj(CShort(U16())), If(n = 4, CObj(I32()), CObj(I64()))))
                    Case &H68 : Return Bajt() <> 0
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.Int32BitsToSingle(I32())), BitConverter.Int64BitsToDouble(I64()))
                    Case &H6E : Return Pieniadze(n)
                    Case &H6F : Return DataCzas(n)
                    Case Else : Return New Guid(Bajty(16))
                End Select
            Case &H6A, &H6C                                                    ' DECIMALN NUMERICN
                Bajt() : Bajt()
                Dim skala = Bajt(), n = Bajt()
                If n = 0 Then Return DBNull.Value
                Dim znak = Bajt()
                Dim mantysa As New BigInteger(Bajty(n - 1).Concat({CByte(0)}).ToArray())
                Dim v = CDec(mantysa) / CDec(BigInteger.Pow(10, skala))
                Return If(znak = 0, -v, v)
            Case &H28, &H29, &H2A, &H2B                                        ' DATEN TIMEN DATETIME2N DATETIMEOFFSETN
                Dim skala = If(typ = &H28, 0, Bajt())
                Dim n = Bajt()
                If n = 0 Then Return DBNull.Value
                Dim czas As Long = 0
                If typ <> &H28 Then
                    Dim dlCzasu = If(skala <= 2, 3, If(skala <= 4, 4, 5))
                    Dim b = Bajty(dlCzasu)
                    For i = dlCzasu - 1 To 0 Step -1 : czas = czas * 256 + b(i) : Next
                    czas *= CLng(Math.Pow(10, 7 - skala))
                End If
                Dim dni As Integer = 0
                If typ <> &H29 Then
                    Dim d = Bajty(3)
                    dni = d(0) + d(1) * 256 + d(2) * 65536
                End If
                ' The offset is read and dropped, so the value stays in UTC without its offset,
                ' unlike SQL Server, which keeps the offset.
                If typ = &H2B Then U16()
                If typ = &H29 Then Return New TimeSpan(czas)
                Return New DateTime(1, 1, 1).AddDays(dni).AddTicks(czas)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD                            ' (N)VARCHAR (N)CHAR VARBINARY BINARY
                Dim maks = U16()
                Dim kodowanie As Encoding = Encoding.Unicode
                If typ <> &HA5 AndAlso typ <> &HAD Then
                    Dim kol = Bajty(5)
                    If typ = &HA7 OrElse typ = &HAF Then kodowanie = KodowanieKolacji(kol)
                End If
                Dim b As Byte()
                If maks = &HFFFF Then
                    b = Plp()
                Else
                    Dim n = U16()
                    b = If(n = &HFFFF, Nothing, Bajty(n))
                End If
                If b Is Nothing Then Return DBNull.Value
                If typ = &HA5 OrElse typ = &HAD Then Return b
                Return kodowanie.GetString(b)
            Case &H23, &H63, &H22                                              ' TEXT NTEXT IMAGE
                I32()
                Dim kodowanie As Encoding = Encoding.Unicode
                If typ <> &H22 Then
                    Dim kol = Bajty(5)
                    If typ = &H23 Then kodowanie = KodowanieKolacji(kol)
                End If
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Dim b = Bajty(n)
                If typ = &H22 Then Return b
                Return kodowanie.GetString(b)
        End Select
        Throw New NotSupportedException("typ parametru TDS 0x" & typ.ToString("X2"))
    End Function

    Private Function Plp() As Byte()
        Dim calosc = I64()
        If calosc = -1 Then Return Nothing
        Dim m As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            m.Write(Dane, Poz, n) : Poz += n
        Loop
        Return m.ToArray()
    End Function

    Private Function Pieniadze(n As Integer) As Decimal
        If n = 4 Then Return I32() / 10000D
        Dim gora = I32(), dol = CUInt(I32() And &HFFFFFFFFL)
        Return ((CLng(gora) << 32) Or dol) / 10000D
    End Function

    Private Function DataCzas(n As Integer) As DateTime
        If n = 4 Then
            Dim dni = U16(), minuty = U16()
            Return New DateTime(1900, 1, 1).AddDays(dni).AddMinutes(minuty)
        End If
        Dim d = I32(), t = CUInt(I32() And &HFFFFFFFFL)
        Return New DateTime(1900, 1, 1).AddDays(d).AddTicks(CLng(Math.Round(t * (TimeSpan.TicksPerSecond / 300.0))))
    End Function

    Private Shared Function KodowanieKolacji(kol As Byte()) As Encoding
        Dim lcid = CInt(kol(0)) Or (CInt(kol(1)) << 8) Or ((CInt(kol(2)) And &HF) << 16)
        ' Every LCID other than 0x415 is read as code page 1252, whereas SQL Server uses the code
        ' page of the collation that was sent.
        Return Encoding.GetEncoding(If(lcid = &H415, 1250, 1252))
    End Function
End Class
