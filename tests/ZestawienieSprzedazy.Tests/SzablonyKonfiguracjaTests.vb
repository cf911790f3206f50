Imports System.IO
Imports System.Threading

''' <summary>
''' Templates of a summary (bt_zapisz / bt_otworz with fm_OtworzSzablonZestawienia, rows of ralsaza_konfiguracja written
''' by Konfiguracja_RALSAZA) and their conversion UpdateTo3_20; WriteConfig's own transaction; the table as the constructor
''' finds it; the configuration window and the user check at start; the update check on a version file of this machine.
''' Each test puts back the rows (and the id counter in ins_Ident) it changed.
''' </summary>
Public Class SzablonyKonfiguracjaTests

    Private Shared Function Kontrolki(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Kontrolki(k)))
    End Function

    Private Shared Function KliknijPrzycisk(okno As Form, tekst As String) As Boolean
        Kontrolki(okno).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = tekst).PerformClick()
        Return True
    End Function

    ''' <summary>
    ''' In the template window: selects the template called nazwa and clicks przycisk (bt_open / bt_kasuj), then leaves
    ''' the window. The click is posted, so that a window it opens is answered on a later tick.
    ''' </summary>
    Private Shared Function WybierzSzablon(okno As Form, nazwa As String, przycisk As String) As Boolean
        Dim dgv As DataGridView = Pole(okno, "dgv")
        dgv.ClearSelection()
        For Each w As DataGridViewRow In dgv.Rows
            If CStr(w.Cells("konf_str1").Value) = nazwa Then w.Selected = True
        Next
        okno.BeginInvoke(Sub()
                             Pole(okno, przycisk).PerformClick()
                             If okno.Visible Then okno.Close()
                         End Sub)
        Return True
    End Function

    Private Shared Function Wartosc(sql As String, ParamArray p() As SqlParameter) As Object
        Dim w As Object = Nothing
        Assert.True(sql_Select_Value(Form1.Myconn.SqlConn, True, w, sql, "w", "Błąd odczytu w teście", Nothing, 30, p))
        Return w
    End Function

    Private Shared Sub Wykonaj(sql As String, ParamArray p() As SqlParameter)
        Assert.True(sql_Exec(Form1.Myconn.SqlConn, True, sql, "Błąd zapisu w teście", Nothing, p, 30))
    End Sub

    Private Shared Function Licznik() As Integer
        Return CInt(Wartosc("SELECT ido_Wartosc AS w FROM dbo.ins_Ident WHERE ido_Nazwa='ralsaza_konfiguracja'"))
    End Function

    ''' <summary>Puts the id counter back unless an id above it has been used since (by someone else).</summary>
    Private Shared Sub PrzywrocLicznik(przed As Integer)
        Wykonaj("UPDATE dbo.ins_Ident SET ido_Wartosc=@p WHERE ido_Nazwa='ralsaza_konfiguracja' AND NOT EXISTS (SELECT * FROM dbo.ralsaza_konfiguracja WHERE konf_id>@p)",
                New SqlParameter("@p", przed))
    End Sub

    ''' <summary>Every choice bt_zapisz saves, as text.</summary>
    Private Shared Function Stan(f As Form1) As String()
        Dim listy = {f.OpcKhGrupa, f.OpcKhCecha, f.OpcMag, f.OpcOpiekun, f.OpcTwGrupa, f.OpcTwCecha, f.OpcTwModel, f.OpcKategoria, f.OpcTwRodzaj, f.OpcWojewodztwo, f.OpcWystawil}
        Dim pola = {f.ch_Netto, f.ch_ilosci, f.ch_StanMag, f.ch_koszt, f.ch_marza, f.ch_zysk, f.ch_koloruj, f.ch_rok_rok, f.ch_PusteWiersze, f.ch_PominUslJedn, f.ch_PominZyskTransport, f.ch_prowizja}
        Return {"okres " & f.LOkres.WybranyRodzajOkresu & " " & f.LOkres.DataOd.ToString("yyyy-MM-dd") & " " & f.LOkres.DataDo.ToString("yyyy-MM-dd"),
                "co liczyć " & f.cmb_co_liczyc_ID & "/" & f.cmbM_CoLiczyc.WybraneId,
                "menu " & String.Join(" ", {f.cmbM_sumowanie, f.cmbM_firma, f.cmbM_PlatnoscDok, f.cmbM_ZyskDok, f.cmbM_Okres, f.cmbM_Prowizja, f.cmbM_TwAkt, f.cmbM_KhAkt}.Select(Function(m) m.WybraneId)),
                "liczby " & f.num_PominPlatnoscDni.Value & " " & f.num_ZyskPlatnoscDni.Value & " " & f.num_ProwPrc.Value.ToString("0.####"),
                "waluta " & f.cmbM_waluta.WybranaNazwa, "miasto " & f.cmb_miasto.Text,
                "listy " & String.Join(" | ", listy.Select(Function(o) o.ZaznaczoneIdStrToSplit)),
                "dokumenty " & f.OpcDokWybor.ZaznaczoneIdStrToSplit, "kontrahent " & f.OpcFirma.ZaznaczoneIdStrToSplit,
                "pola " & String.Concat(pola.Select(Function(c) If(c.Checked, "1", "0")))}
    End Function

    ''' <summary>Choices other than the start's in every control bt_zapisz saves.</summary>
    Private Shared Sub UstawWybory(f As Form1)
        f.cmbM_firma.WybierzOpcjeID(2)
        f.cmbM_CoLiczyc.WybierzOpcjeID(2)
        f.cmbM_sumowanie.WybierzOpcjeID(3)
        f.cmbM_PlatnoscDok.WybierzOpcjeID(3) : f.num_PominPlatnoscDni.Value = 7
        f.cmbM_ZyskDok.WybierzOpcjeID(2)
        f.cmbM_Okres.WybierzOpcjeID(3)
        f.cmbM_TwAkt.WybierzOpcjeID(1) : f.cmbM_KhAkt.WybierzOpcjeID(2)
        f.cmbM_waluta.WybierzOpcjeID(2)
        f.cmb_miasto.Text = "Gdańsk"
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-02-01#, #2024-09-30#)
        f.OpcKhGrupa.ZaznaczID(1) : f.OpcKhCecha.ZaznaczID(1) : f.OpcMag.ZaznaczID(f.OpcMag.WszystkieID.Last)
        f.OpcOpiekun.ZaznaczID(2) : f.OpcTwGrupa.ZaznaczID(2) : f.OpcTwCecha.ZaznaczID(3) : f.OpcTwModel.ZaznaczID(1)
        f.OpcKategoria.ZaznaczID(2) : f.OpcTwRodzaj.ZaznaczID({1, 2}) : f.OpcWojewodztwo.ZaznaczID(11) : f.OpcWystawil.ZaznaczID(2)
        f.OpcDokWybor.ZaznaczID({&H20000, &H150000})
        f.OpcFirma.ZaznaczID(1)
        f.ch_Netto.Checked = False : f.ch_ilosci.Checked = True : f.ch_StanMag.Checked = True
        f.ch_koszt.Checked = True : f.ch_marza.Checked = True : f.ch_zysk.Checked = True
        f.ch_PominZyskTransport.Checked = f.ch_PominZyskTransport.Visible ' shown only with a product feature chosen in the configuration
        f.ch_koloruj.Checked = True : f.ch_rok_rok.Checked = True : f.ch_PusteWiersze.Checked = True : f.ch_PominUslJedn.Checked = True
        f.ch_prowizja.Checked = True : f.cmbM_Prowizja.WybierzOpcjeID(2) : f.num_ProwPrc.Value = 5
    End Sub

    <Fact>
    Public Sub Szablon_ZapisanyIOtwartyPoRestarcie_PrzywracaKazdyWybor_PotemSkasowany()
        Dim nazwa = "Szablon testu źdźbło " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim f = Uruchom()
        Dim licznikPrzed = Licznik()
        Try
            UstawWybory(f)
            Dim przed = Stan(f)
            KliknijIOdpowiedz(AddressOf f.bt_zapisz.PerformClick, Function(okno)
                                               Kontrolki(okno).OfType(Of TextBox).First.Text = nazwa ' the InputBox
                                               Return KliknijPrzycisk(okno, "OK")
                                           End Function)
            Assert.Equal(1, CInt(Wartosc("SELECT COUNT(*) AS w FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=13 AND konf_konfId>=15 AND konf_str1=@n", New SqlParameter("@n", nazwa))))
            f.Close()

            f = Uruchom()
            Assert.NotEqual(przed, Stan(f))
            KliknijIOdpowiedz(AddressOf f.bt_otworz.PerformClick, Function(okno) WybierzSzablon(okno, nazwa, "bt_open"))
            Assert.Equal(przed, Stan(f))

            KliknijIOdpowiedz(AddressOf f.bt_otworz.PerformClick, Function(okno) If(TypeOf okno Is fm_OtworzSzablonZestawienia,
                                                              WybierzSzablon(okno, nazwa, "bt_kasuj"),
                                                              KliknijPrzycisk(okno, "Tak"))) ' the question before deleting
            Assert.Equal(0, CInt(Wartosc("SELECT COUNT(*) AS w FROM dbo.ralsaza_konfiguracja WHERE konf_str1=@n", New SqlParameter("@n", nazwa))))
        Finally
            Wykonaj("DELETE FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=13 AND konf_konfId>=15 AND konf_str1=@n", New SqlParameter("@n", nazwa))
            PrzywrocLicznik(licznikPrzed)
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateTo3_20_PrzesuwaRodzajZestawieniaPowyzej3TylkoWSzablonach()
        Dim f = Uruchom()
        ' konf_id, konf_konfId (15 and up: a template), konf_int3 (the template's "co liczyć")
        Dim wiersze = {(900001, 900001, 3), (900002, 900002, 4), (900003, 900003, 11), (900004, 14, 7)}
        Try
            For Each w In wiersze
                Wykonaj("INSERT INTO dbo.ralsaza_konfiguracja (konf_id, konf_prgId, konf_konfId, konf_int3) VALUES (@id, 13, @k, @r)",
                        New SqlParameter("@id", w.Item1), New SqlParameter("@k", w.Item2), New SqlParameter("@r", w.Item3))
            Next
            Wywolaj(f, "UpdateTo3_20")
            Assert.Equal({3, 5, 12, 7}, wiersze.Select(Function(w) CInt(Wartosc("SELECT konf_int3 AS w FROM dbo.ralsaza_konfiguracja WHERE konf_id=@id", New SqlParameter("@id", w.Item1)))))
        Finally
            Wykonaj("DELETE FROM dbo.ralsaza_konfiguracja WHERE konf_id BETWEEN 900001 AND 900004")
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WriteConfig_NieudanyPierwszyZapis_WycofujeWierszINumer_NastepnyWstawia()
        Dim f = Uruchom()
        Dim licznikPrzed = Licznik()
        Try
            ' As the program uses it: its connection, no caller's transaction. Money beyond the money type fails the UPDATE
            ' after the INSERT of the new row.
            Dim k As New Konfiguracja_RALSAZA(Form1.Myconn.SqlConn, 14, Form1.ProgramNumer, Nothing) With {.VStr1 = "próba", .VMoney1 = 10000000000000000D}
            Assert.False(k.WriteConfig(Nothing, Nothing))
            Assert.Contains(Komunikaty, Function(t) t.Contains("Błąd zapisu konfiguracji SQL"))
            Assert.Equal(0, CInt(Wartosc("SELECT COUNT(*) AS w FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=13 AND konf_konfId=14")))
            Assert.Equal(licznikPrzed, Licznik())

            k.VMoney1 = 12.5D
            Assert.True(k.WriteConfig(Nothing, Nothing))
            Dim odczyt As New Konfiguracja_RALSAZA(Form1.Myconn.SqlConn, 14, Form1.ProgramNumer, Nothing)
            Assert.False(odczyt.DefaultData)
            Assert.Equal(("próba", 12.5D, licznikPrzed + 1), (odczyt.VStr1, odczyt.VMoney1, Licznik()))
        Finally
            Wykonaj("DELETE FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=13 AND konf_konfId=14")
            PrzywrocLicznik(licznikPrzed)
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The constructor on a configuration table that does not exist yet, that has the old schema (no SL columns) and no
    ''' rows, or that cannot be read (a column of the row query missing): the first two are made ready and take a save, the
    ''' last is left as it is, rows and all. All of it in a transaction that is rolled back.
    ''' </summary>
    <Theory>
    <InlineData("DROP TABLE dbo.ralsaza_konfiguracja", True)>
    <InlineData("DELETE FROM dbo.ralsaza_konfiguracja|ALTER TABLE dbo.ralsaza_konfiguracja DROP COLUMN konf_strSL12", True)>
    <InlineData("ALTER TABLE dbo.ralsaza_konfiguracja DROP COLUMN konf_bool9", False)>
    Public Sub Konfiguracja_TabelaBrakujacaStaraLubNieczytelna(zmiana As String, zapis As Boolean)
        Dim f = Uruchom() ' answers the messages of a failure
        Using polaczenie As New SqlConnection(New SqlConnectionStringBuilder With {.DataSource = Serwer, .InitialCatalog = Baza, .UserID = LoginSQL, .Password = HasloSQL}.ConnectionString)
            polaczenie.Open()
            Dim transakcja = polaczenie.BeginTransaction
            Dim wierszy = Function()
                              Dim w As Object = -1
                              sql_Select_Value(polaczenie, True, w, "SELECT COUNT(*) AS w FROM dbo.ralsaza_konfiguracja", "w", "", transakcja, 30, Nothing)
                              Return CInt(w)
                          End Function
            Try
                Assert.True(sql_Exec(polaczenie, True, zmiana.Split("|"c), "Błąd zmiany tabeli w teście", transakcja, Nothing, 30))
                Dim przed = If(zapis, 0, wierszy())
                Dim k As New Konfiguracja_RALSAZA(polaczenie, 14, Form1.ProgramNumer, transakcja) With {.VStr1 = "próba"}
                Assert.Equal(zapis, k.WriteConfig(Nothing, transakcja))
                If zapis Then
                    Assert.Equal("próba", New Konfiguracja_RALSAZA(polaczenie, 14, Form1.ProgramNumer, transakcja).VStr1)
                Else
                    Assert.True(przed > 0)
                    Assert.Equal(przed, wierszy())
                End If
            Finally
                transakcja.Rollback()
                f.Close()
            End Try
        End Using
    End Sub

    Private Shared Function Widoczne(pola As List(Of PolaWlasne), nazwa As String) As Boolean
        Return pola.First(Function(p) p.NazwaPola = nazwa).TypPola > 0
    End Function

    <Fact>
    Public Sub Konfiguracja_ZapisanaWOknie_ObowiazujeOdNastepnegoStartu()
        Dim f = Uruchom()
        Dim kolumny = "konf_int1, konf_bool1, konf_str6, konf_str7, konf_strL8, konf_strL9, konf_strL10"
        Dim wybraneKh = {"Symbol Kontrahenta", "Nazwa Kontrahenta", "NIP", "Ulica"}
        Dim przed As New DataTable
        Assert.True(sql_Select(Form1.Myconn.SqlConn, True, przed, "SELECT " & kolumny & " FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=13 AND konf_konfId=0", Nothing, Nothing, 30, Nothing))
        Try
            Assert.False(f.ch_koloruj.Checked)
            Assert.False(Widoczne(Form1.KhPola, "NIP") OrElse Widoczne(Form1.TwPola, "Gwarancja (mies.)")) ' NIP: a fixed column; Gwarancja: a custom field
            KliknijIOdpowiedz(AddressOf f.KonfiguracjaToolStripMenuItem.PerformClick,
                              Function(okno)
                                  Dim kh As CheckedListBox = Pole(okno, "chl_kh"), tw As CheckedListBox = Pole(okno, "chl_tw")
                                  If kh.Items.Count = 0 Then Return False ' its Shown has not filled it yet
                                  Pole(okno, "ch_Kolorowanie").Checked = True
                                  For i = 0 To kh.Items.Count - 1
                                      kh.SetItemChecked(i, wybraneKh.Contains(kh.Items(i)))
                                  Next
                                  tw.SetItemChecked(tw.Items.IndexOf("Gwarancja (mies.)"), True)
                                  Pole(okno, "cmbM_TwCecha").WybierzOpcjeNazwa("Transport")
                                  Pole(okno, "bt_zapisz").PerformClick()
                                  If okno.Visible Then okno.Close() ' refused by its own checks: the assertions that follow tell
                                  Return True
                              End Function)
            f.Close()

            f = Uruchom()
            Assert.True(f.ch_koloruj.Checked)
            Assert.Equal(wybraneKh, Form1.KhPola.Where(Function(p) p.TypPola > 0).Select(Function(p) p.NazwaPola))
            Assert.True(Widoczne(Form1.TwPola, "Gwarancja (mies.)"))
            Assert.Equal(2, Form1.konf.VInt1) ' sl_CechaTw 2 = Transport
        Finally
            Dim w = przed.Rows(0)
            Wykonaj("UPDATE dbo.ralsaza_konfiguracja SET konf_int1=@i1, konf_bool1=@b1, konf_str6=@s6, konf_str7=@s7, konf_strL8=@l8, konf_strL9=@l9, konf_strL10=@l10 WHERE konf_prgId=13 AND konf_konfId=0",
                    New SqlParameter("@i1", w(0)), New SqlParameter("@b1", w(1)), New SqlParameter("@s6", w(2)), New SqlParameter("@s7", w(3)),
                    New SqlParameter("@l8", w(4)), New SqlParameter("@l9", w(5)), New SqlParameter("@l10", w(6)))
            f.Close()
        End Try
    End Sub

    ''' <summary>First window (id) whose title matches the pattern on this display, or Nothing.</summary>
    Private Shared Function OknoXdotool(wzorzec As String) As String
        Dim si As New ProcessStartInfo("xdotool", "search --name """ & wzorzec & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(si)
            Dim wynik = p.StandardOutput.ReadToEnd
            p.WaitForExit()
            Return wynik.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault
        End Using
    End Function

    ''' <summary>
    ''' Form1_Shown ends the process after refusing a user, so the program runs as a child process started as the plug-in
    ''' starts it (ZestawienieSprzedazGT.Wykonaj: the nine Chr(254)-terminated slots in hex, then "TzG3"), on this
    ''' display. The stored list allows user 2 only. A refused start shows "Błąd" first and ends once it is answered; an
    ''' allowed one goes on to the trial notice ("Informacja"), and the child is then stopped.
    ''' </summary>
    <Theory>
    <InlineData(3, False)>
    <InlineData(2, True)>
    <InlineData(1, True)>
    Public Sub Start_UzytkownikSpozaListy_OdmowaIKoniec_Uzytkownik1ZawszeWchodzi(uzytkownik As Integer, wpuszczony As Boolean)
        Using polaczenie As New SqlConnection(New SqlConnectionStringBuilder With {.DataSource = Serwer, .InitialCatalog = Baza, .UserID = LoginSQL, .Password = HasloSQL}.ConnectionString)
            polaczenie.Open()
            Dim konf As New Konfiguracja_RALSAZA(polaczenie, 0, Form1.ProgramNumer, Nothing)
            Dim lista = konf.VStr6
            konf.VStr6 = "2"
            Assert.True(konf.WriteConfig(Nothing, Nothing))
            Dim program As Process = Nothing
            Try
                Dim sloty = {"1", uzytkownik.ToString, "test", "", "0", Baza, Serwer, LoginSQL, Global.ZestawienieSprzedazy.Wspolne_RALSAZA.PassCode(HasloSQL)}
                Dim parametr = Global.ZestawienieSprzedazy.Wspolne_RALSAZA.Str2Hex(String.Concat(sloty.Select(Function(s) s & Chr(254))), 2)
                ' The program beside the test's assemblies (not xunit's shadow copy of this assembly, without the program's files).
                program = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZestawienieSprzedazy.exe"), """" & parametr & "TzG3""")

                Dim blad As String = Nothing, informacja As String = Nothing
                Dim koniec = DateTime.Now.AddSeconds(90)
                Do While blad Is Nothing AndAlso informacja Is Nothing AndAlso Not program.HasExited AndAlso DateTime.Now < koniec
                    Thread.Sleep(500)
                    blad = OknoXdotool("^B.*d$") ' "Błąd" (xdotool's pattern does not take the Polish letters)
                    informacja = OknoXdotool("^Informacja$")
                Loop
                Assert.False(program.HasExited)
                Assert.Equal((wpuszczony, Not wpuszczony), (informacja IsNot Nothing, blad IsNot Nothing))
                If Not wpuszczony Then
                    Process.Start("xdotool", "windowfocus --sync " & blad & " key Return").WaitForExit()
                    Assert.True(program.WaitForExit(30000))
                End If
            Finally
                If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
                konf.VStr6 = lista
                konf.WriteConfig(Nothing, Nothing)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Init as Form1_Shown calls it, but given a version file on this machine (file:// URL) instead of the vendor's address;
    ''' then the menu item it adds is clicked. The registry's date of the last check is put back afterwards.
    ''' </summary>
    <Theory>
    <InlineData(447, True, "Jest dostępna nowa wersja programu.")>
    <InlineData(446, False, "Posiadasz aktualną wersję programu.")>
    <InlineData(0, False, "Bład sprawdzania nowej wersji programu !")>
    Public Sub NowaWersja_PlikWersjiZTejMaszyny_ObrazekIPytanieTylkoGdyNowsza(wersja As Integer, nowa As Boolean, komunikat As String)
        Dim f = Uruchom()
        Dim rejestr As New Global.ZestawienieSprzedazy.RegistryConfiguration(Form1.Reg_Proj_XML, False)
        Dim ostatnieSprawdzenie = rejestr.ReadRegConfigKey("LastUpdateCheck", "19800101")
        Dim plik = Path.Combine(Path.GetTempPath, "ZestawienieSprzedazy_AktualneWersje_test.xml")
        File.Delete(plik)
        Try
            rejestr.WriteRegConfigKey("LastUpdateCheck", "19800101")
            If wersja > 0 Then
                File.WriteAllText(plik, "<AktualneWersje><ZestawienieSprzedazy><Wersja>" & wersja & "</Wersja><WersjaStr>Wersja " & wersja &
                                  "</WersjaStr><WersjaGTmin>4000</WersjaGTmin><WersjaGTmax>5000</WersjaGTmax><WersjaUprawnien>450</WersjaUprawnien>" &
                                  "<URL>" & New Uri(plik).AbsoluteUri & "</URL><URLmd5></URLmd5><WWW>http://127.0.0.1/</WWW></ZestawienieSprzedazy></AktualneWersje>")
            End If
            Assert.Equal(wersja > 0, f.NowaWersja.Init(New Uri(plik).AbsoluteUri, Form1.Reg_Proj_XML, 1, False, f.PomocToolStripMenuItem, f.pg1, f.pic_NewVersion, f.pg_txt,
                                                       Form1.MinWersjaUprawenien, Form1.WersjaProgramu, "", Nothing))
            If wersja > 0 Then Assert.Equal((wersja, 450), (f.NowaWersja.NewProgramVersion, f.NowaWersja.NewProgramVersionRightsRequired))

            Dim pozycje = f.PomocToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(p) p.Text.Replace("&", "")).ToList
            ' Once (the start's Init added it already), with its separator, before "O programie".
            Assert.Equal({pozycje.IndexOf("O programie") - 2}, Enumerable.Range(0, pozycje.Count).Where(Function(i) pozycje(i) = "Sprawdź czy jest nowa wersja programu"))
            Kliknij(f.PomocToolStripMenuItem.DropDownItems("UpdateToolStripMenuItem"))
            Assert.Contains(Komunikaty, Function(t) t.Contains(komunikat))
            Assert.Equal(nowa, f.pic_NewVersion.Visible)
            If nowa Then
                ' The version file gives no MD5 of the update (here the version file itself): it is refused, not run.
                Assert.False(f.NowaWersja.DownloadUpdateFiles())
                Assert.Contains(Komunikaty, Function(t) t.Contains("Błąd sprawdzania sumy MD5"))
            End If
        Finally
            rejestr.WriteRegConfigKey("LastUpdateCheck", ostatnieSprawdzenie)
            File.Delete(plik)
            f.Close()
        End Try
    End Sub
End Class
