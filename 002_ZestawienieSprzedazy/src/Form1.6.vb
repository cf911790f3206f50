Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub bt_wylicz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_wylicz.Click
        Dim lenb As Integer
        Dim okres As OkresyEnum
        Dim constrzest As OkresyStructure

        constrzest = Nothing
        Dim sqlRazem As String = ""
        Dim wystawil_warunek As String = ""
        Dim sqlSelect As String
        Dim sqlSelectPola As String
        Dim sql_Select_From As String
        Dim sql_Where As String
        Dim sql_GroupBy As String
        Dim sqlOrder As String
        Dim sPlatnikSQL As String
        Dim uzywaneKolumnySuma As String = ""
        Dim firmy_warunek As String = ""

        Dim bbDK As Date
        Dim bbdat As Date

        Dim pola_wl As List(Of PolaWlasne) = Nothing
        Dim zaz As Boolean
        Dim i As Integer
        Dim ildok_proz As Integer
        Dim whTmpDokIL As Integer
        Dim whTmpNetto As Decimal   'netto
        Dim whTmpIL As Decimal      'ilosci
        Dim whTmpKOSZT As Decimal   'koszt
        Dim whTmpZYSK As Decimal    'zyski
        Dim whTmpProwizja As Decimal

        Dim GridSP As New DataTable
        Dim GridSpRowSpr As DataRow
        Dim GridtmpRow As DataRow
        Dim firstRow As DataRow

        Dim sprzedaz_grup As Boolean
        Dim czy_jest_dok_razem As Boolean
        Dim czy_jest_dok_sp As Boolean
        Dim czy_jest_dok_zak As Boolean
        Dim czy_jest_dok_wz As Boolean
        Dim czy_jest_dok_pz As Boolean
        Dim czy_mamy_dok_przesun As Boolean
        Dim czyj_dzien As Boolean
        Dim czyj_BG As Boolean
        Dim czyj_MG As Boolean
        Dim opt_ZT As Boolean
        Dim opt_MPP As Boolean
        Dim czy_liczyc_kosztSprzedazy As Boolean
        Dim czy_rok_rok As Boolean
        Dim czyj_okres_sprz As Boolean

        Dim ostIndex As Integer
        Dim GridSpr As New DataTable
        Dim czyj_Platnosc_sprz As String = "dok_PlatnikId"

        Dim wartNetto_proz As Decimal
        Dim ilosc_proz As Decimal
        Dim koszt_proz As Decimal
        Dim zysk_proz As Decimal
        Dim prow_proz As Decimal

        Dim kolejka As Boolean = False
        Dim PominProwizjeObrot As Decimal

        Dim filtr_nazwy As String()
        Dim filtr_nazwa As String
        Dim wierszGrid As DataGridViewRow

        sqlSelect = ""
        sPlatnikSQL = ""

        ' DoEvents is pumped during calculation, so a second click could re-enter this
        ' handler. Liczone blocks that.
        If Liczone Then
            TipShowUni(bt_wylicz, ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            If LOkres.DataOd > LOkres.DataDo Then
                TipShowUni(lk_Okres, ToolTip1, "Błędny zakres dat", True, 1.5D)
            Else

                ' Commission mode 1 needs the profit column and mode 2 needs the net value
                ' column.
                If ch_prowizja.Checked AndAlso cmbM_Prowizja.WybraneId = 1 AndAlso Not ch_zysk.Checked Then
                    TipShowUni(ch_zysk, ToolTip1, "Zaznacz liczenie Zysku", True, 1.5D)
                    Exit Sub
                ElseIf ch_prowizja.Checked AndAlso cmbM_Prowizja.WybraneId = 2 AndAlso Not ch_Netto.Checked Then
                    TipShowUni(ch_Netto, ToolTip1, "Zaznacz liczenie Wart. Netto", True, 1.5D)
                    Exit Sub
                ElseIf Demo Then
                    If SprawdzNip(Myconn.SqlConn, okNip, False, Nothing) = False Then
                        If LOkres.DataOd > DemoDataMax Or LOkres.DataDo > DemoDataMax Then
                            TipShowUni(bt_wylicz, ToolTip1, "Przekroczone ograniczenia dat wersji DEMO", True, 1.5D)
                            Exit Sub
                        End If
                    End If
                End If

                ' The turnover threshold for commission applies only to case 7 with its
                ' checkbox. Otherwise 0 is passed.
                If cmb_co_liczyc_ID = 7 AndAlso ch_PominProwizjeObrot.Checked Then
                    PominProwizjeObrot = num_PominProwizjeObrot.Value
                Else
                    PominProwizjeObrot = 0
                End If

                czy_liczyc_kosztSprzedazy = False
                czyj_BG = False
                czyj_MG = False
                opt_MPP = False
                opt_ZT = False
                ' Cost data is needed for cost, profit and margin alike.
                If ch_koszt.Checked OrElse ch_zysk.Checked OrElse ch_marza.Checked Then
                    czy_liczyc_kosztSprzedazy = True
                    If ch_zysk.Checked OrElse ch_marza.Checked Then
                        If ch_PominUslJedn.Checked Then
                            opt_MPP = True
                        End If
                        ' Transport exclusion applies only while its checkbox is visible.
                        If ch_PominZyskTransport.Checked AndAlso ch_PominZyskTransport.Visible Then
                            opt_ZT = True
                        End If
                    End If
                End If

                czyj_dzien = LOkres.PrzedzialDat

                ' The document list (case 5) never gets coloring or pre-filled empty rows.
                If cmb_co_liczyc_ID = 5 Then
                    czyj_BG = False
                    czyj_MG = False
                Else
                    czyj_BG = ch_koloruj.Checked
                    czyj_MG = ch_PusteWiersze.Checked
                End If

                ' Case 6 has no dictionary list to pre-fill.
                If cmb_co_liczyc_ID = 6 Then
                    czyj_MG = False
                End If

                ' Every filter list needs at least one selection. An empty list would produce
                ' an empty IN () in the SQL below.
                If OpcMag.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_mag, ToolTip1, "Wybierz magazyn", True, 1.5D)
                    Exit Sub
                End If

                If OpcKhGrupa.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_KhGrupa, ToolTip1, "Wybierz grupę", True, 1.5D)
                    Exit Sub
                End If

                If OpcTwGrupa.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_TwGrupa, ToolTip1, "Wybierz grupę", True, 1.5D)
                    Exit Sub
                End If
                If CzyJestModel Then
                    If OpcTwModel.ZaznaczoneID.Length = 0 Then
                        TipShowUni(lk_TwModel, ToolTip1, "Wybierz model", True, 1.5D)
                        Exit Sub
                    End If
                End If

                ' A company filter is built only when the picker is enabled and "any" is not
                ' chosen.
                If lk_Kontrahent.Enabled Then
                    If OpcFirma.ZaznaczoneID.Length = 0 Then
                        TipShowUni(lk_Kontrahent, ToolTip1, "Wybierz Firmy", True, 1.5D)
                        Exit Sub
                    Else
                        If Not OpcFirma.IsDowolneChecked Then
                            firmy_warunek = OpcFirma.ZaznaczoneIdSQLStr
                        End If
                    End If
                End If

                If OpcKhCecha.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_KhCecha, ToolTip1, "Wybierz cechę", True, 1.5D)
                    Exit Sub
                End If

                If OpcWojewodztwo.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_Wojewodztwo, ToolTip1, "Wybierz województwo", True, 1.5D)
                    Exit Sub
                End If

                If OpcTwCecha.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_TwCecha, ToolTip1, "Wybierz cechę", True, 1.5D)
                    Exit Sub
                End If

                If OpcTwRodzaj.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_TwRodzaj, ToolTip1, "Wybierz rodzaj", True, 1.5D)
                    Exit Sub
                End If

                If lk_OpiekunKh.Visible Then
                    If OpcOpiekun.ZaznaczoneID.Length = 0 Then
                        TipShowUni(lk_OpiekunKh, ToolTip1, "Wybierz opiekuna", True, 1.5D)
                        Exit Sub
                    End If
                End If

                If Not ch_Netto.Checked AndAlso Not ch_koszt.Checked AndAlso Not ch_ilosci.Checked AndAlso Not ch_zysk.Checked AndAlso Not ch_marza.Checked AndAlso Not ch_StanMag.Checked Then
                    TipShowUni(bt_wylicz, ToolTip1, "Nie ma co liczyć", True, 1.5D)
                    Exit Sub
                Else

                    czy_jest_dok_sp = False
                    czy_jest_dok_zak = False
                    czy_jest_dok_wz = False
                    czy_jest_dok_pz = False

                    czy_jest_dok_razem = False

                    For Each idTmp In OpcDokWybor.ZaznaczoneID

                        If GTTypDokumentu(idTmp) = 15 Or GTTypDokumentu(idTmp) = 16 Then
                            czy_jest_dok_razem = True
                        End If

                        If ListDokSp.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_sp = True
                        End If

                        If ListDokZak.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_zak = True
                        End If

                        If ListDokWz.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_wz = True
                        End If

                        If ListDokPz.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_pz = True
                        End If

                    Next

                    ' Transfer documents change how amounts are signed and how cost is taken
                    ' in the SELECT below.
                    czy_mamy_dok_przesun = czy_jest_dok_pz Or czy_jest_dok_wz

                    ' Types 15 and 16 use the document-and-position source built below. They
                    ' cannot be combined with any of the four typed views.
                    If czy_jest_dok_sp Or czy_jest_dok_zak Or czy_jest_dok_pz Or czy_jest_dok_wz Then
                        If czy_jest_dok_razem Then
                            TipShowUni(lk_Dokumenty, "Nie mogą być jednocześnie wybrane dokumenty i zamówienia", True, 1.5D)
                            Exit Sub
                        End If
                    End If

                    ' Each Boolean And 1 gives 1 for True and 0 for False, so the sum counts
                    ' the selected kinds. For example, sales plus warehouse issue gives 2 and
                    ' is rejected.
                    If (czy_jest_dok_sp And 1) + (czy_jest_dok_zak And 1) + (czy_jest_dok_pz And 1) + (czy_jest_dok_wz And 1) > 1 Then
                        TipShowUni(lk_Dokumenty, "Nie mogą być jednocześnie wybrane różne rodzaje dokumentów: sprzedaży / dokumenty zakupu / przyjęcia magazynowego / wydania magazynowego", True, 1.5D)
                        Exit Sub
                    End If

                    If czy_jest_dok_razem Then
                        ' The document-and-position source has no payment data. Payment-date
                        ' periods, paid-only profit and paid-only filtering are rejected for
                        ' it.
                        If cmbM_Okres.WybraneId = 2 OrElse cmbM_ZyskDok.WybraneId > 1 OrElse cmbM_PlatnoscDok.WybraneId > 1 Then
                            blad("Nie można wybierać liczenia zestawień i uzależniać ich od daty płatności. Do zamówień nie ma daty płatności !!!", Nothing, Nothing, Nothing)
                            Exit Sub
                        End If
                    End If

                    ' Range mode needs at least one range and does not work with the document
                    ' list.
                    If LOkres.PrzedzialDat AndAlso LOkres.PrzedzialDatLst.Count = 0 Then
                        TipShowUni(lk_Okres, "Brak podanych przedziałów dat", True, 1.5D)
                        Exit Sub
                    End If

                    If LOkres.PrzedzialDat AndAlso cmb_co_liczyc_ID = 5 Then
                        TipShowUni(lk_Okres, "Przedziałów dat nie jest obsługiwany z tym zestawieniem", True, 1.5D)
                        Exit Sub
                    End If

                    ' Liczone is set only after all checks pass. Every earlier exit leaves it
                    ' false.
                    Liczone = True

                    bt_przerwij.Visible = True
                    lk_kopiuj.Visible = False

                    ' The photo option is switched off during calculation. Its state is kept
                    ' in zaz and restored only for the product report.
                    zaz = ch_Zdjecie.Checked
                    If ch_Zdjecie.Visible AndAlso ch_Zdjecie.Checked Then
                        ch_Zdjecie.Checked = False
                        Application.DoEvents()
                    End If

                    TrwaLiczenie(False)

                    Application.DoEvents()

                    Select Case cmbM_sumowanie.WybraneId
                        Case -2
                            okres = OkresyEnum.Brak
                        Case 1
                            okres = OkresyEnum.Tydzien
                        Case 2
                            okres = OkresyEnum.Miesiac
                        Case 3
                            okres = OkresyEnum.Kwartal
                        Case 4
                            okres = OkresyEnum.PolRocze
                        Case 5
                            okres = OkresyEnum.Rok
                        Case 6
                            okres = OkresyEnum.Dzien
                        Case Else
                            ' Unknown choices give okres 0.
                            okres = 0

                    End Select

                    dgv2.DataSource = Nothing
                    dgv2.Rows.Clear()
                    dgv2.Columns.Clear()
                    dgv.DataSource = Nothing
                    dgv.Rows.Clear()
                    dgv.Columns.Clear()
                    razem.Clear()
                    razem.Columns.Clear()
                    razem.Rows.Clear()
                    DTwynik.PrimaryKey = Nothing
                    DTwynik.Columns.Clear()
                    DTwynik.Rows.Clear()
                    If LOkres.PrzedzialDat Then
                        okresy.Clear()
                        bbDK = New Date(2099, 12, 31)
                        bbdat = New Date(1900, 1, 2)

                        ' bbDK becomes the earliest start and bbdat the latest end of all
                        ' ranges, starting from the 2099 and 1900 sentinels. For example,
                        ' ranges 01.03–31.03 and 01.01–15.01 give 01.01 and 31.03. These dates
                        ' head and drive the two stock-count columns.
                        For Each dat In LOkres.PrzedzialDatLst
                            If dat.DataOd < bbDK Then bbDK = dat.DataOd
                            If dat.DataDo > bbdat Then bbdat = dat.DataDo
                        Next

                        ' Range mode puts a "Razem przedziały" entry at index 0 with
                        ' placeholder dates. For date-filtered reports its own query covers
                        ' only that one day, so its columns are filled by adding the later
                        ' ranges.
                        constrzest.Id = 1
                        constrzest.DataOd = New Date(1900, 1, 2)
                        constrzest.DataDo = New Date(1900, 1, 2)
                        constrzest.Nazwa = "Razem przedziały"
                        constrzest.OkresId = -1
                        okresy.Add(constrzest)

                        For Each dat In LOkres.PrzedzialDatLst
                            lenb = okresy.Count
                            constrzest.Id = lenb + 1
                            constrzest.DataOd = dat.DataOd
                            constrzest.DataDo = dat.DataDo
                            constrzest.Nazwa = dt2str(dat.DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(dat.DataDo, Daty2StrEnum.Dt2StrPolska)
                            constrzest.OkresId = 1
                            okresy.Add(constrzest)
                        Next
                    Else
                        ' The document list always uses one period covering the whole date
                        ' range.
                        If cmb_co_liczyc_ID = 5 Then
                            constrzest.DataOd = LOkres.DataOd
                            constrzest.DataDo = LOkres.DataDo
                            constrzest.Id = 1
                            constrzest.OkresId = 1
                            constrzest.Nazwa = ""
                            okresy.Clear()
                            okresy.Add(constrzest)

                        Else
                            bbDK = LOkres.DataOd
                            bbdat = LOkres.DataDo

                            okresy = PodajOkresy(LOkres.DataOd, LOkres.DataDo, okres, OkresyPodsumowanie.PodsumowanieNaPoczatku)
                            ' Year-over-year ordering applies only to month, quarter,
                            ' half-year and year periods.
                            If okres = OkresyEnum.Miesiac OrElse okres = OkresyEnum.Kwartal OrElse okres = OkresyEnum.PolRocze OrElse okres = OkresyEnum.Rok Then
                                If ch_rok_rok.Visible AndAlso ch_rok_rok.Checked Then
                                    ' Sorting by OkresId puts periods with the same OkresId
                                    ' next to each other. The coloring below then compares a
                                    ' column only with its neighbour of the same OkresId.
                                    okresy.Sort(Function(x, y) x.OkresId.CompareTo(y.OkresId))
                                    kolejka = True

                                End If
                            End If
                        End If

                    End If

                    If okresy IsNot Nothing Then

                        uzywaneKolumnySuma = ""
                        Select Case cmb_co_liczyc_ID
                            Case 0
                                pola_wl = KhPola
                            Case 1, 10
                                pola_wl = TwPola
                            Case 2
                                pola_wl = GKhPola
                            Case 3
                                pola_wl = GTwPola
                            Case 4
                                pola_wl = CTwPola
                            Case 5
                                ' Document field 11 gets width 230 when KhPola field 11 is
                                ' chosen or field 14 is not. Field 21 gets width 230 when
                                ' field 14 is chosen. A negative TypPola hides the column (see
                                ' the width and visibility rules below).
                                czy_rok_rok = (JestWybranePole(11, KhPola) OrElse Not JestWybranePole(14, KhPola))
                                czyj_okres_sprz = JestWybranePole(14, KhPola)
                                For Each pwl In DokPola
                                    If pwl.IDPola = 11 Then
                                        pwl.TypPola = 230 * If(czy_rok_rok, 1, -1)
                                    End If
                                    If pwl.IDPola = 21 Then
                                        pwl.TypPola = 230 * If(czyj_okres_sprz, 1, -1)
                                    End If
                                Next

                                pola_wl = DokPola
                            Case 6
                                pola_wl = OkrPola
                            Case 7
                                pola_wl = OpkPola
                            Case 8
                                If czy_jest_dok_zak Or czy_jest_dok_pz Then
                                    pola_wl = OdebPola
                                Else
                                    pola_wl = WystPola
                                End If

                            Case 9, 11
                                pola_wl = MagPola
                            Case 12
                                pola_wl = ProdPola
                            Case 13
                                pola_wl = BKhPola
                            Case 14
                                pola_wl = RKhPola
                        End Select

                        ' The summary template returns one row whose typed NULL, empty and
                        ' zero casts fix every column's type. DTwynik is cloned from it, so
                        ' each result column gets its type from this query. Key -100 marks the
                        ' totals row, which lives in the separate razem table.
                        sqlRazem = "SELECT cast (-100 as int) as dok_PlatnikId"

                        For Each polwl In pola_wl

                            ' The same visibility test (TypPola > 0, or IDPola from 10 to 19)
                            ' is used wherever columns are built, selected, copied or grouped.
                            ' Any change must be made everywhere, or the template, the queries
                            ' and the row copy stop agreeing on column names.
                            If (polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20)) Then

                                If polwl.PoleSQL.Contains("dok_Data") Then
                                    sqlRazem &= ", cast (NULL as DateTime) as " & polwl.PoleSQL
                                ElseIf polwl.PoleSQL.Contains("pwd_Data") Then
                                    sqlRazem &= ", cast (NULL as DateTime) as " & polwl.PoleSQL
                                ElseIf polwl.PoleSQL.Contains("pwd_Liczba") Then
                                    sqlRazem &= ", cast (NULL as int) as " & polwl.PoleSQL
                                ElseIf polwl.PoleSQL.Contains("pwd_Kwota") Then
                                    sqlRazem &= ", cast (NULL as money) as " & polwl.PoleSQL
                                Else
                                    sqlRazem &= ", cast ('' as varchar) as " & polwl.PoleSQL
                                End If

                            End If
                        Next

                        ' Stock-count columns exist only for product and product-group reports
                        ' with quantity and stock checked.
                        If ch_ilosci.Checked AndAlso ch_StanMag.Checked Then

                            If cmb_co_liczyc_ID = 1 OrElse cmb_co_liczyc_ID = 3 Then
                                sqlRazem &= ", 0 as RemStart, 0 as RemEnd"
                            End If
                        End If

                        For i = 0 To okresy.Count - 1

                            ' Each period i adds seven money columns with index suffix i. For
                            ' example, three periods give netto0 to ildok2, 21 columns. All
                            ' later code finds period values by these exact names.
                            sqlRazem &= "," & NewLine(1) & "cast (0 as money) as netto" & i.ToString & ", cast (0 as money) as ilosc" & i.ToString & ", cast (0 as money) as koszt" & i.ToString & ", cast (0 as money) as zysk" & i.ToString & ", cast (0 as money) as marza" & i.ToString & ", cast (0 as money) as prowizja" & i.ToString & ", cast (0 as money) as ildok" & i.ToString

                        Next
                        ' The template query returns one row, which becomes the totals row
                        ' firstRow.
                        If Not sql_Select(Myconn.SqlConn, True, razem, sqlRazem, "Błąd tworzenia podsumowania", Nothing, 25 * 60, Nothing) Then
                            TipShowUni(bt_wylicz, ToolTip1, "Błąd", True, 1.5D)
                            Exit Sub
                        End If

                        ' The clone copies the structure but not the template row.
                        ' dok_PlatnikId becomes the primary key so that Rows.Find can merge
                        ' rows across periods.
                        DTwynik = razem.Clone
                        dgv2.DataSource = razem
                        firstRow = razem.Rows(0)

                        column1 = DTwynik.Columns("dok_PlatnikId")
                        pmk1(0) = column1
                        DTwynik.PrimaryKey = pmk1

                        ' Binding can fail when there are too many columns. The interface is
                        ' then restored as after a finished run, and Liczone is cleared.
                        Try
                            dgv.DataSource = DTwynik
                        Catch ex As Exception
                            blad("Błąd generowania zestawienia. Wybrano zbyt dużo kolumn. Proszę zmniejszyć okres lub liczbę kolumn.", ex, Nothing, Nothing)
                            pg1.Value = 100
                            Refresh()
                            Application.DoEvents()
                            pg1.Visible = False
                            bt_przerwij.Visible = False
                            lk_kopiuj.Visible = False
                            TrwaLiczenie(True)
                            WyliczoneDane_ID = cmb_co_liczyc_ID
                            ch_Zdjecie.Visible = False
                            ch_Zdjecie.Checked = False
                            Application.DoEvents()
                            TipShowUni(bt_wylicz, ToolTip1, "Błąd", True, 1.5D)
                            Liczone = False
                            Exit Sub
                        End Try

                        dgv.Columns("dok_PlatnikId").Visible = False
                        dgv2.Columns("dok_PlatnikId").Visible = False

                        For Each pwl In pola_wl
                            If pwl.TypPola > 0 OrElse (pwl.IDPola >= 10 AndAlso pwl.IDPola < 20) Then
                                dgv.Columns(pwl.PoleSQL).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                ' A hidden column gets width 1. A visible one takes TypPola as
                                ' its width.
                                dgv.Columns(pwl.PoleSQL).Width = If(pwl.TypPola >= 0, Math.Abs(pwl.TypPola), 1)
                                dgv.Columns(pwl.PoleSQL).Visible = pwl.TypPola >= 0
                                dgv.Columns(pwl.PoleSQL).HeaderText = pwl.NazwaPola
                                dgv2.Columns(pwl.PoleSQL).Width = If(pwl.TypPola >= 0, Math.Abs(pwl.TypPola), 1)
                                dgv2.Columns(pwl.PoleSQL).Visible = pwl.TypPola >= 0

                                If pwl.PoleSQL.Contains("pwd_Data") OrElse pwl.PoleSQL.Contains("dok_Data") Then
                                    dgv.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                    dgv2.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                ElseIf pwl.PoleSQL.Contains("pwd_Liczba") OrElse pwl.PoleSQL.Contains("pwd_Kwota") Then
                                    dgv.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                                    dgv2.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                                Else
                                    dgv.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                                    dgv2.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                                End If
                            End If

                        Next

                        ' Cases 0, 1 and 10 sort by the first of the first four fields that is
                        ' shown. This needs at least four entries in pola_wl when the earlier
                        ' ones are hidden. The chosen name is also used for ORDER BY in the
                        ' list queries.
                        Select Case cmb_co_liczyc_ID
                            Case 0, 1, 10
                                If pola_wl(0).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(0).PoleSQL
                                ElseIf pola_wl(1).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(1).PoleSQL
                                ElseIf pola_wl(2).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(2).PoleSQL
                                ElseIf pola_wl(3).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(3).PoleSQL
                                End If
                                If Not String.IsNullOrEmpty(uzywaneKolumnySuma) Then
                                    dgv.Sort(dgv.Columns(uzywaneKolumnySuma), ComponentModel.ListSortDirection.Ascending)
                                End If

                            Case 2, 3, 4, 7, 8, 9, 11, 12, 13, 14
                                dgv.Sort(dgv.Columns("adr_nazwa"), ComponentModel.ListSortDirection.Ascending)
                                uzywaneKolumnySuma = "adr_nazwa"
                        End Select

                        ' Columns cast from NULL hold DBNull, so only the varchar columns of
                        ' the totals row pass the String test. Searching from the end puts
                        ' "Razem: " into the last such visible column.
                        For i = pola_wl.Count - 1 To 0 Step -1
                            If pola_wl(i).TypPola > 0 Then
                                If firstRow(pola_wl(i).PoleSQL).GetType Is GetType(String) Then
                                    firstRow(pola_wl(i).PoleSQL) = "Razem: "
                                    Exit For
                                End If
                            End If
                        Next

                        ' For cases 10 and 11, period 0's net and quantity columns are hidden.
                        If cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11 Then

                            dgv.Columns("Netto0").Visible = False
                            dgv.Columns("Ilosc0").Visible = False
                            dgv2.Columns("Netto0").Visible = False
                            dgv2.Columns("Ilosc0").Visible = False
                        End If

                        If (Not (cmb_co_liczyc_ID = 11 OrElse cmb_co_liczyc_ID = 10)) AndAlso ch_ilosci.Checked AndAlso ch_StanMag.Checked Then

                            If cmb_co_liczyc_ID = 1 OrElse cmb_co_liczyc_ID = 3 Then

                                dgv.Columns("RemStart").HeaderText = "Remanent:  " & dt2str(bbDK, Daty2StrEnum.Dt2StrPolska)
                                dgv.Columns("RemStart").Width = 100
                                dgv.Columns("RemStart").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("RemStart").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv.Columns("RemStart").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("RemStart").Width = 100
                                dgv2.Columns("RemStart").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv2.Columns("RemStart").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv.Columns("RemEnd").HeaderText = "Remanent: " & dt2str(bbdat, Daty2StrEnum.Dt2StrPolska)
                                dgv.Columns("RemEnd").Width = 100
                                dgv.Columns("RemEnd").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("RemEnd").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv.Columns("RemEnd").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("RemEnd").Width = 100
                                dgv2.Columns("RemEnd").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv2.Columns("RemEnd").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                            End If

                        End If

                        ' Document count columns are shown only for the cases that run the
                        ' count query, and only with stock checked.
                        For i = 0 To okresy.Count - 1
                            If cmb_co_liczyc_ID = 0 OrElse cmb_co_liczyc_ID = 2 OrElse cmb_co_liczyc_ID = 7 OrElse cmb_co_liczyc_ID = 8 OrElse cmb_co_liczyc_ID = 9 OrElse cmb_co_liczyc_ID = 13 OrElse cmb_co_liczyc_ID = 14 Then
                                If ch_StanMag.Checked Then
                                    dgv.Columns("ildok" & i.ToString).HeaderText = "Ilość dok.: " & okresy(i).Nazwa
                                    dgv.Columns("ildok" & i.ToString).Width = 80
                                    dgv.Columns("ildok" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                    dgv.Columns("ildok" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0"
                                    dgv.Columns("ildok" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                    dgv2.Columns("ildok" & i.ToString).Width = 80
                                    dgv2.Columns("ildok" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0"
                                    dgv2.Columns("ildok" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                                Else
                                    dgv.Columns("ildok" & i.ToString).Visible = False
                                    dgv2.Columns("ildok" & i.ToString).Visible = False
                                End If
                            Else
                                dgv.Columns("ildok" & i.ToString).Visible = False
                                dgv2.Columns("ildok" & i.ToString).Visible = False
                            End If

                            If ch_Netto.Checked Then
                                ' When net value is the only measure, the period name alone is
                                ' enough as the header.
                                If Not ch_ilosci.Checked AndAlso Not ch_koszt.Checked AndAlso Not ch_zysk.Checked AndAlso Not ch_marza.Checked AndAlso cmb_co_liczyc_ID <> 5 AndAlso Not ch_StanMag.Checked Then
                                    dgv.Columns("netto" & i.ToString).HeaderText = okresy(i).Nazwa
                                Else
                                    dgv.Columns("netto" & i.ToString).HeaderText = "Netto: " & If(cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11, dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrPolska), okresy(i).Nazwa)
                                End If
                                dgv.Columns("netto" & i.ToString).Width = 100
                                dgv.Columns("netto" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("netto" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("netto" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("netto" & i.ToString).Width = 100
                                dgv2.Columns("netto" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("netto" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("netto" & i.ToString).Visible = False
                                dgv.Columns("netto" & i.ToString).Visible = False
                            End If

                            ' For cases 10 and 11 the quantity column also shows stock. Case
                            ' 10 labels it with the period end date.
                            If ch_ilosci.Checked OrElse ((cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11) AndAlso ch_StanMag.Checked) Then

                                dgv.Columns("ilosc" & i.ToString).HeaderText = If(cmb_co_liczyc_ID = 10, "Stan Mag: " & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrPolska), "Ilosć: " & okresy(i).Nazwa)
                                dgv.Columns("ilosc" & i.ToString).Width = 100
                                dgv.Columns("ilosc" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                                dgv.Columns("ilosc" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv.Columns("ilosc" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("ilosc" & i.ToString).Width = 100
                                dgv2.Columns("ilosc" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv2.Columns("ilosc" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                            Else
                                dgv2.Columns("ilosc" & i.ToString).Visible = False
                                dgv.Columns("ilosc" & i.ToString).Visible = False
                            End If

                            If ch_koszt.Checked Then

                                dgv.Columns("koszt" & i.ToString).HeaderText = "Koszt: " & okresy(i).Nazwa
                                dgv.Columns("koszt" & i.ToString).Width = 100
                                dgv.Columns("koszt" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("koszt" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("koszt" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("koszt" & i.ToString).Width = 100
                                dgv2.Columns("koszt" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("koszt" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                            Else
                                dgv2.Columns("koszt" & i.ToString).Visible = False
                                dgv.Columns("koszt" & i.ToString).Visible = False
                            End If

                            If ch_zysk.Checked Then
                                dgv.Columns("zysk" & i.ToString).HeaderText = "Zysk: " & okresy(i).Nazwa
                                dgv.Columns("zysk" & i.ToString).Width = 100
                                dgv.Columns("zysk" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("zysk" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("zysk" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("zysk" & i.ToString).Width = 100
                                dgv2.Columns("zysk" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("zysk" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("zysk" & i.ToString).Visible = False
                                dgv.Columns("zysk" & i.ToString).Visible = False
                            End If

                            If ch_marza.Checked Then
                                dgv.Columns("marza" & i.ToString).HeaderText = "Marza%: " & okresy(i).Nazwa
                                dgv.Columns("marza" & i.ToString).Width = 100
                                dgv.Columns("marza" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("marza" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("marza" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("marza" & i.ToString).Width = 100
                                dgv2.Columns("marza" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("marza" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("marza" & i.ToString).Visible = False
                                dgv.Columns("marza" & i.ToString).Visible = False
                            End If

                            If ch_prowizja.Checked Then
                                dgv.Columns("prowizja" & i.ToString).HeaderText = "Prowizja: " & okresy(i).Nazwa
                                dgv.Columns("prowizja" & i.ToString).Width = 100
                                dgv.Columns("prowizja" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("prowizja" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("prowizja" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("prowizja" & i.ToString).Width = 100
                                dgv2.Columns("prowizja" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("prowizja" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("prowizja" & i.ToString).Visible = False
                                dgv.Columns("prowizja" & i.ToString).Visible = False
                            End If
                        Next

                        ' With empty rows requested, every dictionary entry matching the
                        ' filters is loaded first, so objects without turnover still appear.
                        ' Each list query's dok_PlatnikId must equal the key expression of the
                        ' data query for the same case.
                        If czyj_MG Then

                            Select Case cmb_co_liczyc_ID
                                Case 0

                                    sqlSelect = "SELECT K.kh_id as dok_PlatnikId"
                                    For Each polwl In KhPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= ", " & polwl.SlownikSelect & " as " & polwl.PoleSQL
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)

                                    ' kh_jednorazowy=0 keeps one-off contractors out of the
                                    ' list. They are represented only by the -1 row added
                                    ' below.
                                    sqlSelect &= " FROM dbo.kh__kontrahent K LEFT JOIN dbo.adr__Ewid A ON (K.kh_id=A.adr_IdObiektu AND adr_TypAdresu=1) LEFT JOIN dbo.pw_Dane PW ON (PW.pwd_IdObiektu=K.kh_id AND PW.pwd_TypObiektu=-12) " & NewLine(1)
                                    If JestWybranePole(24, KhPola) Then
                                        ' STUFF removes only the first character of the ",
                                        ' name" chain, the leading comma. For example, ", A,
                                        ' B" becomes " A, B".
                                        sqlSelect &= "     LEFT JOIN (SELECT kh_id as khid, (SELECT DISTINCT STUFF ((SELECT ', '+ckh_Nazwa FROM (SELECT ckh_Nazwa FROM dbo.kh_CechaKh INNER JOIN sl_CechaKh ON ck_IdCecha=ckh_Id WHERE ck_IdKhnt=kh_Id) as B FOR XML PATH('')),1,1,'')) as kh_Cechy FROM dbo.kh__Kontrahent) KC ON KC.khid=K.kh_Id " & NewLine(1)
                                    End If

                                    sqlSelect &= " LEFT JOIN dbo.sl_GrupaKh GK ON GK.grk_id=K.kh_IdGrupa LEFT JOIN dbo.pd_Uzytkownik UO ON UO.uz_id=K.kh_IdOpiekun " & Environment.NewLine
                                    sqlSelect &= " LEFT JOIN dbo.sl_CrmBranza BR ON BR.bra_Id=K.kh_IdBranza LEFT JOIN dbo.sl_CrmRegion RG ON RG.reg_Id=K.kh_IdRegion WHERE kh_jednorazowy=0 " & Environment.NewLine

                                    If Not OpcKhGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (kh_IdGrupa, 0) IN (" & OpcKhGrupa.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    End If

                                    If Not OpcKhCecha.IsDowolneChecked Then
                                        If OpcKhCecha.IsBrakChecked Then
                                            sqlSelect &= " AND ( (kh_id NOT IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh)) OR (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) ) " & NewLine(1)
                                        Else
                                            sqlSelect &= " AND (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                        End If
                                    End If

                                    If Not cmbM_KhAkt.WybranaOpcjaDowolny Then
                                        ' Option 1 keeps unblocked records and any other
                                        ' option keeps blocked ones.
                                        sqlSelect &= " AND K.kh_Zablokowany=" & IIf(cmbM_KhAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                                    End If

                                    If OpcWojewodztwo.ZaznaczoneID.Length > 0 And Not OpcWojewodztwo.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (adr_IdWojewodztwo, 0) IN (" & OpcWojewodztwo.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If
                                    If Not OpcOpiekun.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (kh_IdOpiekun, 0) IN (" & OpcOpiekun.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If

                                    ' Index 0 of the city list means no city filter.
                                    If cmb_miasto.SelectedIndex <> 0 Then
                                        sqlSelect &= " AND UPPER (ISNULL (adr_Miejscowosc,'')) LIKE " & str2sqlQuot(cmb_miasto.Text.Trim.ToUpper, False) & " " & NewLine(1)
                                    End If

                                    ' Key -1 matches ISNULL(K.kh_id,-1) for one-off
                                    ' contractors. Those rows are added only when no
                                    ' contractor filter is set, because filters on group,
                                    ' feature, carer or region would exclude them.
                                    If OpcKhGrupa.IsDowolneChecked AndAlso OpcKhCecha.IsDowolneChecked AndAlso OpcOpiekun.IsDowolneChecked AndAlso OpcWojewodztwo.IsDowolneChecked Then
                                        sqlSelect &= "UNION SELECT -1 as dok_PlatnikId"

                                        For Each polwl In KhPola
                                            If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                                If polwl.IDPola = 11 Then
                                                    sqlSelect &= ", CAST ('(Jednorazowy Kontrahent)' as varchar) as adr_Nazwa"
                                                ElseIf polwl.IDPola = 14 Then
                                                    sqlSelect &= ", CAST ('(Jednorazowy Kontrahent)' as varchar) as adr_NazwaPelna"
                                                Else
                                                    sqlSelect &= ", CAST ('' as varchar) as " & polwl.PoleSQL
                                                End If
                                            End If
                                        Next

                                    End If

                                    If Not String.IsNullOrEmpty(uzywaneKolumnySuma) Then
                                        sqlSelect &= " ORDER BY " & uzywaneKolumnySuma
                                    End If

                                Case 1, 10

                                    sqlSelect = "SELECT tw_id as dok_PlatnikId"

                                    For Each polwl In TwPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            If StrComp(polwl.PoleSQL, "adr_Nazwa") = 0 Then
                                                sqlSelect &= ", ISNULL (T.tw_nazwa,'') as " & polwl.PoleSQL
                                            Else
                                                sqlSelect &= ", " & polwl.SlownikSelect & " as " & polwl.PoleSQL
                                            End If
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)
                                    sqlSelect &= " FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane PW ON (PW.pwd_IdObiektu=T.tw_id AND PW.pwd_TypObiektu=-14) LEFT JOIN dbo.sl_GrupaTw GT ON GT.grt_id=T.tw_IdGrupa "

                                    If JestWybranePole(23, TwPola) Then
                                        sqlSelect &= "     LEFT JOIN (SELECT tw_id as twid, (SELECT DISTINCT STUFF ((SELECT ', '+ctw_Nazwa FROM (SELECT ctw_Nazwa FROM dbo.tw_CechaTw INNER JOIN dbo.sl_CechaTw ON cht_IdCecha=ctw_Id WHERE cht_IdTowar=tw_Id) as B FOR XML PATH('')),1,1,'')) as tw_Cechy FROM dbo.tw__Towar) TC ON TC.twid=T.tw_id " & NewLine(1)
                                    End If

                                    If CzyJestModel Then
                                        sqlSelect &= " LEFT JOIN dbo.sl_ModelTowar MT ON MT.mtw_IdTowar=T.tw_id LEFT JOIN dbo.sl_ModelTw MD ON MD.mdt_Id=MT.mtw_IdModel "
                                    End If

                                    sqlSelect &= " LEFT JOIN dbo.adr__Ewid PR ON (PR.adr_IdObiektu=T.tw_IdProducenta AND PR.adr_TypAdresu=1) "

                                    sqlSelect &= " WHERE 1=1 " & Environment.NewLine

                                    If Not OpcTwGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (T.tw_IdGrupa, 0) IN (" & OpcTwGrupa.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If

                                    If Not OpcTwCecha.IsDowolneChecked Then
                                        If OpcTwCecha.IsBrakChecked Then
                                            sqlSelect &= " AND ((T.tw_id NOT IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw)) OR (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & ")))) " & NewLine(1)
                                        Else
                                            sqlSelect &= " AND (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                        End If

                                    End If

                                    If Not OpcTwRodzaj.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (T.tw_Rodzaj, 2) IN (" & OpcTwRodzaj.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If

                                    If Not cmbM_TwAkt.WybranaOpcjaDowolny Then
                                        sqlSelect &= " AND T.tw_Zablokowany=" & IIf(cmbM_TwAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                                    End If

                                    If CzyJestModel Then
                                        If Not OpcTwModel.IsDowolneChecked Then
                                            sqlSelect &= " And T.tw_id IN (SELECT mtw_IdTowar FROM dbo.sl_ModelTowar WHERE mtw_IdModel IN (" & OpcTwModel.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
                                        End If
                                    End If

                                    If OpcTwGrupa.IsDowolneChecked AndAlso OpcTwCecha.IsDowolneChecked Then
                                        If (CzyJestModel AndAlso OpcTwModel.IsDowolneChecked) OrElse (Not CzyJestModel) Then
                                            sqlSelect &= "UNION Select -1 As dok_PlatnikId"
                                            For Each polwl In TwPola
                                                If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                                    If polwl.IDPola = 11 Then
                                                        sqlSelect &= ", CAST ('(Jednorazowy Towar)' as varchar) as adr_Nazwa"
                                                    Else
                                                        sqlSelect &= ", CAST ('' as varchar) as " & polwl.PoleSQL
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    If Not String.IsNullOrEmpty(uzywaneKolumnySuma) Then
                                        sqlSelect &= " ORDER BY " & uzywaneKolumnySuma
                                    End If

                                Case 2

                                    sqlSelect = "SELECT grk_Id as dok_PlatnikId,  grk_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_GrupaKh WHERE 1=1 " & NewLine(1)
                                    If Not OpcKhGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (grk_Id, 0) IN (" & OpcKhGrupa.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        ' The 0 "(brak)" row matches ISNULL(..., 0) in the
                                        ' data query for objects without a group. It is added
                                        ' only when "any" is chosen, because a specific
                                        ' selection may not include it.
                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId,  CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If
                                Case 3

                                    sqlSelect = "SELECT grt_Id as dok_PlatnikId, grt_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_GrupaTw  WHERE 1=1 " & Environment.NewLine
                                    If Not OpcTwGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (grt_id, 0) IN (" & OpcTwGrupa.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If
                                Case 4
                                    sqlSelect = "SELECT ctw_Id as dok_PlatnikId, ctw_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_CechaTw  WHERE 1=1 " & Environment.NewLine
                                    If Not OpcTwCecha.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (ctw_Id, 0) IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else
                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 7

                                    sqlSelect = "SELECT uz_id as dok_PlatnikId, LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.pd_uzytkownik UO WHERE 1=1 " & Environment.NewLine
                                    If Not OpcOpiekun.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (uz_id, 0) IN (" & OpcOpiekun.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 8

                                    ' The key is a CHECKSUM of the trimmed first and last name
                                    ' and must equal the CHECKSUM of dok_Wystawil or
                                    ' dok_Odebral in the data query.
                                    sqlSelect = "SELECT CHECKSUM (LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'')))) as dok_PlatnikId, LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.pd_uzytkownik UO WHERE 1=1 " & Environment.NewLine
                                    If Not OpcWystawil.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (uz_id, 0) IN (" & OpcWystawil.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 9
                                    sqlSelect = "SELECT mag_Id as dok_PlatnikId, LTRIM(RTRIM (mag_symbol+' - '+mag_nazwa)) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_Magazyn WHERE 1=1 " & Environment.NewLine
                                    If Not OpcMag.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (mag_id, 0) IN (" & OpcMag.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                ' The magazine list for case 11 has no "(brak)" row.
                                Case 11
                                    sqlSelect = "SELECT mag_Id as dok_PlatnikId, LTRIM(RTRIM (mag_symbol+' - '+mag_nazwa)) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_Magazyn WHERE 1=1 " & Environment.NewLine
                                    If Not OpcMag.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (mag_id, 0) IN (" & OpcMag.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    End If

                                Case 12
                                    ' Only producers of products of the chosen kinds are
                                    ' listed. The "(brak)" row for products without a producer
                                    ' is always added.
                                    sqlSelect = "SELECT adr_IdObiektu as dok_PlatnikId, adr_Nazwa, adr_Symbol, LTRIM (RTRIM (adr_adres+' '+adr_Miejscowosc)) as adr_adres, CAST ('' as varchar) as adr_Opis FROM dbo.adr__Ewid WHERE adr_TypAdresu=1 AND adr_IdObiektu IN (SELECT ISNULL (tw_IdProducenta,-1) FROM dbo.tw__Towar" & If(OpcTwRodzaj.IsDowolneChecked, "", " WHERE tw_Rodzaj IN (" & OpcTwRodzaj.ZaznaczoneIdSQLStr & ")") & ") " & Environment.NewLine
                                    sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('(brak)' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"

                                Case 13
                                    sqlSelect = "SELECT bra_Id as dok_PlatnikId,  bra_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_CrmBranza WHERE 1=1 " & NewLine(1)
                                    sqlSelect &= "UNION SELECT 0 as dok_PlatnikId,  CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"

                                Case 14
                                    sqlSelect = "SELECT reg_Id as dok_PlatnikId,  reg_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_CrmRegion WHERE 1=1 " & NewLine(1)
                                    sqlSelect &= "UNION SELECT 0 as dok_PlatnikId,  CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"

                            End Select

                            ' sqlSelect is still empty for cases without a list query (5, 6),
                            ' and then no rows are pre-filled.
                            If Not String.IsNullOrEmpty(sqlSelect) AndAlso sql_Select(Myconn.SqlConn, True, GridSpr, sqlSelect, "Błąd odczytania listy wierszy", Nothing, 25 * 60, Nothing) Then
                                For Each GridSpRowSpr In GridSpr.Rows
                                    GridtmpRow = DTwynik.NewRow
                                    GridtmpRow("dok_PlatnikId") = GridSpRowSpr("dok_PlatnikId")
                                    For Each polwl In pola_wl
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            GridtmpRow(polwl.PoleSQL) = GridSpRowSpr(polwl.PoleSQL)
                                        End If
                                    Next

                                    DTwynik.Rows.Add(GridtmpRow)
                                Next
                            End If
                        End If

                        ' Option 1 ties documents to the payer from the source view, any other
                        ' option to the recipient on the document. The same column drives the
                        ' contractor and address joins and the company filter, so they always
                        ' agree.
                        czyj_Platnosc_sprz = IIf(cmbM_firma.WybraneId = 1, "V.dok_PlatnikId", "D.dok_OdbiorcaId")

                        ' With one period, ostIndex is forced to 1 so the progress formula
                        ' never divides by zero.
                        ostIndex = (okresy.Count - 1)
                        If ostIndex = 0 Then ostIndex = 1

                        pg1.Visible = True
                        pg1.Value = 0
                        Refresh()
                        Application.DoEvents()

                        For i = 0 To okresy.Count - 1

                            whTmpNetto = 0
                            whTmpIL = 0
                            whTmpKOSZT = 0
                            whTmpZYSK = 0
                            whTmpProwizja = 0

                            whTmpDokIL = 0

                            Select Case cmb_co_liczyc_ID
                                Case 0
                                    sPlatnikSQL = "ISNULL (K.kh_id,-1)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, "
                                    For Each polwl In KhPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= polwl.SlownikSelect & " as " & polwl.PoleSQL & ", "
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)

                                Case 1, 10
                                    ' Positions without a product get the negated position id
                                    ' as their key. Each such position therefore forms its own
                                    ' row and does not merge with other product-less
                                    ' positions. The GROUP BY for cases 1 and 10 repeats this
                                    ' exact expression.
                                    sqlSelect = "SELECT ISNULL (V.ob_TowId,-1*V.ob_Id) as dok_PlatnikId, "
                                    For Each polwl In TwPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= polwl.SlownikSelect & " as " & polwl.PoleSQL & ", "
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)
                                Case 2
                                    sPlatnikSQL = "ISNULL (GK.grk_Id,0)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, ISNULL (GK.grk_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 3
                                    sqlSelect = "SELECT ISNULL (GT.grt_Id,0) as dok_PlatnikId, ISNULL (GT.grt_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 4
                                    sqlSelect = "SELECT ISNULL (CT.ctw_Id,0) as dok_PlatnikId, ISNULL (CT.ctw_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 5
                                    sqlSelect = "SELECT ISNULL (V.dok_id,-1) as dok_PlatnikId, "
                                    For Each polwl In DokPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= polwl.SlownikSelect & " as " & polwl.PoleSQL & ", "
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)

                                Case 6
                                    sqlSelect = "SELECT CAST (1 as int) As dok_PlatnikId, CAST ('Razem' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 7
                                    sPlatnikSQL = "ISNULL (K.kh_IdOpiekun,0)"

                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'(brak)'))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 8
                                    ' The key is a CHECKSUM of the person's name text. It
                                    ' joins to pre-filled rows only when dok_Odebral or
                                    ' dok_Wystawil holds the same trimmed "first name + space
                                    ' + last name" text as the list query builds. dok_Odebral
                                    ' is used for purchase and receipt documents, the same
                                    ' choice as the issuer filter and GROUP BY below.
                                    sPlatnikSQL = "ISNULL (CHECKSUM(D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & "),0)"

                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, LTRIM (RTRIM (ISNULL (D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & ",'(brak)'))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 9, 11
                                    sPlatnikSQL = "ISNULL (V.dok_MagId,0)"

                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, LTRIM(RTRIM(MG.mag_symbol+' - '+MG.mag_Nazwa)) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 12
                                    sqlSelect = "SELECT ISNULL (PR.adr_IdObiektu,0) As dok_PlatnikId, ISNULL (PR.adr_Nazwa,'(brak)') as adr_Nazwa, ISNULL (PR.adr_Symbol,'(brak)') as adr_Symbol, LTRIM (RTRIM (PR.adr_adres+' '+PR.adr_Miejscowosc)) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 13
                                    sPlatnikSQL = "ISNULL (BR.bra_Id,0)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, ISNULL (BR.bra_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 14
                                    sPlatnikSQL = "ISNULL (RG.reg_Id,0)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, ISNULL (RG.reg_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                            End Select

                            ' ob_Znak signs the values of non-transfer documents. Transfer
                            ' documents (receipts or issues) are summed without it.
                            If cmbM_waluta.WybraneId > 0 Then
                                ' In a chosen currency each position's net value is divided by
                                ' the document rate and unit count, then rounded to 2 places
                                ' before summing. For example, 430.00 at rate 4.30 per 1 unit
                                ' gives 100.00. A NULL rate or unit count counts as 1.
                                sqlSelect &= "       SUM (ROUND (V.ob_WartNetto" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & "/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2)) as dok_WN, " & Environment.NewLine
                            Else
                                sqlSelect &= "       SUM (V.ob_WartNetto" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & ") as dok_WN, " & Environment.NewLine
                            End If

                            sqlSelect &= vbTab & "   SUM (V.ob_IloscMag" & If(czy_mamy_dok_przesun, "", "* V.ob_Znak") & ") as dok_IL, " & Environment.NewLine

                            ' Cost uses the fixed date passed to fnZestSub_KosztSpr, while
                            ' dok_ZSK below passes each period's end date. The profit column
                            ' is not derived from the cost column, so changing one does not
                            ' change the other.
                            If czy_liczyc_kosztSprzedazy Then
                                If czy_mamy_dok_przesun Then
                                    ' For transfer documents the stored position value
                                    ' ob_WartMag is summed, with no sign factor. Positions
                                    ' whose ob_TowRodzaj has any bit of mask 6 contribute
                                    ' zero.
                                    sqlSelect &= vbTab & "   SUM(CASE WHEN (V.ob_TowRodzaj&6)>0 THEN 0 ELSE V.ob_WartMag END) as dok_KST, " & Environment.NewLine
                                Else
                                    ' Positions whose ob_TowRodzaj has any bit of mask 22
                                    ' contribute zero cost. In a chosen currency, cost is
                                    ' divided by the rate and unit count and rounded to 2
                                    ' places per position, like net value.
                                    sqlSelect &= vbTab & "   SUM(" & If(cmbM_waluta.WybraneId > 0, "ROUND ( (", "") & "(CASE WHEN (V.ob_TowRodzaj&22)>0 THEN 0 ELSE dbo.fnZestSub_KosztSpr(CAST ('2050/12/31' as DATE), V.ob_Id) END) * V.ob_Znak" & If(cmbM_waluta.WybraneId > 0, ")/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2) ", "") & ") as dok_KST, " & Environment.NewLine
                                End If
                            Else
                                sqlSelect &= " CAST (0 as money) as dok_KST, " & NewLine(1)
                            End If

                            sqlSelect &= "CAST (0 as money) as dok_PROW, " & NewLine(1)

                            If ch_zysk.Checked OrElse ch_marza.Checked Then
                                ' Profit becomes conditional when a payment condition is
                                ' chosen or when positions without a product or products with
                                ' the transport feature are excluded. Otherwise every
                                ' position's profit counts.
                                If cmbM_ZyskDok.WybraneId > 1 OrElse opt_MPP OrElse opt_ZT Then
                                    sqlSelect &= vbTab & "   SUM(CASE WHEN "
                                    Select Case cmbM_ZyskDok.WybraneId
                                        Case 2
                                            sqlSelect &= "(VR.nzf_IdDokumentAuto IS NOT NULL OR D.dok_KwWartosc=0) "
                                        Case 3
                                            ' A document counts only if it was settled no later
                                            ' than num_ZyskPlatnoscDni days after its due date.
                                            ' For example, due on the 10th with 3 days allowed,
                                            ' payment on the 13th counts and payment on the 14th
                                            ' does not. A zero-value document with no payment
                                            ' date uses its issue date.
                                            sqlSelect &= "((VR.nzf_IdDokumentAuto IS NOT NULL OR D.dok_KwWartosc=0) AND (CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END) <= DATEADD (DD," & num_ZyskPlatnoscDni.Value.ToString & ",ISNULL (VR.nzf_TerminPlatnosci,D.dok_PlatTermin))) "

                                    End Select

                                    If opt_MPP Then sqlSelect &= If(cmbM_ZyskDok.WybraneId > 1, " AND ", "") & "(V.ob_TowId IS NOT NULL) "

                                    ' Inside this branch profit or margin is checked, so
                                    ' ch_PominUslJedn.Checked equals opt_MPP and " AND " is
                                    ' added exactly when an earlier condition exists.
                                    If opt_ZT Then sqlSelect &= If(cmbM_ZyskDok.WybraneId > 1 OrElse ch_PominUslJedn.Checked, " AND ", "") & "(CTR.cht_IdTowar IS NULL)"

                                    ' Positions whose ob_TowRodzaj has any bit of mask 16 give
                                    ' zero profit. Bits of mask 6 drop the cost part, so those
                                    ' positions give their full net value. Cost is taken as of
                                    ' the period end date.
                                    sqlSelect &= "THEN (" & If(cmbM_waluta.WybraneId > 0, "ROUND ( ((", "") & "CASE WHEN (V.ob_TowRodzaj&16)>0 THEN 0 ELSE (V.ob_WartNetto-CASE WHEN (V.ob_TowRodzaj&6)>0 THEN 0 ELSE dbo.fnZestSub_KosztSpr(" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQL) & ", V.ob_Id) END)" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & " END) " & If(cmbM_waluta.WybraneId > 0, ")/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2)) ", "") & "ELSE 0 END) as dok_ZSK "
                                Else
                                    sqlSelect &= "SUM (" & If(cmbM_waluta.WybraneId > 0, "ROUND ( (", "") & "CASE WHEN (V.ob_TowRodzaj&16)>0 THEN 0 ELSE (V.ob_WartNetto-CASE WHEN (V.ob_TowRodzaj&6)>0 THEN 0 ELSE dbo.fnZestSub_KosztSpr(" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQL) & ", V.ob_Id) END)" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & " END" & If(cmbM_waluta.WybraneId > 0, ")/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2) ", "") & ") as dok_ZSK"
                                End If
                            Else
                                sqlSelect &= " CAST (0 as money) as dok_ZSK"
                            End If

                            sqlSelectPola = sqlSelect

                            ' For stock state at a period end, V is built from stock
                            ' movements. The remaining quantity of each receipt is its
                            ' quantity minus everything taken from it up to the end date. Only
                            ' receipts with something left are kept. For example, 10 received,
                            ' with takings of 3 and 1 dated before the cutoff, leaves 6.
                            If cmb_co_liczyc_ID = 10 Or cmb_co_liczyc_ID = 11 Then

                                sql_Select_From = "FROM (SELECT A.mr_TowId as ob_TowId, CAST (1 as INT) as ob_Znak, (A.mr_ilosc-isnull(R.mr_ilosc,0)) as ob_IloscMag,  ISNULL (PZ.ob_dokHanId, PZ.ob_dokMagId) as dok_id, CAST (0 as int) as dok_status, " & NewLine(1)
                                sql_Select_From &= "   T.tw_Rodzaj as ob_TowRodzaj, (dbo.fnInsMul( (A.mr_ilosc-isnull(R.mr_ilosc,0)), W.mw_cena, 2 )) as ob_WartNetto, A.mr_magid as dok_Magid, ISNULL (DH.dok_PlatnikId, DM.dok_PlatnikId) as dok_PlatnikId, PZ.ob_id " & NewLine(1)

                                sql_Select_From &= "FROM " & vbTab & "dok_magruch A  INNER JOIN dok_magwart W on A.mr_SeriaId = W.mw_SeriaId INNER JOIN dbo.tw__Towar T ON T.tw_id=A.mr_TowId " & NewLine(1)
                                sql_Select_From &= vbTab & vbTab & "LEFT JOIN (SELECT isnull( sum( C.mr_ilosc ), 0 ) mr_ilosc, C.mr_doId FROM dok_magruch C WHERE C.mr_data<=" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQLCast) & " GROUP BY C.mr_doId) R ON R.mr_DoId = A.mr_id " & NewLine(1)

                                sql_Select_From &= vbTab & vbTab & "LEFT JOIN dbo.dok_pozycja PZ ON a.mr_Pozid=ob_id LEFT JOIN dbo.dok__dokument DH ON ISNULL (ob_dokHanId,-1)=DH.dok_id LEFT JOIN dbo.dok__dokument DM ON ob_dokMagId=DM.dok_id " & NewLine(1)

                                sql_Select_From &= "       LEFT JOIN dbo.sl_Magazyn Mg ON Mg.mag_id=A.mr_magid " & NewLine(1)

                                ' The price comes from the newest dok_magwart row of the
                                ' series dated on or before the cutoff. Ties on date go to the
                                ' highest mw_pozid.
                                sql_Select_From &= "WHERE W.mw_pozid in (SELECT TOP 1 T.mw_pozid  FROM dok_magwart T  WHERE T.mw_SeriaId = W.mw_seriaid and T.mw_data<=" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQLCast) & " ORDER BY mw_data DESC, mw_pozid DESC) " & NewLine(1)
                                sql_Select_From &= "             and  A.mr_magid IS NOT NULL and A.mr_data<=" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQLCast) & " and  A.mr_ilosc > isnull(R.mr_ilosc,0)) As V" & NewLine(1)

                            ElseIf czy_jest_dok_razem Then
                                sql_Select_From = "FROM (SELECT * FROM dbo.dok__dokument D2 INNER JOIN dbo.dok_Pozycja P2 On D2.dok_Id=P2.ob_DokHanId) As V"

                            ElseIf czy_jest_dok_zak Then
                                sql_Select_From = "FROM dbo.vwZstZakWgKhnt V"

                            ElseIf czy_jest_dok_sp Then
                                sql_Select_From = "FROM dbo.vwZstSprzWgKhnt V"

                            ElseIf czy_jest_dok_pz Then
                                sql_Select_From = "FROM dbo.vwZstPrzWgKhnt V"

                            ElseIf czy_jest_dok_wz Then
                                sql_Select_From = "FROM dbo.vwZstWydWgKhnt V"
                            Else
                                ' Reached only when the selected types match none of the known
                                ' document lists.
                                blad("Nie znany typ dokumentu nie wiadomo co zrobić.", Nothing, Nothing, Nothing)
                                Exit Sub

                            End If

                            ' Every source must expose dok_id and ob_id, because these joins
                            ' tie it back to the document and position tables.
                            sql_Select_From &= " INNER JOIN dbo.dok__dokument D ON V.dok_id=D.dok_id INNER JOIN dbo.dok_Pozycja P On P.ob_id=V.ob_id " & NewLine(1)
                            ' VR appears in the payment filters, in the payment-date period
                            ' (cmbM_Okres 2) and in the conditional profit. This join
                            ' condition must cover every case that refers to VR below, or the
                            ' query references an unknown alias.
                            If cmbM_PlatnoscDok.WybraneId > 1 OrElse cmbM_ZyskDok.WybraneId > 1 OrElse cmbM_Okres.WybraneId = 2 OrElse cmb_co_liczyc_ID = 5 Then
                                sql_Select_From &= "LEFT JOIN dbo.vwFinanseRozRozliczone VR On (VR.nzf_IdDokumentAuto=D.dok_Id And VR.nzf_Zrodlo=3 And VR.nzf_Podtyp=1) " & NewLine(1)
                            End If

                            sql_Select_From &= "     LEFT JOIN dbo.sl_waluta W On D.dok_Waluta=W.wl_Symbol " & NewLine(1)
                            sql_Select_From &= "     LEFT JOIN dbo.tw__Towar T On V.ob_TowId = T.tw_Id " & NewLine(1)
                            ' CTR only joins products carrying the feature id stored in
                            ' konf.VInt1. The profit condition "CTR.cht_IdTowar IS NULL" then
                            ' leaves those products out.
                            If opt_ZT Then
                                sql_Select_From &= "     LEFT JOIN (Select cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha=" & konf.VInt1.ToString & ") CTR On V.ob_TowId=CTR.cht_IdTowar " & NewLine(1)
                            End If

                            sql_Select_From &= "     LEFT JOIN dbo.sl_GrupaTw GT On T.tw_IdGrupa=GT.grt_Id " & NewLine(1)

                            sql_Select_From &= "     LEFT JOIN dbo.kh__kontrahent K On " & czyj_Platnosc_sprz & "=K.kh_id" & NewLine(1)
                            sql_Select_From &= "     LEFT JOIN dbo.sl_GrupaKh GK On K.kh_IdGrupa=GK.grk_Id " & NewLine(1)
                            sql_Select_From &= "     LEFT JOIN dbo.sl_CrmBranza BR ON BR.bra_Id=K.kh_IdBranza LEFT JOIN dbo.sl_CrmRegion RG ON RG.reg_Id=K.kh_IdRegion " & Environment.NewLine

                            sql_Select_From &= "     LEFT JOIN dbo.adr__Ewid A On (" & czyj_Platnosc_sprz & "=A.adr_IdObiektu And A.adr_TypAdresu=1) " & NewLine(1)

                            Select Case cmb_co_liczyc_ID
                                Case 0
                                    sql_Select_From &= "     LEFT JOIN dbo.pw_Dane PW On (PW.pwd_IdObiektu=K.kh_id And PW.pwd_TypObiektu=-12) " & NewLine(1)

                                    If JestWybranePole(25, KhPola) Then

                                        sql_Select_From &= "     LEFT JOIN dbo.pd_Uzytkownik UO On UO.uz_id=K.kh_IdOpiekun " & NewLine(1)

                                    End If

                                    If JestWybranePole(24, KhPola) Then
                                        sql_Select_From &= "     LEFT JOIN (Select kh_id As khid, (Select DISTINCT STUFF ((Select ', '+ckh_Nazwa FROM (SELECT ckh_Nazwa FROM dbo.kh_CechaKh INNER JOIN sl_CechaKh ON ck_IdCecha=ckh_Id WHERE ck_IdKhnt=kh_Id) as B FOR XML PATH('')),1,1,'')) as kh_Cechy FROM dbo.kh__Kontrahent) KC ON KC.khid=K.kh_Id " & NewLine(1)
                                    End If

                                Case 1, 10
                                    sql_Select_From &= "     LEFT JOIN dbo.pw_Dane PW ON (PW.pwd_IdObiektu=T.tw_id AND PW.pwd_TypObiektu=-14) " & NewLine(1)
                                    sql_Select_From &= "     LEFT JOIN dbo.adr__Ewid PR ON (PR.adr_IdObiektu=T.tw_IdProducenta AND PR.adr_TypAdresu=1) " & NewLine(1)

                                    If CzyJestModel AndAlso JestWybranePole(24, TwPola) Then
                                        sql_Select_From &= "     LEFT JOIN dbo.sl_ModelTowar MT ON MT.mtw_IdTowar=T.tw_id LEFT JOIN dbo.sl_ModelTw MD ON MD.mdt_Id=MT.mtw_IdModel " & NewLine(1)
                                    End If

                                    If JestWybranePole(23, TwPola) Then
                                        sql_Select_From &= "     LEFT JOIN (SELECT tw_id as twid, (SELECT DISTINCT STUFF ((SELECT ', '+ctw_Nazwa FROM (SELECT ctw_Nazwa FROM dbo.tw_CechaTw INNER JOIN dbo.sl_CechaTw ON cht_IdCecha=ctw_Id WHERE cht_IdTowar=tw_Id) as B FOR XML PATH('')),1,1,'')) as tw_Cechy FROM dbo.tw__Towar) TC ON TC.twid=T.tw_id " & NewLine(1)
                                    End If

                                Case 4

                                    sql_Select_From &= "     LEFT JOIN dbo.tw_CechaTw TC ON T.tw_id=TC.cht_IdTowar LEFT JOIN dbo.sl_CechaTw CT ON CT.ctw_Id=TC.cht_IdCecha " & NewLine(1)

                                Case 5
                                    sql_Select_From &= "     LEFT JOIN dbo.sl_Kategoria KT ON KT.kat_Id=V.dok_KatId " & NewLine(1)
                                    If JestWybranePole(20, DokPola) Then
                                        sql_Select_From &= "     LEFT JOIN dbo.pd_Uzytkownik UO ON UO.uz_id=K.kh_IdOpiekun " & NewLine(1)
                                    End If

                                Case 7
                                    sql_Select_From &= "     LEFT JOIN dbo.pd_Uzytkownik UO ON UO.uz_id=K.kh_IdOpiekun " & NewLine(1)

                                Case 9, 11
                                    sql_Select_From &= "     LEFT JOIN dbo.sl_Magazyn MG ON MG.mag_id=V.dok_MagId " & NewLine(1)

                                Case 12

                                    sql_Select_From &= "     LEFT JOIN dbo.adr__Ewid PR ON (PR.adr_IdObiektu=T.tw_IdProducenta AND PR.adr_TypAdresu=1) " & NewLine(1)

                            End Select

                            ' Documents with dok_Status 2 are always excluded.
                            sql_Where = "WHERE V.dok_Status<>2 " & NewLine(1)

                            If Not OpcMag.IsDowolneChecked Then
                                sql_Where &= "AND V.dok_MagId IN (" & OpcMag.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcTwRodzaj.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (T.tw_Rodzaj, 2) IN (" & OpcTwRodzaj.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If firmy_warunek.Length > 0 Then
                                sql_Where &= "AND ISNULL (" & czyj_Platnosc_sprz & ",0) IN (" & firmy_warunek & ") " & NewLine(1)
                            End If

                            If cmbM_PlatnoscDok.WybraneId = 2 OrElse cmbM_PlatnoscDok.WybraneId = 3 Then
                                sql_Where &= "AND (VR.nzf_IdDokumentAuto IS NOT NULL OR D.dok_KwWartosc=0) " & NewLine(1)
                            End If
                            If cmbM_PlatnoscDok.WybraneId = 3 Then
                                sql_Where &= "AND (CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END) <= DATEADD (DD," & num_PominPlatnoscDni.Value.ToString & ",ISNULL (VR.nzf_TerminPlatnosci,D.dok_PlatTermin)) " & NewLine(1)
                            End If

                            ' A chosen currency keeps only documents in that currency. The
                            ' amounts above are converted by each document's own rate.
                            If cmbM_waluta.WybraneId > 0 Then
                                sql_Where &= " AND ISNULL(W.wl_id, 0) = " & cmbM_waluta.WybraneId.ToString & " " & NewLine(1)
                            End If

                            If Not (cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11) Then

                                ' The stock-state source for cases 10 and 11 has no dok_Typ or
                                ' dok_Podtyp columns, so this document type filter can only
                                ' apply to the other sources. fnMAKE_DOKPARAM_EXT turns type,
                                ' subtype and user-defined id into values comparable with the
                                ' ids selected in OpcDokWybor.
                                sql_Where &= " AND dbo.fnMAKE_DOKPARAM_EXT(V.dok_Typ, V.dok_Podtyp, ISNULL (D.dok_DefiniowalnyId,0)) IN (" & OpcDokWybor.ZaznaczoneIdSQLStr & ") " & NewLine(1)

                            End If

                            If Not OpcKhGrupa.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (K.kh_IdGrupa, 0) IN (" & OpcKhGrupa.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcKategoria.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (V.dok_KatId, 0) IN (" & OpcKategoria.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcKhCecha.IsDowolneChecked Then
                                If OpcKhCecha.IsBrakChecked Then
                                    sql_Where &= " AND ( (kh_id NOT IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh)) OR (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) ) " & NewLine(1)
                                Else
                                    sql_Where &= " AND (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                End If
                            End If

                            If OpcWojewodztwo.ZaznaczoneID.Length > 0 And Not OpcWojewodztwo.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (A.adr_IdWojewodztwo, 0) IN (" & OpcWojewodztwo.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcTwGrupa.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (T.tw_IdGrupa, 0) IN (" & OpcTwGrupa.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcTwCecha.IsDowolneChecked Then
                                If OpcTwCecha.IsBrakChecked Then
                                    sql_Where &= " AND ((T.tw_id NOT IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw)) OR (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & ")))) " & NewLine(1)
                                Else
                                    sql_Where &= " AND (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                End If
                            End If

                            If CzyJestModel Then
                                If Not OpcTwModel.IsDowolneChecked Then
                                    sql_Where &= " AND T.tw_id IN (SELECT mtw_IdTowar FROM dbo.sl_ModelTowar WHERE mtw_IdModel IN (" & OpcTwModel.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
                                End If
                            End If

                            If Not OpcOpiekun.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (K.kh_IdOpiekun, 0) IN (" & OpcOpiekun.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            ' Cases 10 and 11 get no date range here. Their date cutoff
                            ' (period end) is already built into the derived table V.
                            If cmb_co_liczyc_ID <> 10 AndAlso cmb_co_liczyc_ID <> 11 Then
                                ' Option 1 filters on issue date and option 3 on
                                ' dok_DataZakonczenia. Any other option uses the last payment
                                ' date, or the issue date for zero-value documents without
                                ' one. BETWEEN includes both period ends.
                                sql_Where &= "      AND (" & If(cmbM_Okres.WybraneId = 1 OrElse cmbM_Okres.WybraneId = 3, If(cmbM_Okres.WybraneId = 1, "V.dok_DataWyst", "V.dok_DataZakonczenia"), "(CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END)") & " BETWEEN " & dt2str(okresy(i).DataOd, Daty2StrEnum.Dt2StrSQL) & " AND " & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQL) & ") " & NewLine(1)
                            End If

                            If cmb_miasto.SelectedIndex <> 0 Then
                                sql_Where &= " AND UPPER (ISNULL (A.adr_Miejscowosc,'')) LIKE " & str2sqlQuot(cmb_miasto.Text.Trim.ToUpper, False) & " " & NewLine(1)
                            End If

                            If Not cmbM_KhAkt.WybranaOpcjaDowolny Then
                                sql_Where &= " AND K.kh_Zablokowany=" & IIf(cmbM_KhAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                            End If

                            If Not cmbM_TwAkt.WybranaOpcjaDowolny Then
                                sql_Where &= " AND T.tw_Zablokowany=" & IIf(cmbM_TwAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                            End If

                            ' The issuer filter compares uppercased names. It uses dok_Odebral
                            ' for purchase and receipt documents and dok_Wystawil otherwise,
                            ' the same choice as the case 8 key.
                            If Not OpcWystawil.IsDowolneChecked Then
                                wystawil_warunek = ""
                                filtr_nazwy = OpcWystawil.ZaznaczoneNazwy

                                For Each filtr_nazwa In filtr_nazwy
                                    wystawil_warunek &= If(wystawil_warunek.Length > 0, ",", "") & str2sqlQuot(filtr_nazwa.ToUpper, False)
                                Next

                                If wystawil_warunek.Length > 0 Then sql_Where &= " AND UPPER (ISNULL (D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & ",'')) IN ( " & wystawil_warunek & ") " & Environment.NewLine
                            End If

                            ' Only positions whose ob_TowRodzaj has at least one bit of mask
                            ' 31 are included.
                            sql_Where &= "      AND V.ob_TowRodzaj & 31 > 0 " & NewLine(1)

                            Select Case cmb_co_liczyc_ID

                                Case 0
                                    sql_GroupBy = "GROUP BY ISNULL (K.kh_id,-1)"

                                Case 1, 10
                                    sql_GroupBy = "GROUP BY ISNULL (V.ob_TowId,-1*V.ob_Id)"

                                Case 2
                                    sql_GroupBy = "GROUP BY ISNULL (GK.grk_Id,0)"

                                Case 3
                                    sql_GroupBy = "GROUP BY ISNULL (GT.grt_Id,0)"

                                Case 4
                                    sql_GroupBy = "GROUP BY ISNULL (CT.ctw_Id,0)"

                                Case 5
                                    sql_GroupBy = "GROUP BY ISNULL (V.dok_id,-1)"

                                Case 7
                                    sql_GroupBy = "GROUP BY ISNULL (K.kh_IdOpiekun,0)"
                                Case 8
                                    sql_GroupBy = "GROUP BY ISNULL (CHECKSUM(D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & "),0)"
                                Case 9
                                    sql_GroupBy = "GROUP BY ISNULL (V.dok_MagId,0)"

                                Case 11
                                    ' The magazine symbol and name columns are listed here
                                    ' because case 11 skips the generic field loop below.
                                    sql_GroupBy = "GROUP BY ISNULL (V.dok_MagId,0), MG.mag_symbol, MG.mag_nazwa"

                                Case 12
                                    ' Every producer column used in the SELECT must be in
                                    ' GROUP BY.
                                    sql_GroupBy = "GROUP BY ISNULL (PR.adr_IdObiektu,0), PR.adr_Nazwa, PR.adr_Symbol, PR.adr_Adres, PR.adr_Miejscowosc"

                                Case 13
                                    sql_GroupBy = "GROUP BY ISNULL (BR.bra_Id,0)"

                                Case 14
                                    sql_GroupBy = "GROUP BY ISNULL (RG.reg_Id,0)"

                                Case Else
                                    sql_GroupBy = ""

                            End Select

                            ' SQL Server requires every non-aggregated SELECT expression to
                            ' appear in GROUP BY. Each shown field's SlownikSelect is
                            ' therefore appended here with the same visibility test used when
                            ' the SELECT was built. Case 6 has no grouping and returns one
                            ' total row. Case 11 lists its magazine columns explicitly.
                            If cmb_co_liczyc_ID <> 6 AndAlso cmb_co_liczyc_ID <> 11 Then

                                For Each polwl In pola_wl
                                    If Not String.IsNullOrEmpty(polwl.SlownikSelect) Then
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sql_GroupBy &= ", " & polwl.SlownikSelect

                                        End If
                                    End If
                                Next

                                sql_GroupBy &= NewLine(1)

                            End If

                            ' Only the document list has a fixed row order.
                            If cmb_co_liczyc_ID = 5 Then
                                sqlOrder = "ORDER BY V.dok_DataWyst, D.dok_MagId, D.dok_Typ, D.dok_Nr"
                            Else
                                sqlOrder = ""
                            End If

                            ' Liczone is read again after each DoEvents. Any handler run by
                            ' those pumped events that clears it stops the loop here, and the
                            ' rows computed so far are kept.
                            If Not Liczone Then
                                Exit For
                            End If

                            ' This case list must match the cases that set sPlatnikSQL (0, 2,
                            ' 7, 8, 9, 13, 14). The count subquery selects and groups by
                            ' sPlatnikSQL, and for other cases that variable would be empty or
                            ' left over from an earlier case. The same list also controls the
                            ' visible "ildok" columns above.
                            If cmb_co_liczyc_ID = 0 OrElse cmb_co_liczyc_ID = 2 OrElse cmb_co_liczyc_ID = 7 OrElse cmb_co_liczyc_ID = 8 OrElse cmb_co_liczyc_ID = 9 OrElse cmb_co_liczyc_ID = 13 OrElse cmb_co_liczyc_ID = 14 Then
                                If ch_StanMag.Checked Then

                                    ' Document counts come from a second query over the same
                                    ' FROM and WHERE text, so they follow exactly the same
                                    ' filters as the amounts. The inner query groups by key
                                    ' and dok_Id and the outer one counts those rows, so each
                                    ' document counts once per key. For example, an invoice
                                    ' with 5 positions for one customer adds 1, not 5.
                                    sqlSelect = "SELECT *, dok_DOKIL FROM (" & NewLine(1) & sqlSelectPola & " " & NewLine(1) & sql_Select_From & sql_Where & sql_GroupBy & ") as MN" & NewLine(1) & NewLine(1)
                                    sqlSelect &= "LEFT JOIN (SELECT dok_PlatnikId2, count (*) as dok_DOKIL FROM (" & NewLine(1)

                                    sqlSelect &= "SELECT " & sPlatnikSQL & "as dok_PlatnikId2, V.dok_Id " & NewLine(1)
                                    sqlSelect &= sql_Select_From & sql_Where

                                    sqlSelect &= "GROUP BY " & sPlatnikSQL & ",V.dok_Id" & NewLine(1)
                                    sqlSelect &= ") as TMP1 GROUP BY dok_PlatnikId2) as DKI ON DKI.dok_PlatnikId2=MN.dok_PlatnikId"
                                Else
                                    sqlSelect = sqlSelectPola & ", CAST (0 as int) as dok_DOKIL " & NewLine(1) & sql_Select_From & sql_Where & sql_GroupBy & sqlOrder
                                End If
                            Else
                                sqlSelect = sqlSelectPola & ", CAST (0 as int) as dok_DOKIL " & NewLine(1) & sql_Select_From & sql_Where & sql_GroupBy & sqlOrder
                            End If

                            If sql_Select(Myconn.SqlConn, True, GridSP, sqlSelect, "Błąd odczytania danych dla okresu: " & dt2str(okresy(i).DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrPolska), Nothing, 25 * 60, Nothing) Then

                                Application.DoEvents()

                                ' Checked again because DoEvents above may have processed
                                ' events that cleared Liczone.
                                If Not Liczone Then
                                    Exit For
                                End If

                                For Each GridSpRowSpr In GridSP.Rows

                                    sprzedaz_grup = False
                                    ' Rows from every period merge on the primary key
                                    ' dok_PlatnikId, so one object keeps one row across all
                                    ' period columns. The key expression in the data query
                                    ' must therefore give the same value for the same object
                                    ' in every period and must match the keys of pre-filled
                                    ' rows.
                                    GridtmpRow = DTwynik.Rows.Find(GridSpRowSpr("dok_PlatnikId"))

                                    If GridtmpRow Is Nothing Then
                                        sprzedaz_grup = True
                                        GridtmpRow = DTwynik.NewRow

                                        GridtmpRow("dok_PlatnikId") = GridSpRowSpr("dok_PlatnikId")

                                        For Each polwl In pola_wl
                                            If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                                GridtmpRow(polwl.PoleSQL) = GridSpRowSpr(polwl.PoleSQL)
                                            End If
                                        Next
                                    End If

                                    If IsDBNull(GridSpRowSpr("dok_WN")) Then
                                        wartNetto_proz = 0
                                    Else
                                        wartNetto_proz = GridSpRowSpr("dok_WN")
                                    End If

                                    GridtmpRow("netto" & i.ToString) = wartNetto_proz
                                    whTmpNetto = whTmpNetto + wartNetto_proz

                                    If IsDBNull(GridSpRowSpr("dok_IL")) Then
                                        ilosc_proz = 0
                                    Else
                                        ilosc_proz = GridSpRowSpr("dok_IL")
                                    End If

                                    GridtmpRow("ilosc" & i.ToString) = ilosc_proz
                                    whTmpIL = whTmpIL + ilosc_proz

                                    If IsDBNull(GridSpRowSpr("dok_KST")) Then
                                        koszt_proz = 0
                                    Else
                                        koszt_proz = GridSpRowSpr("dok_KST")
                                    End If

                                    GridtmpRow("koszt" & i.ToString) = koszt_proz
                                    whTmpKOSZT = whTmpKOSZT + koszt_proz

                                    If IsDBNull(GridSpRowSpr("dok_ZSK")) Then
                                        zysk_proz = 0
                                    Else
                                        zysk_proz = GridSpRowSpr("dok_ZSK")
                                    End If

                                    GridtmpRow("zysk" & i.ToString) = zysk_proz
                                    whTmpZYSK = whTmpZYSK + zysk_proz

                                    prow_proz = WyliczProwizje(GridSpRowSpr, PominProwizjeObrot)

                                    GridtmpRow("prowizja" & i.ToString) = prow_proz
                                    whTmpProwizja = whTmpProwizja + prow_proz

                                    If IsDBNull(GridSpRowSpr("dok_DOKIL")) Then
                                        ildok_proz = 0
                                    Else
                                        ildok_proz = GridSpRowSpr("dok_DOKIL")
                                    End If
                                    GridtmpRow("ildok" & i.ToString) = ildok_proz
                                    whTmpDokIL = whTmpDokIL + ildok_proz
                                    ' If net value is zero, the margin cell stays DBNull.
                                    ' Otherwise, for example, profit 250 on net 1000 gives
                                    ' 25.00.
                                    If wartNetto_proz <> 0 Then
                                        GridtmpRow("marza" & i.ToString) = Math.Round(zysk_proz / wartNetto_proz * 100, 2)
                                    End If

                                    ' In date-range mode, column 0 is the "Razem przedziały"
                                    ' entry, and every later range is added into it. DBNull
                                    ' cells are first set to 0 because adding to DBNull
                                    ' throws.
                                    If czyj_dzien AndAlso i > 0 Then

                                        If IsDBNull(GridtmpRow("netto0")) Then GridtmpRow("netto0") = 0
                                        If IsDBNull(GridtmpRow("ilosc0")) Then GridtmpRow("ilosc0") = 0
                                        If IsDBNull(GridtmpRow("koszt0")) Then GridtmpRow("koszt0") = 0
                                        If IsDBNull(GridtmpRow("zysk0")) Then GridtmpRow("zysk0") = 0
                                        If IsDBNull(GridtmpRow("marza0")) Then GridtmpRow("marza0") = 0
                                        If IsDBNull(GridtmpRow("prowizja0")) Then GridtmpRow("prowizja0") = 0
                                        If IsDBNull(GridtmpRow("ildok0")) Then GridtmpRow("ildok0") = 0

                                        GridtmpRow("netto0") += wartNetto_proz
                                        GridtmpRow("ilosc0") += ilosc_proz
                                        GridtmpRow("koszt0") += koszt_proz
                                        ' Column 0 profit is added as net minus cost of each
                                        ' range. For example, net 1000 and cost 700 add 300.
                                        ' Margin 0 is then recomputed from the running net0
                                        ' and cost0 totals.
                                        GridtmpRow("zysk0") += wartNetto_proz - koszt_proz
                                        GridtmpRow("prowizja0") += prow_proz

                                        If GridtmpRow("netto0") <> 0 Then
                                            GridtmpRow("marza0") = Math.Round((GridtmpRow("netto0") - GridtmpRow("koszt0")) / GridtmpRow("netto0") * 100, 2)
                                        End If

                                        GridtmpRow("ildok0") += ildok_proz

                                    End If

                                    ' New rows are added only after all their period cells are
                                    ' set. Rows already in the table were updated in place
                                    ' through Find.
                                    If sprzedaz_grup Then

                                        DTwynik.Rows.Add(GridtmpRow)

                                    End If

                                Next

                                ' Coloring starts from the third period. With the
                                ' year-over-year sort, it runs only when the current and
                                ' previous period share an OkresId.
                                If czyj_BG AndAlso i > 1 Then
                                    If Not kolejka OrElse (kolejka AndAlso Int(okresy(i).OkresId) = Int(okresy(i - 1).OkresId)) Then

                                        For Each wierszGrid In dgv.Rows
                                            KolorujGrid(wierszGrid, i)
                                        Next
                                    End If
                                End If

                                ' Progress runs from 0 to 95 over the periods. For example,
                                ' with 13 periods ostIndex is 12, and at i = 6 the bar shows
                                ' 47. The remaining steps go to the stock counts and the
                                ' finish.
                                pg1.Value = Int(i / ostIndex * 95)
                                Refresh()
                                Application.DoEvents()

                                If Not Liczone Then
                                    Exit For
                                End If

                                firstRow("netto" & i.ToString) = whTmpNetto
                                firstRow("ilosc" & i.ToString) = whTmpIL
                                firstRow("koszt" & i.ToString) = whTmpKOSZT
                                firstRow("zysk" & i.ToString) = whTmpZYSK
                                firstRow("prowizja" & i.ToString) = whTmpProwizja
                                firstRow("ildok" & i.ToString) = whTmpDokIL
                                If whTmpNetto <> 0 Then
                                    firstRow("marza" & i.ToString) = Math.Round((whTmpNetto - whTmpKOSZT) / whTmpNetto * 100, 2)
                                End If
                                If czyj_dzien AndAlso i > 0 Then
                                    If IsDBNull(firstRow("netto0")) Then firstRow("netto0") = 0
                                    If IsDBNull(firstRow("ilosc0")) Then firstRow("ilosc0") = 0
                                    If IsDBNull(firstRow("koszt0")) Then firstRow("koszt0") = 0
                                    If IsDBNull(firstRow("zysk0")) Then firstRow("zysk0") = 0
                                    If IsDBNull(firstRow("prowizja0")) Then firstRow("prowizja0") = 0
                                    If IsDBNull(firstRow("ildok0")) Then firstRow("ildok0") = 0
                                    firstRow("netto0") += whTmpNetto
                                    firstRow("ilosc0") += whTmpIL
                                    firstRow("koszt0") += whTmpKOSZT
                                    firstRow("zysk0") += whTmpZYSK
                                    firstRow("prowizja0") += whTmpProwizja
                                    firstRow("ildok0") += whTmpDokIL
                                End If

                                If czyj_BG AndAlso i > 1 Then
                                    If Not kolejka OrElse (kolejka AndAlso Int(okresy(i).OkresId) = Int(okresy(i - 1).OkresId)) Then
                                        KolorujGrid(dgv2.Rows(0), i)
                                    End If
                                End If

                            Else
                                ' A failed period query ends the loop with Liczone false, so
                                ' the final tip shows "Błąd".
                                Liczone = False
                                Exit For
                            End If
                        Next
                        ' Margin 0 of the totals row is recomputed from the final totals after
                        ' all periods are summed.
                        If firstRow("netto0") <> 0 Then
                            firstRow("marza0") = Math.Round((firstRow("netto0") - firstRow("koszt0")) / firstRow("netto0") * 100, 2)
                        End If
                        pg1.Value = 95
                        Refresh()
                        Application.DoEvents()

                        ' Searching from the start, the first String column gets the row
                        ' count. It keeps the "Razem" label only if it is the column that
                        ' received it above.
                        For i = 0 To pola_wl.Count - 1
                            If pola_wl(i).TypPola > 0 Then
                                If firstRow(pola_wl(i).PoleSQL).GetType Is GetType(String) Then
                                    If firstRow(pola_wl(i).PoleSQL).ToString.Contains("Razem") Then
                                        firstRow(pola_wl(i).PoleSQL) = "Wierszy: " & DTwynik.Rows.Count.ToString & " / Razem: "
                                    Else
                                        firstRow(pola_wl(i).PoleSQL) = "Wierszy: " & DTwynik.Rows.Count.ToString

                                    End If

                                    Exit For
                                End If

                            End If
                        Next

                        If Not (cmb_co_liczyc_ID = 11 OrElse cmb_co_liczyc_ID = 10) AndAlso ch_ilosci.Checked AndAlso ch_StanMag.Checked Then

                            ' Stock quantities at bbDK and bbdat are read per product (case 1)
                            ' or summed per product group (case 3).
                            If cmb_co_liczyc_ID = 1 OrElse cmb_co_liczyc_ID = 3 Then

                                Select Case cmb_co_liczyc_ID
                                    Case 1
                                        sqlSelect = "SELECT tw_id as dok_PlatnikId, ISNULL (ilstart,0) as ilstart, ISNULL (ilend,0) as ilend FROM dbo.tw__Towar T " & NewLine(1)
                                    Case 3
                                        sqlSelect = "SELECT ISNULL (T.tw_IdGrupa,0) as dok_PlatnikId, SUM (ISNULL (ilstart,0)) as ilstart, SUM (ISNULL (ilend,0)) as ilend FROM dbo.tw__Towar T " & NewLine(1)
                                End Select
                                sqlSelect &= "LEFT JOIN (SELECT A.mr_TowId, SUM (A.mr_ilosc-isnull(R.mr_ilosc,0))  as ilstart " & NewLine(1)
                                sqlSelect &= "FROM dok_magruch A INNER JOIN dok_magwart W on A.mr_SeriaId = W.mw_SeriaId" & NewLine(1)
                                sqlSelect &= "LEFT JOIN (SELECT ISNULL( SUM( C.mr_ilosc ), 0 ) mr_ilosc, C.mr_doId from dok_magruch C where C.mr_data<=" & dt2str(bbDK, Daty2StrEnum.Dt2StrSQL) & " group by C.mr_doId) R on R.mr_DoId = A.mr_id" & NewLine(1)

                                sqlSelect &= "WHERE " & vbTab & "W.mw_pozid in (SELECT TOP 1 T.mw_pozid  FROM dok_magwart T  WHERE T.mw_SeriaId = W.mw_seriaid and T.mw_data<=" & dt2str(bbDK, Daty2StrEnum.Dt2StrSQL) & "  ORDER BY mw_data DESC, mw_pozid DESC)" & NewLine(1)
                                ' With any warehouse allowed, only movements that have a
                                ' warehouse are counted.
                                sqlSelect &= vbTab & vbTab & "   and  " & IIf(OpcMag.IsDowolneChecked, "ISNULL (A.mr_magid,-1)>-1", "A.mr_magid in (" & OpcMag.ZaznaczoneIdSQLStr & ")") & " and A.mr_data<=" & dt2str(bbDK, Daty2StrEnum.Dt2StrSQL) & " and  A.mr_ilosc > isnull(R.mr_ilosc,0)" & NewLine(1)
                                sqlSelect &= "GROUP BY mr_TowId) as RemS ON RemS.mr_TowId=T.tw_Id" & NewLine(1)

                                sqlSelect &= "LEFT JOIN (SELECT A.mr_TowId, SUM (A.mr_ilosc-isnull(R.mr_ilosc,0))  as ilend " & NewLine(1)
                                sqlSelect &= "FROM dok_magruch A INNER JOIN dok_magwart W on A.mr_SeriaId = W.mw_SeriaId" & NewLine(1)
                                sqlSelect &= "LEFT JOIN (SELECT ISNULL( SUM( C.mr_ilosc ), 0 ) mr_ilosc, C.mr_doId from dok_magruch C where C.mr_data<=" & dt2str(bbdat, Daty2StrEnum.Dt2StrSQL) & " group by C.mr_doId) R on R.mr_DoId = A.mr_id" & NewLine(1)

                                sqlSelect &= "WHERE " & vbTab & "W.mw_pozid in (SELECT TOP 1 T.mw_pozid  FROM dok_magwart T  WHERE T.mw_SeriaId = W.mw_seriaid and T.mw_data<=" & dt2str(bbdat, Daty2StrEnum.Dt2StrSQL) & "  ORDER BY mw_data DESC, mw_pozid DESC)" & NewLine(1)
                                sqlSelect &= vbTab & vbTab & "   and  " & IIf(OpcMag.IsDowolneChecked, "ISNULL (A.mr_magid,-1)>-1", "A.mr_magid in (" & OpcMag.ZaznaczoneIdSQLStr & ")") & " and A.mr_data<=" & dt2str(bbdat, Daty2StrEnum.Dt2StrSQL) & " and  A.mr_ilosc > isnull(R.mr_ilosc,0)" & NewLine(1)
                                sqlSelect &= "GROUP BY mr_TowId) as RemK ON RemK.mr_TowId=T.tw_Id" & IIf(cmb_co_liczyc_ID = 1, "", " GROUP BY ISNULL (T.tw_IdGrupa,0)") & NewLine(1)

                                If Liczone AndAlso sql_Select(Myconn.SqlConn, True, GridSP, sqlSelect, "Błąd odczytania remanentu: " & dt2str(bbDK, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(bbdat, Daty2StrEnum.Dt2StrPolska), Nothing, 25 * 60, Nothing) Then
                                    pg1.Value = 98
                                    Refresh()
                                    Application.DoEvents()
                                    If Liczone Then
                                        ' whTmpNetto and whTmpIL are reused here as the start
                                        ' and end stock totals.
                                        whTmpNetto = 0
                                        whTmpIL = 0
                                        For Each GridSpRowSpr In GridSP.Rows

                                            GridtmpRow = DTwynik.Rows.Find(GridSpRowSpr("dok_PlatnikId"))

                                            ' Only keys already in the result get stock values,
                                            ' and the totals row sums only those matched rows.
                                            If Not GridtmpRow Is Nothing Then
                                                GridtmpRow("RemStart") = GridSpRowSpr("ilstart")
                                                whTmpNetto += GridSpRowSpr("ilstart")
                                                GridtmpRow("RemEnd") = GridSpRowSpr("ilend")
                                                whTmpIL += GridSpRowSpr("ilend")
                                            End If
                                        Next

                                        firstRow("RemStart") = whTmpNetto
                                        firstRow("RemEnd") = whTmpIL

                                    End If
                                End If

                            End If
                        End If

                        pg1.Value = 100
                        Refresh()
                        Application.DoEvents()
                        pg1.Visible = False

                        bt_przerwij.Visible = False
                        lk_kopiuj.Visible = True

                        TrwaLiczenie(True)

                        ' WyliczoneDane_ID records which report the grid now holds. The photo
                        ' option is offered only for the product report.
                        WyliczoneDane_ID = cmb_co_liczyc_ID
                        If WyliczoneDane_ID = 1 Then
                            ch_Zdjecie.Visible = True
                            ch_Zdjecie.Checked = zaz
                        Else
                            ch_Zdjecie.Visible = False
                            ch_Zdjecie.Checked = False

                        End If
                        Application.DoEvents()
                        TipShowUni(bt_wylicz, ToolTip1, IIf(Liczone, "Gotowe", "Błąd"), True, 1.5D)
                        If Liczone Then
                            dgv.Focus()
                        End If
                        ' Liczone is always cleared at the end, so the next click can start a
                        ' new run.
                        Liczone = False

                    End If
                End If
            End If
        End If
    End Sub

End Class
