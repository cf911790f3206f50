Imports System.IO
Imports OfficeOpenXml

''' <summary>
''' What a user does with a computed summary: print, copy, Excel, the F8 filter, the photo window, colours.
''' Each test starts the program and computes the sales per product (or per contractor) of 2024-01-01..2024-11-15.
''' </summary>
Public Class WynikTests

    ''' <summary>co: the menu entry of "Zestawienie liczone dla ..." (1 contractors, 2 products, 5 products by feature).</summary>
    Private Function Wylicz(co As Integer, Optional koloruj As Boolean = False) As Form1
        Dim f = Uruchom()
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, #2024-11-15#)
        f.OpcMag.ZaznaczID(-1) ' warehouse "dowolny", as picked in the lk_mag menu
        f.cmbM_CoLiczyc.WybierzOpcjeID(co)
        f.ch_koloruj.Checked = koloruj
        Kliknij(f.bt_wylicz)
        Komunikaty.Clear()
        Return f
    End Function

    <Fact>
    Public Sub Drukuj_DrukujeWszystkieWierszeISume()
        Dim f = Wylicz(2)
        f.pg1.Value = 0
        Kliknij(f.bt_drukuj)
        Assert.Empty(Komunikaty) ' no "Błąd drukowania"
        Assert.Equal(f.pg1.Maximum, f.pg1.Value) ' 6 products and the totals row were laid out on the pages
        ' The bar keeps the range that the computation counts on: computing again gives the same summary.
        Kliknij(f.bt_wylicz)
        Assert.Empty(Komunikaty)
        Assert.Equal(7930D, D(Form1.razem.Rows(0)("netto0")))
        f.Close()
    End Sub

    <Fact>
    Public Sub Kopiuj_SiatkaWierszIKomorkaDoSchowka()
        Dim f = Wylicz(2)
        Kliknij(f.KopujGridMenuItem)
        Dim wiersze = Clipboard.GetText.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(8, wiersze.Length) ' header, 6 products, totals
        Dim razem = Array.IndexOf(wiersze(0).Split(vbTab), "Razem okres")
        Assert.StartsWith("Symbol towaru" & vbTab & "Nazwa towaru", wiersze(0))
        Assert.Equal(3080D.ToString("###,###,###,##0.00"), wiersze.First(Function(w) w.StartsWith("WIERTARKA" & vbTab & "Wiertarka udarowa 800W")).Split(vbTab)(razem))
        Assert.Equal(7930D.ToString("###,###,###,##0.00"), wiersze(7).Split(vbTab)(razem))

        Dim wiertarka As DataGridViewRow = f.dgv.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells("adr_Symbol").Value = "WIERTARKA")
        f.dgv.ClearSelection()
        wiertarka.Selected = True
        Kliknij(f.KopujRowMenuItem)
        wiersze = Clipboard.GetText.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(2, wiersze.Length)
        Assert.StartsWith("WIERTARKA" & vbTab, wiersze(1))

        f.dgvClickedCell = wiertarka.Cells("netto0")
        Kliknij(f.KopujCellMenuItem)
        Assert.Equal(3080D.ToString("###,###,###,##0.00"), Clipboard.GetText)
        f.Close()
    End Sub

    <Fact>
    Public Sub ZapiszExcel_WierszeSumaIFormaty()
        Dim f = Wylicz(2, koloruj:=True)
        Dim plik As New FileInfo(Path.Combine(Path.GetTempPath, "WynikTests.xlsx"))
        If plik.Exists Then plik.Delete()
        Assert.True(Wywolaj(f, "ZapiszExcelZestawienieZSuma", f.dgv, f.dgv2, plik))
        Using p As New ExcelPackage(plik)
            Dim ws = p.Workbook.Worksheets("Arkusz1")
            Dim kol = Function(naglowek As String) Enumerable.Range(1, ws.Dimension.End.Column).First(Function(k) ws.Cells(1, k).Text = naglowek)
            Dim razem = kol("Razem okres"), luty = kol("2024.02")
            Assert.Equal(1, kol("Symbol towaru"))
            Assert.True(ws.Row(1).Style.Font.Bold)
            Assert.Equal(8, ws.Dimension.End.Row) ' header, 6 products, totals
            Dim wiertarka = Enumerable.Range(2, 6).First(Function(r) ws.Cells(r, 1).Text = "WIERTARKA")
            Assert.Equal(3080D, CDec(ws.Cells(wiertarka, razem).Value))
            Assert.Equal("FFFFB6C1", ws.Cells(wiertarka, luty).Style.Fill.BackgroundColor.Rgb) ' LightPink, as in the grid
            Assert.Equal(7930D, CDec(ws.Cells(8, razem).Value))
            Assert.True(ws.Cells(8, razem).Style.Font.Bold)
            Assert.Equal("@", ws.Column(1).Style.Numberformat.Format)
            Assert.Equal("#,##0.00", ws.Column(razem).Style.Numberformat.Format)
            Assert.Equal("Zestawienie Sprzedaży za okres:  2024-01-01 - 2024-11-15", p.Workbook.Properties.Title)
        End Using
        f.Close()
    End Sub

    <Fact>
    Public Sub FiltrF8_ZostawiaPasujaceIZnikaPoZamknieciu()
        Dim f = Wylicz(1, koloruj:=True)
        Kliknij(f.F8FiltrDanychToolStripMenuItem)
        Assert.True(f.tx_left_filtr.Visible)
        f.tx_left_filtr.Text = "gdańsk"
        Kliknij(f.bt_left_filtr_ok)
        Assert.Equal({"ALFA", "KOWALSKA"}, f.dgv.Rows.Cast(Of DataGridViewRow).Select(Function(w) CStr(w.Cells("adr_Symbol").Value)).OrderBy(Function(s) s))
        Dim alfa As DataGridViewRow = f.dgv.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells("adr_Symbol").Value = "ALFA")
        Assert.Equal(System.Drawing.Color.LightPink, alfa.Cells("netto2").Style.BackColor) ' colours kept: -50 after 950
        Kliknij(f.bt_left_filtr_cancel)
        Assert.False(f.tx_left_filtr.Visible)
        Assert.True(f.lk_Kontrahent.Visible) ' the text filter hid it while open
        Assert.Equal(5, f.dgv.Rows.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub Zdjecie_PokazujeZdjecieWybranegoTowaru()
        Dim f = Wylicz(2)
        Dim wiersz = Function(s As String) f.dgv.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells("adr_Symbol").Value = s)
        f.dgv.CurrentCell = wiersz("PALETA").Cells("adr_Symbol")
        f.ch_Zdjecie.Checked = True
        Assert.NotNull(f.fmZdj)
        Assert.True(f.Enabled) ' the rows can still be chosen while the photo is shown
        f.dgv.CurrentCell = wiersz("WIERTARKA").Cells("adr_Symbol")
        Application.DoEvents()
        Assert.Equal(New System.Drawing.Size(16, 16), f.fmZdj.picBox.Image.Size)
        f.dgv.CurrentCell = wiersz("SZLIFIERKA").Cells("adr_Symbol")
        Application.DoEvents()
        Assert.Null(f.fmZdj.picBox.Image)
        f.ch_Zdjecie.Checked = False
        f.Close()
    End Sub

    <Fact>
    Public Sub Koloruj_ZmianyWzgledemPoprzedniegoMiesiacaTakzePoSortowaniu()
        Dim f = Wylicz(2, koloruj:=True)
        f.dgv.Sort(f.dgv.Columns("netto0"), ComponentModel.ListSortDirection.Descending)
        Dim wiertarka As DataGridViewRow = f.dgv.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells("adr_Symbol").Value = "WIERTARKA")
        Assert.Equal(System.Drawing.Color.LightPink, wiertarka.Cells("netto2").Style.BackColor) ' February 0 after January 600
        Assert.Equal(System.Drawing.Color.LightGreen, wiertarka.Cells("netto4").Style.BackColor) ' April 900 after March 0
        Assert.True(wiertarka.Cells("netto3").Style.BackColor.IsEmpty) ' no sales in either month
        Assert.Equal(System.Drawing.Color.LightPink, f.dgv2.Rows(0).Cells("netto2").Style.BackColor) ' totals: -50 after 950
        f.Close()
    End Sub

    <Fact>
    Public Sub Siatki_SzerokoscKolumnySumyZaSiatka()
        ' Mono scrolls a grid only from its own scroll bar (HorizontalScrollingOffset only stores the number), so the
        ' shared horizontal scrolling of dgv_Scroll/dgv2_Scroll cannot be seen here; the widths follow.
        Dim f = Wylicz(1)
        f.dgv.Columns("netto3").Width = 160
        Assert.Equal(160, f.dgv2.Columns("netto3").Width)
        f.Close()
    End Sub

    <Fact>
    Public Sub Informacja_OZestawieniuWgCech()
        Dim f = Wylicz(5)
        Assert.True(f.pb_przeczytaj.Visible)
        Wywolaj(f, "pb_przeczytaj_Click", f.pb_przeczytaj, EventArgs.Empty)
        Assert.Contains(Komunikaty, Function(k) k.Contains("obrót dla Promocji"))
        f.Close()
    End Sub
End Class
