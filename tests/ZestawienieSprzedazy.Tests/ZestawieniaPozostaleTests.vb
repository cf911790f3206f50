Imports System.Reflection

''' <summary>
''' The main window's summaries for document issuers, warehouses, stock, producers, branches and regions, their options
''' (commission, currency, payment, date kind), the filters with rules of their own and the refusals, each run through
''' Form1's own controls and bt_wylicz on the stand-in's seed (figures: end of stubs/SqlServerStandIn/standin.sql).
''' </summary>
Public Class ZestawieniaPozostaleTests

    ''' <summary>Starts the program on 2024-01-01..2024-11-15, any warehouse, the given "co liczyć" kind (cmb_co_liczyc_ID) and period split (cmbM_sumowanie id: -2 none, 2 month, 3 quarter).</summary>
    Private Shared Function Otworz(coLiczyc As Integer, Optional sumowanie As Integer = -2) As Form1
        Dim f = Uruchom()
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, #2024-11-15#)
        f.OpcMag.ZaznaczID(-1)
        f.cmbM_sumowanie.WybierzOpcjeID(sumowanie)
        f.cmbM_CoLiczyc.WybierzOpcjeID(coLiczyc + 1)
        Return f
    End Function

    ''' <summary>Clicks Wylicz; returns the result rows by name (adr_Nazwa, and adr_Symbol where shown), the totals
    ''' row under "Razem".</summary>
    Private Shared Function Wylicz(f As Form1) As Dictionary(Of String, DataRow)
        Kliknij(f.bt_wylicz)
        Assert.Equal("Gotowe", Podpowiedz(f))
        Dim wiersze As New Dictionary(Of String, DataRow)
        For Each r As DataRow In Form1.DTwynik.Rows
            wiersze(r("adr_Nazwa").ToString) = r
            If Form1.DTwynik.Columns.Contains("adr_Symbol") AndAlso r("adr_Symbol").ToString <> "" Then wiersze(r("adr_Symbol").ToString) = r
        Next
        wiersze("Razem") = Form1.razem.Rows(0)
        Return wiersze
    End Function

    <Fact>
    Public Sub Wystawcy_KwartalnieZIlosciaDokumentow_ZakupWgOdbierajacego()
        Dim f = Otworz(8, 3)
        f.ch_StanMag.Checked = True ' "Ilość dok."
        Dim w = Wylicz(f)
        Assert.Equal(2, Form1.DTwynik.Rows.Count)
        Assert.Equal({3800D, 6D, 900D, 1200D, 1700D, 0D}, {D(w("Anna Nowak")("netto0")), D(w("Anna Nowak")("ildok0")), D(w("Anna Nowak")("netto1")), D(w("Anna Nowak")("netto2")), D(w("Anna Nowak")("netto3")), D(w("Anna Nowak")("netto4"))})
        Assert.Equal({4130D, 3D, 700D, 1950D}, {D(w("Jan Kowalski")("netto0")), D(w("Jan Kowalski")("ildok0")), D(w("Jan Kowalski")("netto1")), D(w("Jan Kowalski")("netto4"))})
        Assert.Equal({7930D, 9D}, {D(w("Razem")("netto0")), D(w("Razem")("ildok0"))})

        ' Purchase invoices are counted by who received them (dok_Odebral).
        f.OpcDokWybor.ZaznaczID(&H10000) ' FZ
        w = Wylicz(f)
        Assert.Equal({5700D, 2D, 1100D, 1D, 6800D}, {D(w("Piotr Wiśniewski")("netto0")), D(w("Piotr Wiśniewski")("ildok0")), D(w("Jan Kowalski")("netto0")), D(w("Jan Kowalski")("ildok0")), D(w("Razem")("netto0"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub Magazyny_Miesiecznie()
        Dim f = Otworz(9, 2)
        f.ch_StanMag.Checked = True
        Dim w = Wylicz(f)
        Assert.Equal(2, Form1.DTwynik.Rows.Count)
        Assert.Equal({6450D, 8D, 950D, -50D, 0D, 1950D}, {D(w("MAG - Magazyn główny")("netto0")), D(w("MAG - Magazyn główny")("ildok0")), D(w("MAG - Magazyn główny")("netto1")), D(w("MAG - Magazyn główny")("netto2")), D(w("MAG - Magazyn główny")("netto6")), D(w("MAG - Magazyn główny")("netto11"))})
        Assert.Equal({1480D, 1D, 1480D}, {D(w("HUR - Hurtownia")("netto0")), D(w("HUR - Hurtownia")("ildok0")), D(w("HUR - Hurtownia")("netto6"))})
        Assert.Equal(7930D, D(w("Razem")("netto0")))
        f.Close()
    End Sub

    <Fact>
    Public Sub RemanentTowarow_NaKoniecKazdegoMiesiaca()
        Dim f = Otworz(10, 2)
        Dim w = Wylicz(f)
        ' Column n holds the stock at the end of month n (November: at 2024-11-15); column 0, the whole range, is hidden.
        Assert.Equal({8D, 1600D, 6D, 1220D, 5D, 1020D}, {D(w("WIERTARKA")("ilosc1")), D(w("WIERTARKA")("netto1")), D(w("WIERTARKA")("ilosc6")), D(w("WIERTARKA")("netto6")), D(w("WIERTARKA")("ilosc11")), D(w("WIERTARKA")("netto11"))})
        Assert.Equal({9D, 1350D, 7D, 1050D}, {D(w("SZLIFIERKA")("ilosc2")), D(w("SZLIFIERKA")("netto2")), D(w("SZLIFIERKA")("ilosc11")), D(w("SZLIFIERKA")("netto11"))})
        Assert.Equal({0D, 80D, 1600D, 90D, 1900D, 30D, 660D}, {D(w("CEMENT25")("ilosc2")), D(w("CEMENT25")("ilosc3")), D(w("CEMENT25")("netto3")), D(w("CEMENT25")("ilosc9")), D(w("CEMENT25")("netto9")), D(w("CEMENT25")("ilosc11")), D(w("CEMENT25")("netto11"))})
        Assert.Equal({3D, 120D}, {D(w("PALETA")("ilosc11")), D(w("PALETA")("netto11"))})
        Assert.Equal({45D, 2850D}, {D(w("Razem")("ilosc11")), D(w("Razem")("netto11"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub RemanentSuma_WgMagazynowKwartalnie()
        Dim f = Otworz(11, 3)
        Dim w = Wylicz(f)
        Assert.Equal(2, Form1.DTwynik.Rows.Count)
        Assert.Equal({100D, 4670D, 44D, 2630D}, {D(w("MAG - Magazyn główny")("ilosc1")), D(w("MAG - Magazyn główny")("netto1")), D(w("MAG - Magazyn główny")("ilosc4")), D(w("MAG - Magazyn główny")("netto4"))})
        Assert.Equal({0D, 1D, 220D}, {D(w("HUR - Hurtownia")("ilosc1")), D(w("HUR - Hurtownia")("ilosc4")), D(w("HUR - Hurtownia")("netto4"))})
        Assert.Equal({45D, 2850D}, {D(w("Razem")("ilosc4")), D(w("Razem")("netto4"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub Producenci()
        Dim f = Otworz(12)
        Dim w = Wylicz(f)
        Assert.Equal({3780D, 3600D, 550D, 7930D}, {D(w("PRODUCENT")("netto0")), D(w("DOSTAWCA")("netto0")), D(w("(brak)")("netto0")), D(w("Razem")("netto0"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub BranzeKontrahentow()
        Dim f = Otworz(13)
        Dim w = Wylicz(f)
        Assert.Equal(3, Form1.DTwynik.Rows.Count)
        Assert.Equal({2380D, 4950D, 600D, 7930D}, {D(w("Budownictwo")("netto0")), D(w("Handel")("netto0")), D(w("(brak)")("netto0")), D(w("Razem")("netto0"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub RegionyKontrahentow()
        Dim f = Otworz(14)
        Dim w = Wylicz(f)
        Assert.Equal(3, Form1.DTwynik.Rows.Count)
        Assert.Equal({2680D, 2100D, 3150D, 7930D}, {D(w("Północ")("netto0")), D(w("Południe")("netto0")), D(w("(brak)")("netto0")), D(w("Razem")("netto0"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub Opcje_WalutaPlatnoscIRodzajDaty()
        ' A menu not yet initialised refuses items instead of failing.
        Assert.False(New ComboMenuBox().Dodaj(New List(Of ComboMenuBox.cMenuItemPoz) From {New ComboMenuBox.cMenuItemPoz(1, "PLN")}))
        Dim f = Otworz(9)
        f.ch_koszt.Checked = True
        f.ch_zysk.Checked = True
        f.cmbM_waluta.WybierzOpcjeID(2) ' EUR: only FSE 1/2024, converted at its rate
        Dim w = Wylicz(f)
        Assert.Equal({200D, 133.33D, 66.67D}, {D(w("Razem")("netto0")), D(w("Razem")("koszt0")), D(w("Razem")("zysk0"))})
        f.cmbM_waluta.WybierzOpcjeID(-1)

        f.cmbM_PlatnoscDok.WybierzOpcjeID(2) ' paid
        Assert.Equal(3650D, D(Wylicz(f)("Razem")("netto0")))
        f.cmbM_PlatnoscDok.WybierzOpcjeID(3) ' paid on time + 0 days
        Assert.Equal(2950D, D(Wylicz(f)("Razem")("netto0")))
        f.num_PominPlatnoscDni.Value = 10
        Assert.Equal(3650D, D(Wylicz(f)("Razem")("netto0")))
        f.cmbM_PlatnoscDok.WybierzOpcjeID(1)

        f.cmbM_ZyskDok.WybierzOpcjeID(2) ' profit only of paid documents
        w = Wylicz(f)
        Assert.Equal({7930D, 1400D}, {D(w("Razem")("netto0")), D(w("Razem")("zysk0"))})
        f.cmbM_ZyskDok.WybierzOpcjeID(1)

        f.cmbM_Okres.WybierzOpcjeID(2) ' by payment date
        Assert.Equal(3650D, D(Wylicz(f)("Razem")("netto0")))
        f.cmbM_Okres.WybierzOpcjeID(3) ' by completion date, per month: FS 4/2024 moves from September to August
        f.cmbM_sumowanie.WybierzOpcjeID(2)
        w = Wylicz(f)
        Assert.Equal({7930D, 1700D, 0D}, {D(w("Razem")("netto0")), D(w("Razem")("netto8")), D(w("Razem")("netto9"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub WyliczProwizje_OdZyskuLubObrotu_ProgObrotu()
        Dim f = Otworz(7) ' caretakers: the turnover threshold applies only here
        f.ch_zysk.Checked = True
        f.ch_prowizja.Checked = True
        f.num_ProwPrc.Value = 10
        f.ch_PominProwizjeObrot.Checked = True
        f.num_PominProwizjeObrot.Value = 3000
        Dim w = Wylicz(f)
        ' Jan: profit 1810 on 4950 turnover; Anna (2380) and "(brak)" (600) are under the threshold.
        Assert.Equal({181D, 0D, 0D, 181D}, {D(w("Jan Kowalski")("prowizja0")), D(w("Anna Nowak")("prowizja0")), D(w("(brak)")("prowizja0")), D(w("Razem")("prowizja0"))})
        f.cmbM_Prowizja.WybierzOpcjeID(2) ' from net turnover
        Assert.Equal(495D, D(Wylicz(f)("Jan Kowalski")("prowizja0")))

        Dim t As New DataTable
        t.Columns.Add("dok_ZSK", GetType(Decimal))
        t.Columns.Add("dok_WN", GetType(Decimal))
        Dim Prowizja = Function(zysk As Object, netto As Object, prog As Decimal) As Decimal
                           Return Wywolaj(f, "WyliczProwizje", t.Rows.Add(zysk, netto), prog)
                       End Function
        f.num_ProwPrc.Value = 12.5D
        Assert.Equal(123.46D, Prowizja(DBNull.Value, 987.654D, 0D))   ' from turnover, rounded to 2 places
        Assert.Equal(0D, Prowizja(DBNull.Value, DBNull.Value, 0D))
        Assert.Equal(0D, Prowizja(100D, 500D, 500.01D))               ' under the threshold
        f.cmbM_Prowizja.WybierzOpcjeID(1)
        Assert.Equal(12.5D, Prowizja(100D, 500D, 500D))              ' from profit; the threshold is inclusive
        Assert.Equal(-6.25D, Prowizja(-50D, 500D, 0D))
        Assert.Equal(0D, Prowizja(DBNull.Value, 500D, 0D))
        Assert.Equal(0D, Prowizja(100D, DBNull.Value, 0D))           ' no turnover: nothing, whatever the profit
        f.Close()
    End Sub

    Private Shared Sub NipPodmiotu(nip As String)
        Using polecenie As New SqlCommand("UPDATE dbo.pd_Podmiot SET pd_NIP=@nip", Form1.Myconn.SqlConn)
            polecenie.Parameters.AddWithValue("@nip", nip)
            polecenie.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub Odmowy_NieLiczaIPokazujaPodpowiedz()
        Dim f = Otworz(9)
        Dim Odmowa = Sub(tekst As String)
                         CType(Pole(f.ToolTip1, "tooltip_window"), Control).Text = ""
                         Kliknij(f.bt_wylicz)
                         Assert.Equal(tekst, Podpowiedz(f))
                         Assert.Null(f.dgv.DataSource)
                         Assert.False(f.Liczone)
                     End Sub
        Dim okres = GetType(GT_WyborDatyZst)
        Dim wszystkie = BindingFlags.NonPublic Or BindingFlags.Instance

        ' The date pickers refuse a reversed range themselves; Wylicz guards against one anyway.
        okres.GetField("LDataOd", wszystkie).SetValue(f.LOkres, #2024-11-15#)
        okres.GetField("LDataDo", wszystkie).SetValue(f.LOkres, #2024-01-01#)
        Odmowa("Błędny zakres dat")
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, #2024-11-15#)

        ' Choosing commission ticks the column it is taken from; unticking that column is refused.
        f.cmbM_Prowizja.WybierzOpcjeID(1)
        f.ch_prowizja.Checked = True
        f.ch_zysk.Checked = False
        Odmowa("Zaznacz liczenie Zysku")
        f.cmbM_Prowizja.WybierzOpcjeID(2)
        f.ch_Netto.Checked = False
        Odmowa("Zaznacz liczenie Wart. Netto")
        f.ch_Netto.Checked = True
        f.ch_prowizja.Checked = False

        f.OpcMag.ZaznaczID(New Integer() {})
        Odmowa("Wybierz magazyn")
        f.OpcMag.ZaznaczID(-1)
        f.OpcKhGrupa.ZaznaczID(New Integer() {})
        Odmowa("Wybierz grupę")
        f.OpcKhGrupa.ZaznaczID(-1)

        ' As after the trial: the company is not the demo one, so data past DemoDataMax is refused.
        Form1.Demo = True
        Try
            f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, Form1.DemoDataMax.AddDays(1))
            Odmowa("Przekroczone ograniczenia dat wersji DEMO")
            f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, Form1.DemoDataMax)
            Assert.Equal(7930D, D(Wylicz(f)("Razem")("netto0")))
            ' The demo company itself (its NIP is okNip) has no date limit.
            NipPodmiotu(Form1.okNip)
            f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, Form1.DemoDataMax.AddDays(1))
            Assert.Equal(7930D, D(Wylicz(f)("Razem")("netto0")))
        Finally
            NipPodmiotu("526-10-20-333")
            Form1.Demo = False
        End Try
        f.Close()
    End Sub

    <Fact>
    Public Sub FiltrKategorii_WRemanencie_WgKategoriiDokumentuPrzyjecia()
        Dim f = Otworz(10, 3)
        ' 'Zakup towarów' is the category of the invoices FZ; the CEMENT25 left in Q4 came in on PZ 3/MAG without one.
        f.OpcKategoria.ZaznaczID(3)
        Dim w = Wylicz(f)
        Assert.Equal(4, Form1.DTwynik.Rows.Count)
        Assert.Equal({80D, 0D}, {D(w("CEMENT25")("ilosc1")), D(w("CEMENT25")("ilosc4"))})
        Assert.Equal({5D, 7D, 3D, 15D, 2190D}, {D(w("WIERTARKA")("ilosc4")), D(w("SZLIFIERKA")("ilosc4")), D(w("PALETA")("ilosc4")), D(w("Razem")("ilosc4")), D(w("Razem")("netto4"))})
        f.Close()
    End Sub

    <Fact>
    Public Sub Filtry_WystawcaCechaZBrakiemMiastoIFirmaZInstynktu()
        Dim f = Otworz(9)
        Dim Razem = Function() D(Wylicz(f)("Razem")("netto0"))
        f.OpcWystawil.ZaznaczID(2) ' Anna Nowak, matched by name against dok_Wystawil
        Assert.Equal(3800D, Razem())
        f.OpcWystawil.ZaznaczID(-1)
        f.OpcKhCecha.ZaznaczID(New Integer() {0, 3}) ' contractors without a feature, or with 'Eksport'
        Assert.Equal(3150D, Razem())
        f.OpcKhCecha.ZaznaczID(Chr(253) & "3") ' an id string whose first piece is empty: only 'Eksport', not '(brak)' too
        Assert.Equal({3}, f.OpcKhCecha.ZaznaczoneID)
        f.OpcKhCecha.ZaznaczID(-1)
        f.cmb_miasto.SelectedItem = "Gdańsk"
        Assert.Equal(2680D, Razem())
        f.cmb_miasto.SelectedIndex = 0

        ' The quick search: "+" opens it, typing lists the matches, Enter adds the company to the chosen ones.
        Kliknij(f.bt_kh_add)
        f.tx_left_filtr.Text = "BET"
        Wywolaj(f.tx_left_filtr, "OnKeyPress", New KeyPressEventArgs("A"c))
        f.tx_left_filtr.Text = "BETA"
        Wywolaj(f.tx_left_filtr, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal({2}, f.OpcFirma.ZaznaczoneID)
        Assert.Equal(2100D, Razem())
        f.OpcFirma.ZaznaczID(Chr(253) & "2")
        Assert.Equal({2}, f.OpcFirma.ZaznaczoneID)
        f.Close()
    End Sub
End Class
