''' <summary>
''' Checks how the program gets its database and user: from the argument the plug-in passes, and
''' from the login window GT_Login. ArgumentCOM builds that argument from chosen slots. The tests
''' feed it to the private ParametryCOM of fm_konfiguracja_bazy through Wywolaj and expect a
''' malformed argument to be refused, leaving com_GTUserID at -1. The login test relies on the
''' fixture's Komunikaty and its timer to record and close the error box that a wrong password
''' raises.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub Start_ZBazaILogowaniem_OtwieraOknoZFiltrami()
        Dim f = Uruchom()
        Assert.Equal("Zalogowano: Kowalski Jan", f.pg_txt.Text)
        Assert.Equal(4310, Form1.Myconn.GTWersja)
        Assert.Equal(3, f.OpcMag.WszystkieID.Count) ' "dowolny" and the two warehouses
        f.Close()
    End Sub

    ''' <summary>The argument as the plug-in's ZestawienieSprzedazGT.Wykonaj builds it: each slot followed by Chr(254), then Str2Hex.</summary>
    Private Shared Function ArgumentCOM(ParamArray sloty() As String) As String
        Dim s As String = ""
        For Each slot As String In sloty
            ' Every slot, the last one included, is followed by Chr(254).
            s = s & slot + Chr(254)
        Next
        Return ZestawienieSprzedazy_COM.Wspolne_RALSAZA.Str2Hex(s, 2)
    End Function

    <Fact>
    Public Sub ParametryCOM_ArgumentWtyczki_DajeUzytkownikaIBaze()
        Dim f As New fm_konfiguracja_bazy
        ' The ninth slot is the password encoded with PassCode; the name, database version and
        ' company expected below are not in the argument, so ParametryCOM reads them from the
        ' database named in it.
        Assert.True(Wywolaj(f, "ParametryCOM", ArgumentCOM("1", "2", "Handlowiec", "handel2", "0", Baza, Serwer, LoginSQL,
                                                           ZestawienieSprzedazy_COM.Wspolne_RALSAZA.PassCode(HasloSQL))))
        Assert.Equal({2, 1}, {f.com_GTUserID, f.com_GTMagId})
        Assert.Equal({"Nowak Anna", "handel2", Serwer, Baza, LoginSQL, HasloSQL},
                     {f.com_GTUserNazwiskoImie, f.com_GTUserPasswd, f.SQLServerNazwa, f.SQLWybranaBaza, f.SQLServerLogin, f.SQLServerHaslo})
        Assert.False(f.SQLServerWinAuth)
        Assert.Equal(4310, f.SQLWersjaBazy)
        Assert.Equal("Hurtownia Przykładowa Sp. z o.o.", f.SQLWybranyPodmiot)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ParametryCOM_ZlyArgument_Odrzucony()
        Dim f As New fm_konfiguracja_bazy
        ' "XYZ1" is not hex; the second argument has three slots instead of nine.
        Assert.False(Wywolaj(f, "ParametryCOM", "XYZ1"))                            ' not hex
        Assert.False(Wywolaj(f, "ParametryCOM", ArgumentCOM("1", "2", "Handlowiec"))) ' too few slots
        Assert.Equal(-1, f.com_GTUserID)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub Logowanie_BledneHaslo_OknoZostajeZKomunikatem()
        Using conn As New SqlConnection("Data Source=" & Serwer & ";Initial Catalog=" & Baza & ";User ID=" & LoginSQL & ";Password=" & HasloSQL)
            conn.Open()
            Dim F As New GT_Login
            Assert.True(F.Init(conn, "", False, 1, ""))
            F.Show()
            Komunikaty.Clear()
            Pole(F, "txt_haslo").Text = "szef2"
            ' Kliknij restarts the fixture's timer, which records the error box's text and closes
            ' it, so the click returns.
            Kliknij(Pole(F, "bt_ok"))
            Assert.Equal({"Błąd: Błędne hasło użytkownika"}, Komunikaty)
            Assert.True(F.Visible)
            Assert.Equal({-1, -1}, {F.fmResult, F.GTUserId})
            F.Close()
        End Using
    End Sub
End Class
