' Builds the connection state the report needs from the host's data object. GTConnection reads the
' user from the already open ADODB connection and parses the server, database and credentials out
' of its connection string with InitStringValue. It then opens a separate SqlConnection and
' returns everything in StructBazaSQL. Callers must check InitOK, because every early exit returns
' the structure with InitOK False. DllFileName looks up the registered file path of a COM
' component in the current user's registry.
Imports Microsoft.Win32

Imports System.Data
Imports ADODB
Imports ZestManLib
Imports System.Data.SqlClient

Public Class GT_COM



    ''' <summary>
    ''' Result of GTConnection. SqlConn is handed to the caller open, and InitOK becomes True only
    ''' after the user lookup, the SQL open and the language command have all succeeded.
    ''' </summary>
    Public Structure StructBazaSQL
        Public SqlBaza As String
        Public SqlLogin As String
        Public SqlHaslo As String
        Public ConnectionString As String
        Public SqlSrv As String
        Public WinAuth As Boolean
        Public SqlConn As SqlConnection
        ' zmienne dla bazy gt-insert
        Public GTUserId As Integer
        Public GTUserNazwiskoImie As String
        Public GTUserHaslo As String
        Public GTMagazynId As Integer

        Public GTZestawienieDane As IZestawienieComDane
        Public GTWersja As Integer
        Public InitOK As Boolean
    End Structure

    Public Shared Function Czy_Jest_Szef(stc As StructBazaSQL) As Boolean
        ' True only for the user whose uz_id is 1.
        Czy_Jest_Szef = IIf(stc.GTUserId = 1, True, False)
    End Function

    Public Shared Function GTConnection(pzest As IZestawienieComDane) As StructBazaSQL

        ' NIE ZWALNIAC TUTAJ CONNECTION

        Dim LStruct As New StructBazaSQL
        Dim cnn As ADODB.Connection
        Dim rs As New ADODB.Recordset
        Dim ConnS As String

        Dim ATS() As String = {"SET LANGUAGE ENGLISH"}

        Try

            LStruct.GTZestawienieDane = pzest

            LStruct.InitOK = False

            ' The host supplies this connection, and it must already be open; ADODB state 1 means
            ' open.
            cnn = pzest.Connection
            If cnn.State <> 1 Then
                Wspolne_RALSAZA.blad("Nie otwarte połączenie z bazą danych", Nothing, Nothing, Nothing)
                Return LStruct
            End If
            ConnS = cnn.ConnectionString

            ' przypisanie struktury na podstawie ConnectionString na podstawie AdoConnection
            ' znalezienie po nazwie użytkownika INSERT uż_Id do struktury
            rs.Open("SELECT uz_id, uz_Nazwisko, uz_Imie, uz_Haslo FROM dbo.pd_Uzytkownik WHERE uz_Identyfikator='" & Replace(pzest.PersonelIdentyfikator, "'", "''") & "'", cnn, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)

            ' An unknown identifier ends here. Otherwise the fields come from the first
            ' returned row.
            ' A forward-only cursor gives RecordCount -1, so EOF tells an empty result.
            If rs.RecordCount = 0 OrElse rs.EOF Then
                rs.Close()
                Wspolne_RALSAZA.blad("Brak podanego użytkownika w bazie danych", Nothing, Nothing, Nothing)
                Return LStruct
            End If


            LStruct.GTUserHaslo = rs.Fields("uz_Haslo").Value
            LStruct.GTUserId = rs.Fields("uz_id").Value
            ' The name is built surname first, so uz_Nazwisko "Lis" and uz_Imie "Ewa" give "Lis
            ' Ewa".
            LStruct.GTUserNazwiskoImie = rs.Fields("uz_Nazwisko").Value + " " + rs.Fields("uz_imie").Value
            rs.Close()

            LStruct.SqlBaza = InitStringValue(ConnS, "Initial Catalog=")
            ' The key "Source=" is also found inside "Data Source=", so "Data Source=SRV\SQL;..."
            ' yields "SRV\SQL".
            LStruct.SqlSrv = InitStringValue(ConnS, "Source=")
            LStruct.SqlLogin = ""
            LStruct.SqlHaslo = ""
            ' Trusted_Connection=Yes anywhere in the string, in any letter case, selects Windows
            ' authentication, and then login and password stay empty.
            If ConnS.IndexOf("Trusted_Connection=Yes", 0, StringComparison.OrdinalIgnoreCase) >= 0 Then
                LStruct.WinAuth = True ' uwierzytelnianie systemowe
            Else
                LStruct.WinAuth = False ' uwierzytelnianie serwera
                LStruct.SqlHaslo = InitStringValue(ConnS, "Password=")
                LStruct.SqlLogin = InitStringValue(ConnS, "User ID=")
            End If

            ' ustawienie id magazynu dla strony WWW
            If pzest.Program = ProgramType.pGTStronaWWW Then
                LStruct.GTMagazynId = pzest.MagazynId
            Else
                LStruct.GTMagazynId = 0
            End If


            ' polaczenie jako SQLconnection
            Dim SqlConnStr As String = "server=" + LStruct.SqlSrv + ";" + IIf(LStruct.WinAuth, "Integrated Security=SSPI", "uid=" + LStruct.SqlLogin + ";pwd=" + LStruct.SqlHaslo) + ";Connection Timeout=0;" + "database=" + LStruct.SqlBaza
            ' The new string reuses the parsed parts. For example, server SRV, database DB and SQL
            ' login u/p give "server=SRV;uid=u;pwd=p;Connection Timeout=0;database=DB". A timeout
            ' of 0 waits without limit when opening.
            Dim SqlConn As New SqlConnection(SqlConnStr)
            ' A newly created SqlConnection is closed, so it is opened here; an open failure lands
            ' in the Catch.
            If SqlConn.State <> ConnectionState.Open Then SqlConn.Open()

            ' The language setting runs before the connection is stored. On failure
            ' LStruct.SqlConn stays empty and InitOK stays False.
            If Not Wspolne_RALSAZA.sql_Exec(SqlConn, True, ATS, "Błąd inicjalizacji połączenia SQL", Nothing, Nothing, 1500) Then Return LStruct
            LStruct.SqlConn = SqlConn
            LStruct.InitOK = True

        Catch ex As Exception
            ' Return Nothing on a Structure yields a default instance with InitOK False, so the
            ' caller's InitOK check still holds.
            Wspolne_RALSAZA.blad("Błąd połączenia z bazą danych", ex, Nothing, Nothing)
            Return Nothing
        End Try

        ' odczytanie wersji dla formatu gt_KWOTA
        ' oraz do odczytywania dodatkowych parametrów uzytkownika INSERT
        ATS = pzest.WersjaBazyDanych.Split("."c)
        ' The value stays -1 unless the version text has at least three dot-separated parts and a
        ' numeric second part. For example, "1.52.3" gives 52.
        LStruct.GTWersja = -1
        If ATS.Length > 2 AndAlso IsNumeric(ATS(1)) Then
            Try
                LStruct.GTWersja = Val(ATS(1))
            Catch ex As Exception

            End Try
        End If

        GTConnection = LStruct
    End Function

    Public Shared Function InitStringValue(ConStr As String, OptStr As String) As String
        Dim lCS As String = ""
        Dim ipos As Integer
        Dim lLeft As String


        ' Returns the text after the first case-insensitive match of OptStr, up to the next
        ' semicolon, trimmed. For example, "User ID= sa ;Password=x" with "User ID=" gives "sa". A
        ' missing key gives an empty string.
        ipos = ConStr.IndexOf(OptStr, 0, StringComparison.OrdinalIgnoreCase)
        If ipos >= 0 And ConStr.Length >= ipos + OptStr.Length Then
            lLeft = ConStr.Substring(ipos + OptStr.Length)
            ipos = lLeft.IndexOf(";")
            If ipos >= 0 Then
                lCS = Left(lLeft, ipos)
            Else
                lCS = lLeft
            End If

        End If


        InitStringValue = lCS.Trim
    End Function

    Public Shared Function DllFileName(regklucz As String) As String
        Dim Lsstr As String
        Dim oOD As RegistryKey
        Try
            ' Reads the Plik value of the component's key. If the key is missing, oOD is Nothing,
            ' the call throws, and the Catch returns an empty string, the same result as a missing
            ' value.
            oOD = Registry.CurrentUser.OpenSubKey("SOFTWARE\\InsERT Sp. z o.o.\\WlasneCOM\\" & regklucz, False)
            Lsstr = oOD.GetValue("Plik", "__!__")
            oOD.Close()

            ' The marker default tells an absent value apart from a stored one, and an absent
            ' value becomes an empty string.
            If Lsstr.Trim = "__!__" Then Lsstr = ""

        Catch ex As Exception
            Lsstr = ""
        End Try

        DllFileName = Lsstr
    End Function

End Class
