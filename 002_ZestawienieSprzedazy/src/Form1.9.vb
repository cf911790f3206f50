Imports ADODB
Imports System.IO
Imports System.Data.SqlClient

Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Public Const Reg_Proj_Update_Url As String = "https://vendor.example/dane/AktualneWersje/ZestawienieSprzedazy.xml"






    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown


        Dim fm_konfig As New fm_konfiguracja_bazy


        If fm_konfig.Init(Me, fm_konfiguracja_bazy.RodzajUzyciaEnum.GETITprogram, reg_proj, Reg_Proj_XML, fm_konfiguracja_bazy.RodzajBazLoginEnum.GtLogin, "", "", "", False, fm_konfiguracja_bazy.ZapiszWybranaBazeEnum.NieZapisujWybranejBazy) = False Then
            ' Each exit path lets pending window messages run before End stops the process.
            Call Application.DoEvents() : End
        End If

        ' Without the login data passed in, -1 makes the login dialog below run once the
        ' connection is set up.
        If fm_konfig.com_dll = False Then
            Call fm_konfig.ShowDialog(Me)
            Myconn.GTUserId = -1
        Else
            Myconn.GTUserId = fm_konfig.com_GTUserID
            Myconn.GTUserNazwiskoImie = fm_konfig.com_GTUserNazwiskoImie
            Myconn.GTUserHaslo = fm_konfig.com_GTUserPasswd
            Myconn.GTMagazynId = fm_konfig.com_GTMagId

        End If
        If fm_konfig.fmResult = False Then
            Call Application.DoEvents() : End
        End If

        Myconn.GTNazwaPodmiotu = fm_konfig.SQLWybranyPodmiot
        Myconn.GTPodmiotIdx = CInt(fm_konfig.SQLIntWybranyPodmiot)
        Myconn.SqlBaza = fm_konfig.SQLWybranaBaza
        Myconn.SqlLogin = fm_konfig.SQLServerLogin.Trim
        Myconn.SqlHaslo = fm_konfig.SQLServerHaslo
        Myconn.WinAuth = fm_konfig.SQLServerWinAuth
        Myconn.SqlSrv = fm_konfig.SQLServerNazwa.Trim
        Myconn.GTWersja = fm_konfig.SQLWersjaBazy

        fm_konfig.Dispose()

        ' The licence check, the login dialog and the configuration all use Myconn.SqlConn, so the
        ' connection must be set up first.
        If UstawSQL(Myconn, reg_proj, Me) = False Then
            Call Application.DoEvents() : End
        End If

        If LicInfo.ReadLicenseDB(Myconn.SqlConn, False, "", False) = False Then
            Call Application.DoEvents() : End
        End If

        LicInfo.SetUpMenu(PomocToolStripMenuItem)

        Call NowaWersja.Init(Reg_Proj_Update_Url, Reg_Proj_XML, 1, True, PomocToolStripMenuItem, pg1, pic_NewVersion, pg_txt, MinWersjaUprawenien, WersjaProgramu, "", Nothing)


        If Myconn.GTUserId = -1 Then

            Dim F As New GT_Login

            If F.Init(Myconn.SqlConn, Reg_Proj_XML, False, -1, "") = True Then
                Call F.ShowDialog(Me)

                If F.fmResult >= 0 Then

                    Myconn.GTUserNazwiskoImie = F.GTNazwiskoImie
                    Myconn.GTUserId = F.GTUserId
                    Myconn.GTUserHaslo = F.GTHaslo
                    Myconn.GTMagazynId = F.GTMagazynId
                    Myconn.GTKasaId = F.GTKasaId
                Else
                    Call Application.DoEvents() : End
                End If
            Else
                Call Application.DoEvents() : End
            End If

        End If


        ' Configuration record 0 holds the program-wide settings: allowed users, colouring and the
        ' last version run.
        konf = New Konfiguracja_RALSAZA(Myconn.SqlConn, 0, ProgramNumer, Nothing)
        ' First run against this database: -1 in the lists means everyone or everything. The
        ' current version is stored so the version checks below do not prompt.
        If konf.DefaultData = True Then
            konf.VStr6 = "-1"
            konf.VStr7 = "-1"
            konf.VStrL8 = "-1"
            konf.VStrL9 = "-1"
            konf.VInt10 = WersjaProgramu
            konf.WriteConfig(Nothing, Nothing)
        End If

        ' Empty lists are reset to "-1" so the user check below always has a value to parse.
        If String.IsNullOrEmpty(konf.VStr6) Then
            konf.VStr6 = "-1"
            konf.WriteConfig(Nothing, Nothing)
        End If

        If String.IsNullOrEmpty(konf.VStr7) Then
            konf.VStr7 = "-1"
            konf.WriteConfig(Nothing, Nothing)
        End If

        Dim LUserId = Wybor_Opcji.Str2LId(konf.VStr6)

        ' User id 1, or a list that contains -1, skips the check. Any other user must be on the
        ' stored list, or the program ends.
        If Not (Myconn.GTUserId = 1) AndAlso Not LUserId.Contains(-1) Then


            If Not LUserId.Contains(Myconn.GTUserId) Then
                blad("Wybrany użytkownik nie ma uprawnień do uruchomienia programu", Nothing, Nothing, Nothing)
                Call Application.DoEvents() : End
            End If
        End If

        ' A tax number that does not match only switches on demo mode. The time-limited check
        ' below decides what demo mode allows.
        If SprawdzNip(Myconn.SqlConn, okNip, False, Nothing) = False Then
            Demo = True
        End If

        If Not Konfiguracja_RALSAZA.SprawdzWersjaDemoCzasowa(ProgramNumer, Demo, WersjaDoPisania, WersjaUprawenien, Myconn.SqlConn, reg_proj, DemoData, Licencja_Numer, lk_WerDemo, okNip, False, "<c><b>Aktywowano czasową wersję próbną programu <RegProj></b><cr>Wersja DEMO aktywna do dnia: <DemoData><cr>Po minięciu okresu testowego funkcjonalność programu zostanie ograniczona do pracy z podmiotem DEMO o NIP 111-11-11-111", "<c><b>Uruchomiono wersję testową programu.</b><cr>Program będzie działał bez ograniczeń do dnia: <DemoData>", "<c><b>Uruchomiono wersję DEMO programu. Minął czas testowy.</b><cr>Program bez ograniczeń działa tylko z podmiotem DEMO o numerze NIP 111-11-11-111") Then
            blad("Uruchomiono wersję DEMO programu. Minął 14 dniowy czas testowy." & Environment.NewLine & "Program bez ograniczeń analizuje dane do dnia: " & dt2str(DemoDataMax, Daty2StrEnum.Dt2StrPolska) & Environment.NewLine & "lub z podmiotem testowym o umerze NIP 111-11-11-111" & Environment.NewLine & "bez ograniczeń czasowych", Nothing, Nothing, Nothing)
        End If

        If SetInsertGT_pd_Sesja(Myconn.GTUserId, pdSesjaApplicationId.Subiekt, Myconn.SqlConn) = False Then
            ' No is the default button, so pressing Enter ends the program.
            If MsgBox("Nie udało się poprawnie sesji połączeniowej z Subiektem GT. Niektóre obliczenia mogą nie być poprawne. Kontynuować ?", vbDefaultButton2 Or vbYesNo Or vbQuestion, "Pytanie") = vbNo Then
                End
            End If
        End If

        If init_form() = False Then
            End
        End If

        pg_txt.Text = "Zalogowano: " & Myconn.GTUserNazwiskoImie

        Me.WindowState = FormWindowState.Maximized

        ch_koloruj.Checked = konf.VBool1
        ' VInt10 is the highest program version run on this database. A newer copy must confirm
        ' before it migrates old templates and raises the stored version. Declining closes the
        ' connection and ends.
        If (konf.VInt10 < WersjaProgramu) Then
            If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono nowszą wersję programu. Wymagana jest aktualizacja programu na wszystkich stanowiskach. Czy kontynuować ?", vbDefaultButton2 Or vbQuestion Or vbYesNo, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                ' Templates saved before 3.20 need their report type renumbered.
                If konf.VInt10 < 320 Then
                    UpdateTo3_20()
                End If
                konf.VInt10 = WersjaProgramu
                konf.WriteConfig(Nothing, Nothing)
            Else
                Myconn.SqlConn.Close()
                Call Application.DoEvents() : End
            End If

        End If

        ' An older copy than the stored version never continues, whether or not the user accepts
        ' the update.
        If (konf.VInt10 > WersjaProgramu) Then

            Dim PokazZaktualizujAutomatycznie As Boolean = False

            ' Automatic update is offered only when the published version is at least the stored
            ' one. Otherwise only the download page is offered.
            If NowaWersja.UpdateInfoVersion() = True AndAlso NowaWersja.NewProgramVersion >= konf.VInt10 Then
                PokazZaktualizujAutomatycznie = True
            End If

            If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono starszą wersję programu, niż ostatnio uruchamiana na innych stanowiskach (wersja: " & konf.VInt10.ToString("##0") & ")." & NewLine(1) & "Proszę dokonać aktualizacji programu. " & NewLine(1) & If(PokazZaktualizujAutomatycznie, "Czy dokonać automatycznej aktualizacji ?", "Czy otworzyć stronę WWW do pobrania najnowsze wersji programu ?"), vbDefaultButton2 Or vbQuestion Or vbYesNo, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                If PokazZaktualizujAutomatycznie = True Then
                    If NowaWersja.DownloadUpdateFiles("", "", pg1) = True Then
                        If NowaWersja.UpdateMainProgram("") = False Then
                            blad("Błąd aktualizacji programu", Nothing, Nothing, Nothing)
                        End If
                    Else
                        blad("Błąd pobrania nowej wersji programu", Nothing, Nothing, Nothing)
                    End If
                Else
                    System.Diagnostics.Process.Start("https://vendor.example/zestawienia-sp-dla-subiekta-gt/")
                End If
            End If
            Myconn.SqlConn.Close()
            Call Application.DoEvents() : End

        End If

    End Sub


    Private Sub ch_prowizja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_prowizja.CheckedChanged
        Pnl_Prowizja.Visible = ch_prowizja.Checked
        ' Commission settings are refreshed only when commission is switched on. Switching it off
        ' just hides the panel.
        If ch_prowizja.Checked = True Then
            Call ProwizjaJakaZmiana()
        End If
    End Sub


    Private Sub UpdateTo3_20()
        Dim sqltext As String
        Dim tran As SqlTransaction = Nothing
        Try

            ' Saved templates keep the report type in konf_int3 (VInt3 is cmb_co_liczyc_ID). This
            ' raises every stored type above 3 by one, so 4 becomes 5 and types 0 to 3 stay as
            ' they are. Running it a second time would shift them again. The stored version check
            ' before the call and the version written right after it keep it to a single run.
            sqltext = "UPDATE dbo.ralsaza_konfiguracja SET konf_int3=konf_int3+1 " &
                               "WHERE konf_prgId=13 AND konf_konfId>=15 AND konf_int3>3"

            tran = Myconn.SqlConn.BeginTransaction

            If sql_Exec(Myconn.SqlConn, True, sqltext, "Bład aktualizacji bazy danych Do wersji 3.20", tran, Nothing, 1500) Then
                tran.Commit()
            Else
                tran.Rollback()
                Myconn.SqlConn.Close()
                Call Application.DoEvents() : End
            End If

        Catch ex As Exception
            If tran IsNot Nothing Then tran.Rollback()
            blad("Bład aktualizacj bazy danych Do wersji 3.20", ex, Nothing, Nothing)
            Myconn.SqlConn.Close()
            Call Application.DoEvents() : End
        End Try

    End Sub

    Private Sub InstrukcjaObsługiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstrukcjaObsługiToolStripMenuItem.Click

        ' Quotes are stripped from the executable path. If no directory is left, the current
        ' directory is used instead.
        Dim instrukcja As String = Path.GetDirectoryName(Environment.GetCommandLineArgs()(0).Replace(ControlChars.Quote, "").Replace(ControlChars.Quote, "").Replace(ControlChars.Quote, "").Trim)

        If IsNothing(instrukcja) OrElse instrukcja.Length = 0 Then
            instrukcja = System.Environment.CurrentDirectory
        End If

        instrukcja = instrukcja & "\InstrukcjaZestawieniaSprzedazy.pdf"


        ' Paths of 250 characters or more are rejected before opening. A missing manual is ignored
        ' without a message.
        If instrukcja.Length < 250 Then
            Try
                If File.Exists(instrukcja) = True Then
                    Process.Start(instrukcja)
                End If
            Catch ex As Exception
                blad("Błąd uruchomienia opisu", ex, Nothing, Nothing)
            End Try

        Else
            blad("Zbyt długa ścieżka-katalog dostępu do pliku pomocy" & Wspolne_RALSAZA.NewLine(1) & instrukcja, Nothing, Nothing, Nothing)
        End If


    End Sub

    Private Sub bt_przerwij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_przerwij.Click
        Liczone = False
    End Sub


    Private Sub ch_ilosci_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ch_ilosci.CheckedChanged

        If ch_ilosci.Checked = True And (cmb_co_liczyc_ID = 1 Or cmb_co_liczyc_ID = 3) Then
            ch_StanMag.Enabled = True
        Else
            ' For the document-count types the checkbox stays enabled whatever the quantities
            ' setting is.
            If Not (cmb_co_liczyc_ID = 0 Or cmb_co_liczyc_ID = 2 Or cmb_co_liczyc_ID = 7 Or cmb_co_liczyc_ID = 8 Or cmb_co_liczyc_ID = 9 Or cmb_co_liczyc_ID = 13 Or cmb_co_liczyc_ID = 14) Then
                ch_StanMag.Enabled = False
            End If
        End If

    End Sub


    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.F5 Then bt_wylicz_Click(Nothing, Nothing)
        ' F9 toggles the photo option only while it is visible.
        If e.KeyCode = Keys.F9 Then
            If ch_Zdjecie.Visible = True Then
                If ch_Zdjecie.Checked = True Then
                    ch_Zdjecie.Checked = False
                Else
                    ch_Zdjecie.Checked = True
                End If
            End If
        End If
    End Sub


    Private Sub cmb_co_liczyc_SelectedIndexChanged()

        Dim LId As Integer

        LId = cmb_co_liczyc_ID
        ' WybraneId is one-based and the report type is zero-based, so the first menu entry is
        ' type 0. LId keeps the previous type so the checkbox state can be kept within one group
        ' of types.
        cmb_co_liczyc_ID = cmbM_CoLiczyc.WybraneId - 1

        ch_StanMag.Text = "&Stan Mag."
        ' For types 1 and 3 with quantities on, the checkbox means stock level. For the types in
        ' the next branch it means document count. It is cleared only when the type moves into a
        ' group from outside it, because the same tick would then mean something else.
        If ((cmb_co_liczyc_ID = 1) Or (cmb_co_liczyc_ID = 3)) And ch_ilosci.Checked = True Then
            ch_StanMag.Enabled = True
            Select Case LId
                Case 1, 3
                Case Else
                    ch_StanMag.Checked = False
            End Select
        ElseIf ((cmb_co_liczyc_ID = 0) Or (cmb_co_liczyc_ID = 2) Or (cmb_co_liczyc_ID = 7) Or (cmb_co_liczyc_ID = 8) Or (cmb_co_liczyc_ID = 9) Or (cmb_co_liczyc_ID = 13) Or (cmb_co_liczyc_ID = 14)) Then
            ch_StanMag.Enabled = True
            ch_StanMag.Text = "Il&ość dok."
            Select Case LId
                Case 0, 2, 7, 8, 9, 13, 14
                Case Else
                    ch_StanMag.Checked = False
            End Select
        Else
            ch_StanMag.Enabled = False
        End If

        ' Type 5 hides summing, empty rows, year-on-year and colouring, and clears the empty-rows
        ' flag so a hidden option cannot affect the result.
        If cmb_co_liczyc_ID = 5 Then
            lb_Sumowanie.Visible = False
            lk_sumowanie.Visible = False
            ch_PusteWiersze.Visible = False
            ch_PusteWiersze.Checked = False
            ch_rok_rok.Visible = False
            ch_koloruj.Visible = False

        Else
            lb_Sumowanie.Visible = True
            lk_sumowanie.Visible = True
            ' Type 6 shows summing but not the empty-rows option.
            ch_PusteWiersze.Visible = If(cmb_co_liczyc_ID = 6, False, True)
            ch_rok_rok.Visible = True
            ch_koloruj.Visible = True

        End If

        If cmb_co_liczyc_ID = 4 Then
            pb_przeczytaj.Visible = True
        Else
            pb_przeczytaj.Visible = False
        End If

        If cmb_co_liczyc_ID = 7 Then
            num_PominProwizjeObrot.Visible = ch_prowizja.Checked
            ch_PominProwizjeObrot.Visible = ch_prowizja.Checked
        Else
            num_PominProwizjeObrot.Visible = False
            ch_PominProwizjeObrot.Visible = False
        End If

        ' This runs after the checkbox rules above, so for types 10 and 11 it overrides them and
        ' always enables the checkbox. The value columns, currency, issuer and keeper filters are
        ' cleared and locked for these types.
        If cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11 Then
            ch_StanMag.Enabled = True
            ch_ilosci.Enabled = False
            ch_ilosci.Checked = False
            ch_koszt.Enabled = False
            ch_koszt.Checked = False
            ch_marza.Enabled = False
            ch_marza.Checked = False
            ch_zysk.Enabled = False
            ch_zysk.Checked = False
            ch_prowizja.Enabled = False
            ch_prowizja.Checked = False
            cmbM_waluta.WybierzOpcjeID(-1)
            lk_Waluta.Enabled = False
            lb_Waluta.Enabled = False
            lk_Waluta.Visible = False
            lb_Waluta.Visible = False
            lk_Platnosc.Enabled = False
            OpcWystawil.ZaznaczID(-1, True)
            lk_WystawilDok.Enabled = False
            lk_Dokumenty.Enabled = False
            lk_Dokumenty.Visible = False
            lb_Dokumenty.Visible = False



            OpcOpiekun.ZaznaczID(-1, True)
            lk_OpiekunKh.Enabled = False
        Else

            ch_ilosci.Enabled = True
            ch_koszt.Enabled = True
            ch_marza.Enabled = True
            ch_zysk.Enabled = True
            ch_prowizja.Enabled = True
            lk_Waluta.Enabled = True
            lb_Waluta.Enabled = True
            lk_Waluta.Visible = True
            lb_Waluta.Visible = True
            lk_Platnosc.Enabled = True
            lk_WystawilDok.Enabled = True
            lk_Dokumenty.Enabled = True
            lk_Dokumenty.Visible = True
            lb_Dokumenty.Visible = True

            lk_OpiekunKh.Enabled = True
            ch_PusteWiersze.Enabled = True
        End If

    End Sub

    Private Sub bt_zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zapisz.Click

        Dim Name As String
        Dim nrrec As Integer = -1
        Dim LConf As Konfiguracja_RALSAZA

        ' Saving is refused while a calculation is running. Liczone is cleared by the stop button.
        If Liczone = True Then
            Call TipShowUni(bt_SaveExcel, ToolTip1, "Trwa liczenie", True, 1.5D)
            Exit Sub
        End If


        Name = InputBox("Podaj nazwę zestawiania do zapisania", "Zapis stanu zestawienia")

        If String.IsNullOrEmpty(Name) = False Then
            ' nrrec starts at -1, so a template is written only when the query succeeds and gives
            ' back a non-negative id. New ids are MAX + 1 but never below 15, which leaves the
            ' lower ids (0 holds the main settings) alone. For example, MAX 0 gives 15 and MAX 17
            ' gives 18.
            If sql_Select_Value(Myconn.SqlConn, True, nrrec, "SELECT MAX (konf_konfId) AS ID FROM dbo.ralsaza_konfiguracja WHERE konf_PrgId=" & ProgramNumer.ToString, "ID", "Błąd odczytu danych konfiguracji", Nothing, 1500, Nothing) = True AndAlso nrrec > -1 Then
                If nrrec < 15 Then
                    nrrec = 15
                Else
                    nrrec += 1
                End If

                Dim LOkresStr As String
                ' Several ranges are stored as From|To pairs joined by "%", for example
                ' From|To%From|To. A single period is one From|To pair.
                If LOkres.PrzedzialDat = True Then

                    LOkresStr = ""
                    For Each PrzedzDat In LOkres.PrzedzialDatLst
                        LOkresStr += IIf(LOkresStr.Length > 0, "%", "") & dt2str(PrzedzDat.DataOd, Daty2StrEnum.Dt2StrPolska) & "|" & dt2str(PrzedzDat.DataDo, Daty2StrEnum.Dt2StrPolska)
                    Next
                Else
                    LOkresStr = dt2str(LOkres.DataOd, Daty2StrEnum.Dt2StrPolska) & "|" & dt2str(LOkres.DataDo, Daty2StrEnum.Dt2StrPolska)
                End If

                Dim krin_wystawil As String = Konfiguracja_RALSAZA.ZakodujParametry(OpcWystawil.ZaznaczoneIdStrToSplit)
                Dim krin_kh As String = Konfiguracja_RALSAZA.ZakodujParametry(OpcKhGrupa.ZaznaczoneIdStrToSplit, OpcKhCecha.ZaznaczoneIdStrToSplit, OpcMag.ZaznaczoneIdStrToSplit, OpcDokWybor.ZaznaczoneIdStrToSplit, OpcOpiekun.ZaznaczoneIdStrToSplit)
                Dim krin_tw As String = Konfiguracja_RALSAZA.ZakodujParametry(OpcTwGrupa.ZaznaczoneIdStrToSplit, OpcTwCecha.ZaznaczoneIdStrToSplit, cmb_miasto.Text.Trim, OpcWojewodztwo.ZaznaczoneIdStrToSplit, cmbM_waluta.WybranaNazwa)
                ' Without the model feature the model filter is always saved as "-1".
                Dim pobr_ID As String = Konfiguracja_RALSAZA.ZakodujParametry(LOkresStr, OpcFirma.ZaznaczoneIdStrToSplit, If(CzyJestModel, OpcTwModel.ZaznaczoneIdStrToSplit, "-1"), OpcKategoria.ZaznaczoneIdStrToSplit, OpcTwRodzaj.ZaznaczoneIdStrToSplit)

                ' If any encoded field is too long, nothing is saved and the user sees an error.
                ' The limits are 5000 for each long field and 255 for the issuer list.
                If krin_kh.Length < 5000 AndAlso krin_tw.Length < 5000 AndAlso pobr_ID.Length < 5000 AndAlso krin_wystawil.Length < 255 Then

                    LConf = New Konfiguracja_RALSAZA(Myconn.SqlConn, nrrec, ProgramNumer, Nothing) With {.VStr1 = Name,
                                                               .VStr2 = krin_wystawil,
                                                               .VStrL8 = krin_kh,
                                                               .VStrL9 = krin_tw,
                                                               .VStrL10 = pobr_ID,
                                                               .VBool1 = ch_Netto.Checked,
                                                               .VBool2 = ch_ilosci.Checked,
                                                               .VBool3 = ch_StanMag.Checked,
                                                               .VBool4 = ch_koszt.Checked,
                                                               .VBool5 = ch_marza.Checked,
                                                               .VBool6 = ch_zysk.Checked,
                                                               .VBool7 = ch_koloruj.Checked,
                                                               .VBool8 = ch_rok_rok.Checked,
                                                               .VBool9 = ch_PusteWiersze.Checked,
                                                               .VBool10 = ch_PominUslJedn.Checked}


                    ' -3 marks a list of ranges and -2 a free date range. Any other value is the
                    ' chosen period type.
                    If LOkres.PrzedzialDat = True Then
                        LConf.VInt1 = -3
                    ElseIf LOkres.DataDowolna Then
                        LConf.VInt1 = -2
                    Else
                        LConf.VInt1 = LOkres.WybranyRodzajOkresu
                    End If


                    LConf.VInt2 = cmbM_sumowanie.WybraneId
                    LConf.VInt3 = cmb_co_liczyc_ID
                    LConf.VInt4 = cmbM_firma.WybraneId
                    LConf.VInt5 = cmbM_PlatnoscDok.WybraneId
                    LConf.VInt6 = If(ch_PominZyskTransport.Checked, 1, 0)
                    LConf.VInt7 = num_PominPlatnoscDni.Value
                    LConf.VInt8 = cmbM_ZyskDok.WybraneId
                    LConf.VInt9 = num_ZyskPlatnoscDni.Value
                    LConf.VInt10 = cmbM_Okres.WybraneId

                    ' -1 means commission is off. The percentage is saved either way.
                    LConf.VMoney1 = If(ch_prowizja.Checked, cmbM_Prowizja.WybraneId, -1)
                    LConf.VMoney2 = num_ProwPrc.Value

                    ' Packs both activity filters into one number: the product choice plus one in
                    ' the low part, the customer choice plus one times 16 above it. For example,
                    ' product id 2 and customer id 1 give 3 + 2 * 16 = 35, and -1 for both gives
                    ' 0. The product part must stay below 16, or it spills into the customer part.
                    LConf.VMoney3 = cmbM_TwAkt.WybraneId + 1 + (1 + cmbM_KhAkt.WybraneId) * 16
                    LConf.VMoney5 = 3081974

                    If LConf.WriteConfig(Nothing, Nothing) = False Then
                        blad("Błąd zapisu szablonu zestawienia", Nothing, Nothing, Nothing)
                        Exit Sub
                    End If

                    Call TipShowUni(bt_zapisz, "Zapisane", True, 1.5D)
                Else
                    blad("Bład zapisu szablonu. Zbyt dużo danych", Nothing, Nothing, Nothing)
                End If

            End If
        End If



    End Sub


End Class
