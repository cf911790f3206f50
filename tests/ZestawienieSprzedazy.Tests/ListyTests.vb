''' <summary>
''' The pick lists of contractors (GT_KhList) and products (GT_TwList), opened by the link of a Wybor_OpcjiKhTw: the
''' main window's chosen companies (lk_Kontrahent, OpcFirma) filter Wylicz by the contractors ticked in the list
''' (figures: end of stubs/SqlServerStandIn/standin.sql); the option dialogs of the other filter links.
''' </summary>
Public Class ListyTests

    ''' <summary>
    ''' Clicks the link while odpowiedz works the list window it opens; any other window (a message) is closed and its text
    ''' kept in Komunikaty. The list is modal, so the fixture's own answering (Esc) is paused meanwhile, or it would close
    ''' the list first. A failure inside odpowiedz closes the list and is thrown here.
    ''' </summary>
    Private Shared Sub KliknijLink(lk As LinkLabel, odpowiedz As Action(Of Form))
        Dim blad As Exception = Nothing
        KliknijIOdpowiedz(Sub() Wywolaj(lk, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(lk.Links(0))),
                          Function(okno)
                              If TypeOf okno Is GT_KhList OrElse TypeOf okno Is GT_TwList Then
                                  ' Worked outside this tick, so that the tick can still close the messages the list shows.
                                  okno.BeginInvoke(Sub()
                                                       Try
                                                           odpowiedz(okno)
                                                       Catch ex As Exception
                                                           blad = ex
                                                       End Try
                                                       If okno.Visible Then okno.Close()
                                                   End Sub)
                              Else
                                  Komunikaty.Add(okno.Text & ": " & String.Join(" ", okno.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                  okno.Close()
                              End If
                              Return True
                          End Function)
        If blad IsNot Nothing Then Throw New Exception(String.Join(" | ", Komunikaty), blad)
    End Sub

    ''' <summary>In a list window with its F8 search bar open: search for tekst, then a click on the tick box of the one row left.</summary>
    Private Shared Sub Zaznacz(okno As Form, tekst As String)
        Dim dgv As DataGridView = Pole(okno, "dgv_dok")
        Pole(okno, "tx_F8").Text = tekst
        Pole(okno, "bt_F8_OK").PerformClick()
        Assert.Equal(1, dgv.Rows.Count)
        dgv.CurrentCell = dgv.Rows(0).Cells("Symbol")
        Wywolaj(dgv, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(dgv.Columns("Zaznacz").Index, 0, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Assert.True(CBool(dgv.Rows(0).Cells("Zaznacz").Value))
    End Sub

    <Fact>
    Public Sub Kontrahenci_WybraniZListy_FiltrujaZestawienie()
        Dim f = Uruchom()
        f.LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.DowolnyOkres, #2024-01-01#, #2024-11-15#)
        f.OpcMag.ZaznaczID(-1)
        CType(Pole(f.cmbM_CoLiczyc, "LMnu"), ContextMenuStrip).Items.Cast(Of ToolStripItem).First(Function(p) p.Text = "Zestawienie liczone dla kontrahentów").PerformClick()
        KliknijLink(f.lk_Kontrahent,
                    Sub(lista)
                        Wywolaj(lista, "OnKeyDown", New KeyEventArgs(Keys.F8))
                        Zaznacz(lista, "Alfa")
                        Wywolaj(lista, "OnKeyDown", New KeyEventArgs(Keys.F5)) ' loads the list again: the ticks start over
                        Zaznacz(lista, "Alfa")
                        Zaznacz(lista, "Kraków") ' BETA's town
                        Pole(lista, "bt_Ok").PerformClick()
                    End Sub)
        Assert.Equal({1, 2}, f.OpcFirma.ZaznaczoneID)
        Kliknij(f.bt_wylicz)
        Assert.Equal({(1, 2380D), (2, 2100D)}, Form1.DTwynik.Rows.Cast(Of DataRow).Select(Function(r) (CInt(r("dok_PlatnikId")), CDec(r("netto0")))).OrderBy(Function(w) w.Item1).ToArray)
        f.Close()
    End Sub

    ''' <summary>The main window has no product link: a Wybor_OpcjiKhTw for products is put on a link of its own, showing the
    ''' chosen products by symbol.</summary>
    <Fact>
    Public Sub Towary_WybraneZListy()
        Dim f = Uruchom()
        Dim lk As New LinkLabel With {.Text = "Towar"}
        f.Controls.Add(lk)
        Dim towary As New Wybor_OpcjiKhTw
        Assert.True(towary.Init(lk, f, "Wybierz towar", Form1.Myconn.SqlConn, Wybor_OpcjiKhTw.enumRodzajListy.Towary, PoleNazwyDoLinka:="tw_symbol"))
        KliknijLink(lk,
                    Sub(lista)
                        Wywolaj(lista, "OnKeyDown", New KeyEventArgs(Keys.F8))
                        Wywolaj(lista, "OnKeyDown", New KeyEventArgs(Keys.F5))
                        Zaznacz(lista, "Cement")
                        Pole(lista, "bt_Ok").PerformClick()
                    End Sub)
        Assert.Equal({3}, towary.ZaznaczoneID)
        Assert.Equal("CEMENT25 ▼", lk.Text)
        f.Close()
    End Sub

    ''' <summary>
    ''' The option dialog of a filter link (fm_wybor_opcji for the contractors' features, fm_wybor_opcji_Dok for the documents)
    ''' with its F8 filter: a tick on a row that the filter hides stays, an untick on a row chosen before stays when the filter
    ''' closes, and OK takes the ticks of every row, shown or not.
    ''' </summary>
    <Fact>
    Public Sub Opcje_FiltrF8_ZachowujeZaznaczeniaIOdznaczenia()
        Dim f = Uruchom()
        Dim zaznaczone As String() = Nothing
        ' Ticks dodaj, filters to pokaz (dodaj hidden), unticks the one row shown and closes the filter; then filters to
        ' pokaz again and presses OK.
        Dim Wybierz = Sub(lk As LinkLabel, dodaj As String, pokaz As String)
                          KliknijIOdpowiedz(Sub() Wywolaj(lk, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(lk.Links(0))),
                                            Function(okno)
                                                Dim lista As CheckedListBox = Pole(okno, "chl_opcje")
                                                lista.SetItemChecked(lista.Items.IndexOf(dodaj), True)
                                                For Each zamknij In {False, True}
                                                    Wywolaj(okno, "OnKeyDown", New KeyEventArgs(Keys.F8))
                                                    Pole(okno, "tx_F8").Text = pokaz
                                                    Pole(okno, "bt_F8_OK").PerformClick()
                                                    If zamknij Then Exit For
                                                    lista.SetItemChecked(0, False)
                                                    Pole(okno, "bt_F8_Zamknij").PerformClick()
                                                    zaznaczone = lista.CheckedItems.Cast(Of String).ToArray
                                                Next
                                                Pole(okno, "bt_OK").PerformClick()
                                                Return True
                                            End Function)
                      End Sub
        f.OpcKhCecha.ZaznaczID(New Integer() {1}) ' VIP
        Wybierz(f.lk_KhCecha, "Eksport", "VIP")
        Assert.Equal({"Eksport"}, zaznaczone)
        Assert.Equal({3}, f.OpcKhCecha.ZaznaczoneID)

        f.OpcDokWybor.ZaznaczID(&H20000) ' FS
        Wybierz(f.lk_Dokumenty, "FSd - Faktura Sprzedaży detaliczna", "FS - F")
        Assert.Equal({"FSd - Faktura Sprzedaży detaliczna"}, zaznaczone)
        Assert.Equal({&H20001}, f.OpcDokWybor.ZaznaczoneID)
        f.Close()
    End Sub
End Class
