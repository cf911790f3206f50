''' <summary>
''' The main window's summaries for contractors (or recipients), products, contractor groups, product groups, product
''' features, documents, periods only and caretakers, with their period splits and the totals grid dgv2: each chosen in
''' the "co liczyć" menu as a click does and computed by bt_wylicz on the stand-in's seed (figures: end of
''' stubs/SqlServerStandIn/standin.sql), over 2024-01-01..2024-11-15 and any warehouse (the login sets no default one).
''' </summary>
Public Class ZestawieniaTests

    ''' <summary>Clicks the item of a ComboMenuBox's menu whose text is tekst, as a user does after opening the menu.</summary>
    Private Shared Sub Wybierz(menu As ComboMenuBox, tekst As String)
        CType(Pole(menu, "LMnu"), ContextMenuStrip).Items.Cast(Of ToolStripItem).First(Function(p) p.Text = tekst).PerformClick()
    End Sub

    Private Shared Function Otworz(rodzaj As String, podzial As String) As Form1
        Dim f = Uruchom()
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, #2024-11-15#)
        f.OpcMag.ZaznaczID(-1)
        Wybierz(f.cmbM_CoLiczyc, rodzaj)
        Wybierz(f.cmbM_sumowanie, podzial)
        Return f
    End Function

    ''' <summary>Clicks Wylicz; the summary must finish ("Gotowe") and the grid show every result row.</summary>
    Private Shared Sub Wylicz(f As Form1)
        Kliknij(f.bt_wylicz)
        Assert.Equal("Gotowe", Podpowiedz(f))
        Assert.Equal(Form1.DTwynik.Rows.Count, f.dgv.Rows.Count)
    End Sub

    ''' <summary>Values of column kolumna in the result rows with the given keys (dok_PlatnikId); a missing cell is 0.</summary>
    Private Shared Function W(kolumna As String, ParamArray klucze() As Integer) As Decimal()
        Return klucze.Select(Function(k) D(Form1.DTwynik.Rows.Find(k)(kolumna))).ToArray
    End Function

    ''' <summary>Values of the given columns in the totals grid dgv2.</summary>
    Private Shared Function Suma(f As Form1, ParamArray kolumny() As String) As Decimal()
        Return kolumny.Select(Function(k) D(f.dgv2.Rows(0).Cells(k).Value)).ToArray
    End Function

    <Fact>
    Public Sub Kontrahenci_MiesiecznieZIlosciaDokumentow_OdbiorcyPoZmianieFirmy()
        Dim f = Otworz("Zestawienie liczone dla kontrahentów", "miesiąc")
        f.ch_StanMag.Checked = True ' "Ilość dok."
        Wylicz(f)
        Assert.Equal(5, f.dgv.Rows.Count)
        Assert.Equal({2380D, 2100D, 2850D, 300D, 300D}, W("netto0", 1, 2, 3, 4, -1))
        Assert.Equal({3D, 2D, 2D, 1D, 1D}, W("ildok0", 1, 2, 3, 4, -1))
        Assert.Equal({950D, -50D, 0D, 1480D}, {W("netto1", 1)(0), W("netto2", 1)(0), W("netto3", 1)(0), W("netto6", 1)(0)})
        Assert.Equal({7930D, 9D, 950D, -50D, 0D, 1950D}, Suma(f, "netto0", "ildok0", "netto1", "netto2", "netto7", "netto11"))

        Wybierz(f.cmbM_firma, "Odbiorca")
        Assert.Equal("Zestawienie liczone dla odbiorców ▼", f.lk_CoLiczyc.Text)
        Wylicz(f)
        Assert.Equal({2380D, 4050D, 900D, 300D, 300D}, W("netto0", 1, 2, 3, 4, -1))
        Assert.Equal({7930D, 9D}, Suma(f, "netto0", "ildok0"))
        f.Close()
    End Sub

    <Fact>
    Public Sub Towary_BezPodzialu_KosztZyskMarzaIRemanent()
        Dim f = Otworz("Zestawienie liczone dla towarów", "brak")
        f.ch_ilosci.Checked = True
        f.ch_koszt.Checked = True
        f.ch_zysk.Checked = True
        f.ch_marza.Checked = True
        f.ch_StanMag.Checked = True ' with quantities: stock at both ends of the range
        Wylicz(f)
        Assert.Equal(6, f.dgv.Rows.Count)
        Assert.Equal({3080D, 10D, 2080D, 1000D, 32.47D, 0D, 5D}, {"netto0", "ilosc0", "koszt0", "zysk0", "marza0", "RemStart", "RemEnd"}.Select(Function(k) W(k, 1)(0)).ToArray)
        Assert.Equal({700D, 3600D, 100D, 250D, 200D}, W("netto0", 2, 3, 4, 5, -19)) ' -19: the one-off service position
        Assert.Equal({7D, 30D, 3D, 0D}, W("RemEnd", 2, 3, 4, 5))
        Assert.Equal({7930D, 138D, 4970D, 2960D, 37.33D, 0D, 45D}, Suma(f, "netto0", "ilosc0", "koszt0", "zysk0", "marza0", "RemStart", "RemEnd"))
        Assert.False(Form1.DTwynik.Columns.Contains("netto1")) ' no split: only "Razem okres"
        f.Close()
    End Sub

    <Fact>
    Public Sub GrupyKontrahentow_KwartalnieZPustymiWierszami()
        Dim f = Otworz("Zestawienie liczone dla kontrah. (pogrupopowane w.g. grupy kontrah.)", "kwartał")
        f.ch_PusteWiersze.Checked = True
        Wylicz(f)
        Assert.Equal(4, f.dgv.Rows.Count) ' group 3 "Dostawcy" without sales as well
        Assert.Equal({5230D, 2100D, 0D, 600D}, W("netto0", 1, 2, 3, 0))
        Assert.Equal({900D, 2380D, 0D, 1950D}, {W("netto1", 1)(0), W("netto2", 1)(0), W("netto3", 1)(0), W("netto4", 1)(0)})
        Assert.Equal({7930D, 1600D, 2680D, 1700D, 1950D}, Suma(f, "netto0", "netto1", "netto2", "netto3", "netto4"))
        Assert.Equal({"Razem okres", "I kw. 2024", "IV kw. 2024"}, {f.dgv.Columns("netto0").HeaderText, f.dgv.Columns("netto1").HeaderText, f.dgv.Columns("netto4").HeaderText})
        Assert.Equal("Wierszy: 4 / Razem: ", f.dgv2.Rows(0).Cells("adr_Nazwa").Value)
        f.Close()
    End Sub

    <Fact>
    Public Sub GrupyTowarow_PolroczeZRemanentem()
        Dim f = Otworz("Zestawienie liczone dla towarów (pogrupowane w.g. grupy towarów)", "półrocze")
        f.ch_ilosci.Checked = True
        f.ch_StanMag.Checked = True
        Wylicz(f)
        Assert.Equal(4, f.dgv.Rows.Count)
        Assert.Equal({3780D, 3600D, 250D, 300D}, W("netto0", 1, 2, 3, 0))
        Assert.Equal({2980D, 800D}, {W("netto1", 1)(0), W("netto2", 1)(0)})
        Assert.Equal({12D, 30D, 0D, 3D}, W("RemEnd", 1, 2, 3, 0))
        Assert.Equal({7930D, 138D, 4280D, 3650D, 45D}, Suma(f, "netto0", "ilosc0", "netto1", "netto2", "RemEnd"))
        f.Close()
    End Sub

    <Fact>
    Public Sub CechyTowarow_Rocznie()
        Dim f = Otworz("Zestawienie liczone dla towarów (pogrupowane w.g. cechy towarów)", "rok")
        Wylicz(f)
        Assert.Equal(4, f.dgv.Rows.Count)
        Assert.Equal({3080D, 250D, 700D, 3900D}, W("netto0", 1, 2, 3, 0))
        Assert.Equal(W("netto0", 1, 2, 3, 0), W("netto1", 1, 2, 3, 0))
        Assert.Equal("Rok 2024", f.dgv.Columns("netto1").HeaderText) ' net value alone: the period names the column
        Assert.Equal({7930D, 7930D}, Suma(f, "netto0", "netto1"))
        f.Close()
    End Sub

    <Fact>
    Public Sub Dokumenty_JedenOkresMimoPodzialu()
        Dim f = Otworz("Zestawienie dokumentów (bez podziału na okresy)", "miesiąc")
        Assert.False(f.lk_sumowanie.Visible)
        Wylicz(f)
        ' FS 6/2024 (status 2) and the order ZK 1/2024 are never in it.
        Assert.Equal({10, 12, 13, 15, 17, 18, 20, 22, 23}, Form1.DTwynik.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("dok_PlatnikId"))).OrderBy(Function(k) k).ToArray)
        Assert.Equal({950D, -50D, 700D, 900D, 300D, 1480D, 300D, 1400D, 1950D}, W("netto0", 10, 12, 13, 15, 17, 18, 20, 22, 23))
        Assert.Equal({"FS 4/2024", "BETA"}, {Form1.DTwynik.Rows.Find(22)("adr_Numer"), Form1.DTwynik.Rows.Find(22)("adr_Symbol")})
        Assert.Equal(#2024-09-20#, Form1.DTwynik.Rows.Find(22)("dok_DataZapl")) ' the last payment
        Assert.False(Form1.DTwynik.Columns.Contains("netto1"))
        Assert.Equal(7930D, Suma(f, "netto0")(0))
        f.Close()
    End Sub

    <Fact>
    Public Sub Okresy_MiesiecznieIPrzedzialyDat()
        Dim f = Otworz("Zestawienie okresów (tylko podsumowanie)", "miesiąc")
        Wylicz(f)
        Assert.Equal(1, f.dgv.Rows.Count)
        Assert.Equal({7930D, 950D, -50D, 700D, 900D, 300D, 1480D, 0D, 300D, 1400D, 0D, 1950D}, Enumerable.Range(0, 12).Select(Function(i) W("netto" & i, 1)(0)).ToArray)
        Assert.Equal("2024.11", f.dgv.Columns("netto11").HeaderText)
        Assert.Equal({7930D, 1950D}, Suma(f, "netto0", "netto11"))

        ' A list of date ranges: column 0 adds the ranges up.
        f.LOkres.PrzedzialDatLst.Add(New strPrzedzialDat(#2024-01-01#, #2024-03-31#))
        f.LOkres.PrzedzialDatLst.Add(New strPrzedzialDat(#2024-09-01#, #2024-11-15#))
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.PrzedzialDat)
        Wylicz(f)
        Assert.Equal({4950D, 1600D, 3350D}, {W("netto0", 1)(0), W("netto1", 1)(0), W("netto2", 1)(0)})
        Assert.Equal({"Razem przedziały", "2024-09-01 - 2024-11-15"}, {f.dgv.Columns("netto0").HeaderText, f.dgv.Columns("netto2").HeaderText})
        Assert.Equal({4950D, 3350D}, Suma(f, "netto0", "netto2"))
        f.Close()
    End Sub

    <Fact>
    Public Sub Opiekunowie_Tygodniowo()
        Dim f = Otworz("Zestawienie liczone dla opiekunów", "tydzień")
        Wylicz(f)
        Assert.Equal(3, f.dgv.Rows.Count)
        Assert.Equal({2380D, 4950D, 600D}, W("netto0", 2, 1, 0))
        ' Weeks run Monday to Sunday: week 3 is 2024-01-15..21 (FS 1/2024), week 11 is 2024-03-11..17 (FS 2/2024).
        Assert.Equal("2024-01-15 - 2024-01-21", f.dgv.Columns("netto3").HeaderText)
        Assert.Equal({950D, 0D, 700D}, {W("netto3", 2)(0), W("netto3", 1)(0), W("netto11", 1)(0)})
        Assert.Equal({7930D, 950D, 700D}, Suma(f, "netto0", "netto3", "netto11"))
        f.Close()
    End Sub

    <Fact>
    Public Sub PodajOkresy_GraniceTygodniMiesiecyKwartalowPolroczyLat()
        Dim f As New Form1
        Dim Okresy = Function(od As Date, doDaty As Date, przedzial As Form1.OkresyEnum, podsumowanie As Form1.OkresyPodsumowanie) As String()
                         Dim lista As List(Of Form1.OkresyStructure) = Wywolaj(f, "PodajOkresy", od, doDaty, przedzial, podsumowanie)
                         Return lista.Select(Function(o) o.Id & " " & o.DataOd.ToString("yyyy-MM-dd") & ".." & o.DataDo.ToString("MM-dd") & " " & o.Nazwa & " " & o.OkresId.ToString(Globalization.CultureInfo.InvariantCulture)).ToArray
                     End Function
        Dim Na = Form1.OkresyPodsumowanie.PodsumowanieNaPoczatku, Bez = Form1.OkresyPodsumowanie.BrakPodsumowania
        ' Weeks end on Sunday; the last one ends at the end date (its name keeps the whole week).
        Assert.Equal({"0 2024-01-03..01-16 Razem okres -10000", "1 2024-01-03..01-07 2024-01-03 - 2024-01-07 0", "2 2024-01-08..01-14 2024-01-08 - 2024-01-14 0", "3 2024-01-15..01-16 2024-01-15 - 2024-01-21 0"},
                     Okresy(#2024-01-03#, #2024-01-16#, Form1.OkresyEnum.Tydzien, Na))
        Assert.Equal({"0 2024-01-15..01-31 2024.01 1.2024", "1 2024-02-01..02-29 2024.02 2.2024", "2 2024-03-01..03-10 2024.03 3.2024"},
                     Okresy(#2024-01-15#, #2024-03-10#, Form1.OkresyEnum.Miesiac, Bez))
        Assert.Equal({"0 2023-11-15..12-31 IV kw. 2023 4.2023", "1 2024-01-01..03-31 I kw. 2024 1.2024", "2 2024-04-01..05-01 II kw. 2024 2.2024"},
                     Okresy(#2023-11-15#, #2024-05-01#, Form1.OkresyEnum.Kwartal, Bez))
        Assert.Equal({"0 2024-05-01..06-30 I pol.2024 1.2024", "1 2024-07-01..12-31 II pol.2024 2.2024"},
                     Okresy(#2024-05-01#, #2024-12-31#, Form1.OkresyEnum.PolRocze, Bez))
        Assert.Equal({"0 2023-06-01..12-31 Rok 2023 0", "1 2024-01-01..02-01 Rok 2024 0", "2 2023-06-01..02-01 Razem okres 100000"},
                     Okresy(#2023-06-01#, #2024-02-01#, Form1.OkresyEnum.Rok, Form1.OkresyPodsumowanie.PodsumowanieNaKoncu))
        Assert.Equal({"0 2024-03-10..03-10 2024-03-10 0"}, Okresy(#2024-03-10#, #2024-03-10#, Form1.OkresyEnum.Dzien, Bez))
        Assert.Equal({"0 2024-01-01..11-15 Razem okres -10000"}, Okresy(#2024-01-01#, #2024-11-15#, Form1.OkresyEnum.Brak, Na))
        Assert.Null(Wywolaj(f, "PodajOkresy", #2024-02-01#, #2024-01-31#, Form1.OkresyEnum.Miesiac, Bez))
        f.Dispose()
    End Sub
End Class
