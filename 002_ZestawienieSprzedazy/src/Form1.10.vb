Option Explicit On
Imports System.Data.SqlClient
Imports Wspolne_RALSAZA
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.ComponentModel
Imports System.Linq
Imports OfficeOpenXml
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Delegate Sub DelegateBack()
    Public Delegate Sub DelegateClose()
    Public Delegate Sub DelegateFront()
    Public Delegate Sub DelegateSetProcent(twid As Integer, myConnSql As SqlConnection)

    Public Enum OkresyEnum
        Brak = -2
        Dzien = 6

        Tydzien = 1
        Miesiac = 2
        Kwartal = 3
        PolRocze = 4
        Rok = 5
    End Enum

    Public Enum OkresyPodsumowanie
        BrakPodsumowania = 0
        PodsumowanieNaPoczatku = 1
        PodsumowanieNaKoncu = 2
    End Enum

    Public Structure OkresyStructure
        Public Id As Integer
        Public DataOd As Date
        Public DataDo As Date
        Public Nazwa As String
        Public OkresId As Decimal
    End Structure


    ''' <summary>
    ''' Writes the visible columns of dgvE to a new workbook, followed by the single totals row from
    ''' dgvSuma. Headers go in row 1, data rows start at row 2, and the totals row sits directly
    ''' under the last data row in bold. For example, 10 data rows fill rows 2–11 and the totals go
    ''' in row 12. Returns False on any exception, after reporting it through blad.
    ''' </summary>
    Private Function ZapiszExcelZestawienieZSuma(dgvE As DataGridView, dgvSuma As DataGridView, FLN As IO.FileInfo) As Boolean
        Dim rtn As Boolean

        ' The totals are always read from Rows(0), so zero or several summary rows are refused
        ' before anything is written.
        If dgvSuma.Rows.Count <> 1 Then
            blad("Błąd z podsumowaniem zawiera więcej niż jeden wiersz", Nothing, Nothing, Nothing)
            Return False
        End If

        Try
            ' This tracks the longest header among the numeric columns only. Above 15 characters,
            ' the header row grows to height 40 and wraps.
            Dim twidthmax As Integer = 1
            Dim kolor As Boolean = ch_koloruj.Checked
            Dim pck As New ExcelPackage(FLN)
            Dim ws As ExcelWorksheet = pck.Workbook.Worksheets.Add("Arkusz1")
            Dim kol As Integer = 1

            ws.Row(1).Style.Font.Bold = True
            ws.Row(1).Style.VerticalAlignment = Style.ExcelVerticalAlignment.Center
            ws.Row(1).Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Center

            ws.Row(1).Height = 20

            ws.TabColor = Color.Black
            ws.DefaultRowHeight = 12
            If LOkres.PrzedzialDat Then
                pck.Workbook.Properties.Title = "Zestawienie Sprzedaży w okresach"
            Else
                pck.Workbook.Properties.Title = "Zestawienie Sprzedaży za okres:  " &
                   dt2str(LOkres.DataOd, Daty2StrEnum.Dt2StrPolska) &
                   " - " & dt2str(LOkres.DataDo, Daty2StrEnum.Dt2StrPolska)
            End If
            pck.Workbook.Properties.Author = "Zestawienia Sprzedaży dla Subiekta GT"
            pck.Workbook.Properties.Company = "Firma Przykładowa"
            ' This is -1 for an empty grid, in which case the loop below writes only the totals
            ' row.
            Dim lmax As Integer = dgvE.Rows.Count() - 1
            For Each itm As DataGridViewColumn In dgvE.Columns
                If itm.Visible Then
                    Dim ColumnName As String = itm.Name
                    ws.Cells(1, kol).Value = itm.HeaderText

                    ' The name fragments that pick the column format must stay in step with the
                    ' list at the value-writing step. Otherwise a text column would go through the
                    ' Decimal conversion. The first matching branch wins.
                    If ColumnName.Contains("adr_") OrElse ColumnName.Contains("tw_") OrElse ColumnName.Contains("kh_") OrElse
                        ColumnName.Contains("pwd_Tekst") OrElse ColumnName.Contains("grt_") OrElse ColumnName.Contains("grk_") OrElse
                        ColumnName.Contains("mdt_") OrElse ColumnName.Contains("kat_Nazwa") OrElse ColumnName.Contains("bra_Nazwa") OrElse
                        ColumnName.Contains("reg_Nazwa") Then
                        ws.Column(kol).Style.Numberformat.Format = ("@")
                        ws.Column(kol).Width = 30
                    ElseIf ColumnName.Contains("dok_Data") OrElse ColumnName.Contains("pwd_Data") Then
                        ws.Column(kol).Style.Numberformat.Format = "yyyy-MM-dd"
                        ws.Column(kol).Width = 15
                        ws.Column(kol).Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Center
                    ElseIf ColumnName.Contains("pwd_Liczba") OrElse ColumnName.Contains("ildok") Then
                        ws.Column(kol).Style.Numberformat.Format = "#,##0"
                        ws.Column(kol).Width = 15
                    Else
                        ws.Column(kol).Style.Numberformat.Format = "#,##0.00"

                        If itm.HeaderText.Contains("Razem") Then
                            ws.Column(kol).Width = 20
                        Else
                            ws.Column(kol).Width = 15
                        End If
                        If (itm.HeaderText.Length) > twidthmax Then
                            twidthmax = itm.HeaderText.Length
                        End If
                    End If

                    ' The extra pass, ii = lmax + 1, takes the totals row instead of a data row.
                    For ii = 0 To lmax + 1
                        Dim row As DataGridViewRow
                        If ii <= lmax Then
                            row = dgvE.Rows(ii)
                        Else
                            row = dgvSuma.Rows.Item(0)
                        End If

                        ' DBNull cells are left empty. The totals cell is still bolded below.
                        If IsDBNull(row.Cells(ColumnName).Value) = False Then
                            If ColumnName.Contains("adr_") OrElse ColumnName.Contains("tw_") OrElse ColumnName.Contains("kh_") OrElse
                                ColumnName.Contains("pwd_Tekst") OrElse ColumnName.Contains("grt_") OrElse ColumnName.Contains("grk_") OrElse
                                ColumnName.Contains("mdt_") OrElse ColumnName.Contains("kat_Nazwa") OrElse ColumnName.Contains("bra_Nazwa") OrElse
                                ColumnName.Contains("reg_Nazwa") Then
                                Dim tmpTekst As String = CType(row.Cells(ColumnName).Value, String)
                                ws.Cells(ii + 2, kol).Value = tmpTekst
                            ElseIf ColumnName.Contains("dok_Data") OrElse ColumnName.Contains("pwd_Data") Then
                                Dim tmpData As Date = CType(row.Cells(ColumnName).Value, Date)
                                ws.Cells(ii + 2, kol).Value = tmpData
                            ElseIf ColumnName.Contains("pwd_Liczba") Then
                                Dim tmpInt As Integer = CType(row.Cells(ColumnName).Value, Integer)
                                ws.Cells(ii + 2, kol).Value = tmpInt
                            Else
                                ' Every column not matched above is converted to Decimal. A
                                ' non-numeric value throws, lands in the Catch, and the whole
                                ' export returns False.
                                Dim tmp As Decimal = CType(row.Cells(ColumnName).Value, Decimal)
                                ws.Cells(ii + 2, kol).Value = tmp
                            End If
                            If kolor Then
                                ' New Color is Color.Empty, so only cells given an explicit back
                                ' colour get a fill.
                                If row.Cells(ColumnName).Style.BackColor <> New Color Then
                                    ws.Cells(ii + 2, kol).Style.Fill.PatternType = Style.ExcelFillStyle.Solid
                                    ws.Cells(ii + 2, kol).Style.Fill.BackgroundColor.SetColor(row.Cells(ColumnName).Style.BackColor)
                                End If
                            End If
                        End If
                        If ii = lmax + 1 Then
                            ws.Cells(ii + 2, kol).Style.Font.Bold = True
                        End If
                    Next
                    kol += 1
                End If

            Next
            If twidthmax > 15 Then
                ws.Row(1).Height = 40
                ws.Row(1).Style.WrapText = True
            End If
            ' The workbook reaches disk only here. An exception before this point leaves no output
            ' file.
            pck.Save()
            pck.Dispose()
            rtn = True
        Catch ex As Exception
            blad("Błąd zapisu pliku Excel", ex, Nothing, Nothing)
            rtn = False
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Returns -1999999999, the default passed to ReadRegConfigKey, when the key has no value.
    ''' </summary>
    Friend Shared Function GetRegData(ByVal RegName As String) As Integer
        Dim rcr As New RegistryConfiguration(Reg_Proj_XML, False)
        Dim i As Integer = rcr.ReadRegConfigKey(RegName, -1999999999)
        Return i
    End Function

    ''' <summary>
    ''' Always returns True. The result of the write is not checked.
    ''' </summary>
    Friend Shared Function SetRegData(ByVal RegName As String, ByVal Value As Integer) As Boolean
        Dim rtn As Boolean = True
        Dim rcw As New RegistryConfiguration(Reg_Proj_XML, False)
        rcw.WriteRegConfigKey(RegName, Value)
        Return rtn
    End Function
    ''' <summary>
    ''' Loads a saved template into the filter and option controls. This is refused while a
    ''' calculation is running. An id of 0 or less from the dialog means nothing was chosen.
    ''' </summary>
    Private Sub bt_otworz_Click(sender As Object, e As EventArgs) Handles bt_otworz.Click
        If Liczone Then
            TipShowUni(bt_SaveExcel, ToolTip1, "Trwa liczenie", True, 1.5)
            Exit Sub
        End If

        Dim fmw As New fm_OtworzSzablonZestawienia


        fmw.ShowDialog(Me)
        Dim id As Integer = fmw.IDKonfiguracji
        fmw.Close()
        fmw.Dispose()

        If id <= 0 Then
            Exit Sub
        End If

        Dim k As New Konfiguracja_RALSAZA(Myconn.SqlConn, id, ProgramNumer, Nothing)
        Dim sNum As Integer
        ' DefaultData marks a record that was not found. Nothing is applied from it.
        If k.DefaultData Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If

        ' A record without this fixed value in VMoney5 is not accepted as a template of this
        ' report.
        If k.VMoney5 <> 3081974 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If
        Dim t As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStr2)

        Dim parFiltr As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStrL8)
        Dim parTW As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStrL9)
        Dim parOpcje As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStrL10)


        ' Parameters are positional. parFiltr and parTW need exactly 5 entries. parOpcje may have
        ' 2 to 5, and any missing model, category or kind entry clears that selection.
        If parFiltr.Length <> 5 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If
        If parTW.Length <> 5 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If
        If parOpcje.Length <> 2 And parOpcje.Length <> 3 And parOpcje.Length <> 4 And parOpcje.Length <> 5 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If

        cmbM_sumowanie.WybierzOpcjeID(k.VInt2)

        cmb_co_liczyc_ID = k.VInt3
        ' The stored value is zero-based while the option IDs are one-based. VInt3 = 0 selects
        ' option 1.
        cmbM_CoLiczyc.WybierzOpcjeID(cmb_co_liczyc_ID + 1)

        cmbM_firma.WybierzOpcjeID(k.VInt4)

        ' Out-of-range stored options fall back to option 1 with 0 days. A day count outside 0–999
        ' becomes 0.
        If k.VInt5 < 1 Or k.VInt5 > 3 Then
            cmbM_PlatnoscDok.WybierzOpcjeID(1)
            num_PominPlatnoscDni.Value = 0
        Else
            cmbM_PlatnoscDok.WybierzOpcjeID(k.VInt5)
            num_PominPlatnoscDni.Value = If(k.VInt7 <= 999 AndAlso k.VInt7 >= 0, k.VInt7, 0)
        End If

        If k.VInt10 < 1 Or k.VInt10 > 2 Then
            cmbM_PlatnoscDok.WybierzOpcjeID(1)
        Else
            cmbM_PlatnoscDok.WybierzOpcjeID(k.VInt10)
        End If

        If k.VInt8 < 1 Or k.VInt8 > 3 Then
            cmbM_ZyskDok.WybierzOpcjeID(1)
            num_ZyskPlatnoscDni.Value = 0
        Else
            cmbM_ZyskDok.WybierzOpcjeID(k.VInt8)
            num_ZyskPlatnoscDni.Value = If(k.VInt9 <= 999 AndAlso k.VInt9 >= 0, k.VInt9, 0)
        End If

        ' Any positive VInt6 turns the option on.
        ch_PominZyskTransport.Checked = If(k.VInt6 > 0, True, False)


        OpcKhGrupa.ZaznaczID(parFiltr(0))
        OpcKhCecha.ZaznaczID(parFiltr(1))
        OpcMag.ZaznaczID(parFiltr(2))
        OpcDokWybor.ZaznaczID(parFiltr(3))

        OpcOpiekun.ZaznaczID(parFiltr(4))


        OpcTwGrupa.ZaznaczID(parTW(0))
        OpcTwCecha.ZaznaczID(parTW(1))
        ' The model filter is touched only when models are available.
        If CzyJestModel Then
            If parOpcje.Length > 2 Then
                OpcTwModel.ZaznaczID(parOpcje(2))
            Else
                OpcTwModel.ZaznaczID(-1, True)
            End If
        End If

        If parOpcje.Length >= 4 Then
            OpcKategoria.ZaznaczID(parOpcje(3))
        Else
            OpcKategoria.ZaznaczID(-1, True)
        End If


        If parOpcje.Length = 5 Then
            OpcTwRodzaj.ZaznaczID(parOpcje(4))
        Else
            OpcTwRodzaj.ZaznaczID(-1, True)
        End If


        cmb_miasto.Text = parTW(2).Trim


        OpcWojewodztwo.ZaznaczID(parTW(3))
        cmbM_waluta.WybierzOpcjeNazwa(parTW(4))

        If t.Length = 1 Then
            If t(0).Length > 0 Then
                OpcWystawil.ZaznaczID(t(0))
            Else
                OpcWystawil.ZaznaczID(-1, True)
            End If
        Else
            OpcWystawil.ZaznaczID(-1, True)
        End If

        ' A VMoney1 value from 1 to 4 selects the commission option and turns commission on. A
        ' percentage outside 0 to below 1000 becomes 0.
        If k.VMoney1 > 0 AndAlso k.VMoney1 < 5 Then
            cmbM_Prowizja.WybierzOpcjeID(CType(k.VMoney1, Int32))

            ch_prowizja.Checked = True
            If k.VMoney2 >= 0 AndAlso k.VMoney2 < 1000 Then
                num_ProwPrc.Value = k.VMoney2
            Else
                num_ProwPrc.Value = 0
            End If
        Else
            ch_prowizja.Checked = False
            cmbM_Prowizja.WybierzOpcjeID(1)
            num_ProwPrc.Value = 0
        End If


        ' VMoney3 packs two 4-bit fields, each stored as choice + 1. The low nibble is product
        ' activity and the next nibble is customer activity. A nibble of 0 gives -1, meaning
        ' "any". Values above 3 leave that combo unchanged. Example: 33 gives a product value of 1
        ' − 1 = 0 and a customer value of 32 / 16 − 1 = 1.
        If k.VMoney3 > 0 Then
            sNum = ((CType(k.VMoney3, Int64) And 15) - 1)
            If sNum >= -1 And sNum <= 2 Then
                If sNum = -1 Then
                    cmbM_TwAkt.WybierzDowolny()
                Else
                    cmbM_TwAkt.WybierzOpcjeID(sNum)
                End If
            End If

            sNum = ((CType(k.VMoney3, Int64) And 240) / 16) - 1
            If sNum >= -1 And sNum <= 2 Then
                If sNum = -1 Then
                    cmbM_KhAkt.WybierzDowolny()
                Else
                    cmbM_KhAkt.WybierzOpcjeID(sNum)
                End If
            End If
        Else

            cmbM_KhAkt.WybierzDowolny()
            cmbM_TwAkt.WybierzDowolny()
        End If

        ' parOpcje(0) holds date ranges separated by "%", each written as "from|to".
        Dim tSymbFirm As String() = parOpcje(0).Split(CType("%", Char))

        OpcFirma.ZaznaczID(parOpcje(1))
        ' VInt1 = -3 means a list of ranges, and entries without exactly two parts are skipped. -2
        ' means no period. Any other value is a period kind with a single range.
        If k.VInt1 = -3 Then
            LOkres.PrzedzialDatLst.Clear()

            For Each sOkres In tSymbFirm
                Dim tDaty() As String = sOkres.Split(CType("|", Char))
                If tDaty.Length = 2 Then
                    Dim DataOd As Date = Str2Date(tDaty(0), Str2DateEnum.BrakWyboru)
                    Dim DataDo As Date = Str2Date(tDaty(1), Str2DateEnum.BrakWyboru)
                    LOkres.PrzedzialDatLst.Add(New strPrzedzialDat(DataOd, DataDo))
                End If
            Next
            LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.PrzedzialDat, Date.MinValue, Date.MinValue)

        ElseIf k.VInt1 = -2 Then
            LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.Nieokreslony, Date.MinValue, Date.MinValue)
        Else


            ' With several ranges, the period becomes undefined. A single entry without exactly
            ' two parts leaves the current period as it is.
            If tSymbFirm.Length = 1 Then
                Dim tDaty() As String = tSymbFirm(0).Split(CType("|", Char))
                If tDaty.Length = 2 Then
                    Dim DataOd As Date = Str2Date(tDaty(0), Str2DateEnum.BrakWyboru)
                    Dim DataDo As Date = Str2Date(tDaty(1), Str2DateEnum.BrakWyboru)
                    If k.VInt1 < 0 Then k.VInt1 = 0
                    ' A range bounded by 1900-01-01 or 2099-12-31, or a negative kind, is forced
                    ' to kind 0.
                    If DataOd = New Date(1900, 1, 1) Or DataDo = New Date(2099, 12, 31) Then k.VInt1 = 0
                    LOkres.ZmienOkresWyswietlany(CType(k.VInt1, enumWyborDatyOkresyZst), DataOd, DataDo)
                End If
            Else
                LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.Nieokreslony, Date.MinValue, Date.MinValue)
            End If
        End If
        ch_Netto.Checked = k.VBool1
        ch_ilosci.Checked = k.VBool2

        ' These checks can disable the cost, margin and profit boxes. Those boxes are therefore
        ' set only afterwards, and stored values for disabled boxes are ignored.
        SprawdzUzytkownikKoszty()
        SprawdzUzytkownikOpiekun()
        SprawdzUzytkownikWystawca()

        Application.DoEvents()

        If ch_StanMag.Enabled Then
            ch_StanMag.Checked = k.VBool3
        End If
        If ch_koszt.Enabled Then
            ch_koszt.Checked = k.VBool4
        End If
        If ch_marza.Enabled Then
            ch_marza.Checked = k.VBool5
        End If
        If ch_zysk.Enabled Then
            ch_zysk.Checked = k.VBool6
        End If
        ch_koloruj.Checked = k.VBool7
        ch_rok_rok.Checked = k.VBool8
        ch_PusteWiersze.Checked = k.VBool9
        ch_PominUslJedn.Checked = k.VBool10
        ' The handlers are called directly because assigning an unchanged Checked value raises no
        ' CheckedChanged, so the dependent controls would not refresh.
        ch_zysk_CheckedChanged(Nothing, Nothing)
        ch_marza_CheckedChanged(Nothing, Nothing)
        ch_prowizja_CheckedChanged(Nothing, Nothing)
    End Sub


    Private Sub bt_SaveExcel_Click(sender As Object, e As EventArgs) Handles bt_SaveExcel.Click
        Dim sfd As SaveFileDialog
        Dim fln As FileInfo
        Dim uu As String = ""
        If Liczone Then
            TipShowUni(bt_SaveExcel, ToolTip1, "Trwa liczenie", True, 1.5)
            Exit Sub
        End If

        Try
            sfd = New SaveFileDialog
            sfd.Filter = "Pliki EXCEL (*.xlsx)|*.xlsx|Wszystkie pliki (*.*)|*.*"
            sfd.CheckFileExists = False
            sfd.CheckPathExists = True
            sfd.DefaultExt = ".xlsx"
            sfd.OverwritePrompt = True
            sfd.SupportMultiDottedExtensions = True
            sfd.ValidateNames = True
            sfd.FilterIndex = 1
            sfd.RestoreDirectory = True
            sfd.Title = "Wybierz plik Excel do zapisu danych zestawienia"

            If sfd.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If

            ' An existing file is deleted so that the ExcelPackage starts empty instead of loading
            ' the old workbook, where adding "Arkusz1" again would fail.
            fln = New FileInfo(sfd.FileName.Trim)
            If fln.Exists Then
                fln.Delete()
            End If
        Catch ex As Exception
            blad("Błąd wyboru pliku Excel", ex, Nothing, Nothing)
            Exit Sub
        End Try
        ' Export needs both grids bound, at least one result row and a totals row.
        If dgv.DataSource IsNot Nothing And dgv2.DataSource IsNot Nothing And DTwynik.Rows.Count > 0 And razem.Rows.Count > 0 Then

            ' The row filter is lifted so every row is exported, then restored afterwards.
            ' Colouring is reapplied after each change, as ustaw_filtr does.
            ' ZapiszExcelZestawienieZSuma catches its own exceptions, so the restore always runs.
            If String.IsNullOrEmpty(DTwynik.DefaultView.RowFilter) = False Then
                uu = DTwynik.DefaultView.RowFilter
                DTwynik.DefaultView.RowFilter = Nothing
                If ch_koloruj.Checked Then dgv_AfterSort(Nothing, Nothing)
            End If
            TipShowUni(bt_SaveExcel, ToolTip1, If(ZapiszExcelZestawienieZSuma(dgv, dgv2, fln) = True, "Zapisano plik", "Błąd zapisu pliku Excela"), True, 1.5)

            If String.IsNullOrEmpty(uu) = False Then
                DTwynik.DefaultView.RowFilter = uu
                If ch_koloruj.Checked Then dgv_AfterSort(Nothing, Nothing)
            End If
        Else
            TipShowUni(bt_SaveExcel, ToolTip1, "Nie ma co kopiować", True, 1.5)
        End If

    End Sub

    ''' <summary>
    ''' The profit payment options are shown only when margin or profit is checked and both boxes
    ''' are enabled.
    ''' </summary>
    Private Sub ch_marza_CheckedChanged(sender As Object, e As EventArgs) Handles ch_marza.CheckedChanged
        If (ch_marza.Checked OrElse ch_zysk.Checked) AndAlso ch_marza.Enabled AndAlso ch_zysk.Enabled Then
            lb_ZyskPlatnosc.Visible = True
            ch_PominUslJedn.Visible = True

            ' The transport option is also cleared when hidden, so a hidden box cannot stay
            ' checked.
            If konf.VInt1 > 0 Then
                ch_PominZyskTransport.Visible = True
            Else
                ch_PominZyskTransport.Visible = False
                ch_PominZyskTransport.Checked = False
            End If

            lk_ZyskPlatnosc.Visible = True
            ' The day count applies only to option 3.
            num_ZyskPlatnoscDni.Visible = If(cmbM_ZyskDok.WybraneId = 3, True, False)
        Else
            ch_PominUslJedn.Visible = False
            ch_PominZyskTransport.Visible = False
            lk_ZyskPlatnosc.Visible = False
            num_ZyskPlatnoscDni.Visible = False
            lb_ZyskPlatnosc.Visible = False
        End If
        PanelZOrder()
    End Sub

    Private Sub ch_zysk_CheckedChanged(sender As Object, e As EventArgs) Handles ch_zysk.CheckedChanged
        ch_marza_CheckedChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' RodzajF8 1 is the text filter on shown rows. 2 is adding a customer by code.
    ''' </summary>
    Private Sub bt_left_filtr_ok_Click(sender As Object, e As EventArgs) Handles bt_left_filtr_ok.Click
        Select Case RodzajF8


            Case 1
                left_szukaj_filtr()
            Case 2
                If tx_left_filtr.ReadOnly = False Then
                    iKh.ZatwierdzWyborFirmyPoEnter()
                End If
        End Select

    End Sub

    Private Sub bt_left_filtr_Click(sender As Object, e As EventArgs) Handles bt_left_filtr_cancel.Click
        F8_OFF()

    End Sub


    ''' <summary>
    ''' Closes the F8 panel. left_filtr_f8 is cleared before ustaw_filtr, so closing mode 1 removes
    ''' the row filter.
    ''' </summary>
    Friend Sub F8_OFF()
        tx_left_filtr.Text = ""
        left_filtr_f8 = ""
        lb_left_filtr.Visible = False
        tx_left_filtr.Visible = False
        bt_left_filtr_cancel.Visible = False
        bt_left_filtr_ok.Visible = False

        lb_opiekun.Visible = True
        lk_OpiekunKh.Visible = True

        DtF8Off = Date.UtcNow
        Select Case RodzajF8
            Case 1
                ustaw_filtr()
                dgv.Focus()
            Case 2
                iKh.Zakoncz(False)
                sb_nazwa.Visible = False
                lk_Kontrahent.Visible = True
        End Select
    End Sub

    Private Sub tx_left_filtr_keydown(sender As Object, e As KeyEventArgs) Handles tx_left_filtr.KeyDown
        If RodzajF8 = 1 Then


            If e.KeyCode = Keys.Enter Then
                left_szukaj_filtr()
                Exit Sub
            End If
            If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.F8 Then
                e.SuppressKeyPress = False
                F8_OFF()
                Exit Sub
            End If
        End If
    End Sub


    Private Sub left_szukaj_filtr()

        Select Case RodzajF8
            Case 1
                ' This wraps the text for a LIKE "contains" match: "abc" becomes "%abc%". Empty
                ' text gives "%%", which is not empty after Trim, so a filter is still applied.
                left_filtr_f8 = "%" & tx_left_filtr.Text.Trim & "%"
                ustaw_filtr()
                dgv.Focus()


        End Select
    End Sub

    Private Sub ustaw_filtr()
        If dgv.DataSource IsNot Nothing Then
            ' left_filtr_f8 must be set before this runs, because Trim on Nothing throws. F8_OFF
            ' and left_szukaj_filtr both assign it first.
            If String.IsNullOrEmpty(left_filtr_f8.Trim) = False Then
                ' The text is matched against the symbol, name, address and description columns.
                ' Any one match keeps the row.
                DTwynik.DefaultView.RowFilter = "adr_symbol LIKE '" & str2sql(left_filtr_f8) & "' OR adr_nazwa LIKE '" & str2sql(left_filtr_f8) & "' OR adr_adres LIKE '" & str2sql(left_filtr_f8) & "' OR adr_opis LIKE '" & str2sql(left_filtr_f8) & "'"

            Else
                DTwynik.DefaultView.RowFilter = Nothing

            End If
            If ch_koloruj.Checked Then dgv_AfterSort(Nothing, Nothing)
        End If
    End Sub

    Private Sub F8FiltrDanychToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles F8FiltrDanychToolStripMenuItem.Click
        RodzajF8 = 1
        F8_ON()
    End Sub

    Private Sub bt_kh_add_Click(sender As Object, e As EventArgs) Handles bt_kh_add.Click
        RodzajF8 = 2
        F8_ON()
    End Sub


    ''' <summary>
    ''' When the list returns several customers, the last symbol wins. An empty list returns "".
    ''' </summary>
    Public Sub PoF2(ByRef oKh As String) Handles iKh.PoF2
        Dim lll As List(Of GT_KhList.StrKhResult) = GT_KhList.GTKhListInit(Me, Myconn.SqlConn, GT_KhList.RodzajKontrahentowEnum.OdbirocyDostawcy, False, False, False, True, True, True, True, "", Nothing, False, "dowolny", False)
        If lll.Count > 0 Then
            For Each itm In lll
                oKh = itm.khSymbol
            Next
        Else
            oKh = ""
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Keeps the currently selected positive IDs and appends the new one. Non-positive IDs are
    ''' dropped. The F8 panel closes only for a positive id. The tip is shown when the id is not
    ''' positive or ZaznaczID returns False.
    ''' </summary>
    Public Sub PoEnter(oKh As String, oKhId As Integer) Handles iKh.PoWstepnymWybraniuKhEnter
        Dim b1 As Boolean = False

        ' Declared with an upper bound of -1, so the array starts empty.
        Dim t(-1) As Integer
        If oKhId > 0 Then

            For Each ii As Integer In OpcFirma.ZaznaczoneID
                If ii > 0 Then
                    Dim tmp = t.Length
                    Array.Resize(t, tmp + 1)
                    t(tmp) = ii
                End If
            Next
            Dim tmp2 = t.Length
            Array.Resize(t, tmp2 + 1)
            t(tmp2) = oKhId
            b1 = OpcFirma.ZaznaczID(t)

            F8_OFF()
        End If

        If b1 = False Then
            TipShowUni(tx_left_filtr, ToolTip1, "Nie ma kontrahenta o takim kodzie", True, 1.5)
            Application.DoEvents()
        End If

    End Sub

    Private Sub bt_kh_clear_Click(sender As Object, e As EventArgs) Handles bt_kh_clear.Click
        OpcFirma.ZaznaczID(-1, True)
    End Sub


End Class

Public Class strPrzedzialDat
    Public DataOd, DataDo As Date

    ''' <summary>
    ''' Omitted dates default to Date.MinValue.
    ''' </summary>
    Public Sub New(Optional LDataOd As Date = Nothing, Optional LDataDo As Date = Nothing)

        DataOd = LDataOd
        DataDo = LDataDo
    End Sub
End Class
