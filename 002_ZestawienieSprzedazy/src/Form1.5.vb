Imports ADODB
Imports System.Math
Imports OfficeOpenXml
Imports OfficeOpenXml.ExcelPackage
Imports OfficeOpenXml.Style
Imports ZestawienieSprzedazy.ReportConstructorSummaryEx

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Function DokumentDefNavireo(ByVal Typ As Integer) As Wybor_Opcji.StrDaneOpcjiPozycje()
        Dim tblR As DataRow
        Dim tblRes() As Wybor_Opcji.StrDaneOpcjiPozycje = {}
        Dim rwBuf As Wybor_Opcji.StrDaneOpcjiPozycje
        Dim rozm As Integer
        ' DTDokDef is Shared and must be loaded before this runs. With no matching rows an empty
        ' array is returned.
        For Each tblR In DTDokDef.Rows
            If tblR("dd_DokTyp") = Typ Then
                rwBuf = New Wybor_Opcji.StrDaneOpcjiPozycje(-9999999, "", "")
                rozm = tblRes.Length
                ' The array grows by one for each matching row.
                ReDim Preserve tblRes(0 To rozm)
                rwBuf.OpcId = fnMAKE_DOKPARAM_EXT(tblR("dd_DokTyp"), tblR("dd_DokPodtyp"), tblR("dd_id"))
                rwBuf.OpcLinkNazwa = tblR("dd_Skrot")
                rwBuf.OpcNazwa = tblR("dd_Skrot") & " - " & tblR("dd_Nazwa")
                tblRes(rozm) = rwBuf
            End If
        Next
        Return tblRes
    End Function

    Private Function fnMAKE_DOKPARAM_EXT(ByVal Typ As Integer, ByVal PodTyp As Integer, ByVal DokDef As Integer) As Integer
        ' Adds the parts rather than ORing them, so DokDef lands in bits 8-15 on top of PodTyp.
        ' Example: Typ 2, PodTyp 3, DokDef 5 gives 3 + 131072 + 1280 = 132355.
        Return ((PodTyp And 65535) + ((Typ And 65535)) * 65536 + ((DokDef And 255) * 256))
    End Function

    Private Function GTTypDokumentu(ByVal idtyp As Integer) As Integer
        ' Gives back Typ only while PodTyp + DokDef*256 stays below 65536. Example: 132355 \ 65536
        ' = 2.
        Return (idtyp \ 65536)
    End Function

    Private Function GTPodTypDokumentu(ByVal idtyp As Integer) As Integer
        ' Gives back PodTyp only while PodTyp is below 256, because DokDef fills the bits above.
        ' Example: 132355 Mod 256 = 3.
        Return (idtyp Mod 256)
    End Function

    Private Sub PanelZOrder()
        ch_PominZyskTransport.BringToFront()
        ch_PominUslJedn.BringToFront()
        num_ZyskPlatnoscDni.BringToFront()
        lk_ZyskPlatnosc.BringToFront()
        lb_ZyskPlatnosc.BringToFront()
        num_PominPlatnoscDni.BringToFront()
        lk_DokPlatnosc.BringToFront()
        lb_DokPlatnosc.BringToFront()
    End Sub

    Private Sub PlatnoscZmiana()

        If cmbM_PlatnoscDok.WybraneId = 3 Then num_PominPlatnoscDni.Visible = True Else num_PominPlatnoscDni.Visible = False
        ' Showing a control can put it under the panel, so the z-order is set again.
        PanelZOrder()
    End Sub
    Private Sub PlatnoscZyskZmiana()

        If cmbM_ZyskDok.WybraneId = 3 Then num_ZyskPlatnoscDni.Visible = True Else num_ZyskPlatnoscDni.Visible = False
        PanelZOrder()
    End Sub
    Private Sub ProwizjaJakaZmiana()
        If ch_prowizja.Checked Then
            Select Case cmbM_Prowizja.WybraneId
                Case 1
                    ' The profit box is ticked only when it can be changed. Profit mode reads
                    ' dok_ZSK.
                    If ch_zysk.Enabled Then ch_zysk.Checked = True
                Case 2
                    ' Net mode reads dok_WN.
                    ch_Netto.Checked = True
                Case 3
            End Select
            ' The threshold controls change only while commission is ticked. Unticking it leaves
            ' them as they were.
            If cmbM_CoLiczyc.WybraneId = 8 Then
                num_PominProwizjeObrot.Visible = True
                ch_PominProwizjeObrot.Visible = True
            Else
                num_PominProwizjeObrot.Visible = False
                ch_PominProwizjeObrot.Visible = False
            End If

        End If
    End Sub
    Private Sub SumowanieZmiana()
        If cmbM_sumowanie.WybraneId = 2 Or cmbM_sumowanie.WybraneId = 3 Or cmbM_sumowanie.WybraneId = 4 Then
            ch_rok_rok.Visible = True
        Else
            ch_rok_rok.Visible = False
            ' Unticked when hidden so a year-on-year option the user can't see is never applied.
            ch_rok_rok.Checked = False
        End If
    End Sub

    Private Sub bt_zamknij_Click(sender As Object, e As EventArgs) Handles bt_zamknij.Click
        ' Closing is blocked while Liczone is set.
        If Liczone = True Then
            TipShowUni(Me.bt_zamknij, Me.ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Funkcja powinna rozpisaæ podany zakres dat na okresy
    ''' </summary>
    ''' <param name="DataOd"></param>
    ''' <param name="DataDo"></param>
    ''' <param name="Przedzial"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PodajOkresy(ByVal DataOd As Date, ByVal DataDo As Date, ByVal Przedzial As OkresyEnum, Optional ByVal Podsumowanie As OkresyPodsumowanie = OkresyPodsumowanie.BrakPodsumowania) As List(Of OkresyStructure)
        Dim OutputList As New List(Of OkresyStructure)
        Dim Okres As OkresyStructure = Nothing
        ' An inverted range returns Nothing, not an empty list, so callers must check for it.
        If DataDo < DataOd Then
            Return Nothing
        End If

        Dim idx As Integer = 0

        If Podsumowanie = OkresyPodsumowanie.PodsumowanieNaPoczatku Then
            Okres.DataOd = DataOd
            Okres.DataDo = DataDo
            Okres.Nazwa = "Razem okres"
            Okres.Id = idx
            ' -10000 and 100000 lie outside every period id (at most 12.9999), so the summary rows
            ' sort first or last.
            Okres.OkresId = -10000
            OutputList.Add(Okres)
            idx = idx + 1
        End If

        'OkresStart
        Dim od As DateTime = DataOd
        ' Starting one day before DataOd makes the loop run at least once, so DataOd = DataDo
        ' still yields one period.
        Dim dot As DateTime = DataOd.AddDays(-1)
        Dim nz As String = ""
        Dim id As Decimal = Nothing

        ' With Brak only the requested summary rows are returned.
        If Przedzial <> OkresyEnum.Brak Then
            While dot < DataDo


                Select Case Przedzial
                    Case OkresyEnum.Dzien
                        dot = od
                        nz = dt2str(dot, Daty2StrEnum.Dt2StrPolska)
                    Case OkresyEnum.Tydzien
                        If od.DayOfWeek = 0 Then
                            dot = od
                        Else
                            ' Weeks end on Sunday (DayOfWeek 0). Example: a Wednesday (3) runs 4
                            ' more days.
                            dot = od.AddDays(7 - od.DayOfWeek)
                        End If
                        nz = dt2str(od, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(dot, Daty2StrEnum.Dt2StrPolska)
                    Case OkresyEnum.Miesiac
                        dot = New Date(od.Year, od.Month, Date.DaysInMonth(od.Year, od.Month))
                        nz = od.Year.ToString + "." + od.Month.ToString("00")
                        ' The month is the whole part and year/10000 the fraction. Example: March
                        ' 2024 gives 3.2024. Day, week and year periods leave id at 0.
                        id = od.Month + ((od.Year / 10000))

                    Case OkresyEnum.Kwartal
                        If od.Month >= 1 And od.Month <= 3 Then
                            dot = New Date(od.Year, 3, 31)
                            nz = "I kw. " & od.Year.ToString("0000")
                            id = 1 + ((od.Year / 10000))
                        End If

                        If od.Month >= 4 And od.Month <= 6 Then
                            dot = New Date(od.Year, 6, 30)
                            nz = "II kw. " & od.Year.ToString("0000")
                            id = 2 + ((od.Year / 10000))
                        End If

                        If od.Month >= 7 And od.Month <= 9 Then
                            dot = New Date(od.Year, 9, 30)
                            nz = "III kw. " & od.Year.ToString("0000")
                            id = 3 + ((od.Year / 10000))
                        End If

                        If od.Month >= 10 And od.Month <= 12 Then
                            dot = New Date(od.Year, 12, 31)
                            nz = "IV kw. " & od.Year.ToString("0000")
                            id = 4 + ((od.Year / 10000))
                        End If
                    Case OkresyEnum.PolRocze
                        If od.Month <= 6 Then
                            dot = New Date(od.Year, 6, 30)
                            nz = "I pol." & od.Year.ToString
                            id = 1 + ((od.Year / 10000))
                        Else
                            dot = New Date(od.Year, 12, 31)
                            nz = "II pol." & od.Year.ToString
                            id = 2 + ((od.Year / 10000))
                        End If
                    Case OkresyEnum.Rok
                        dot = New Date(od.Year, 12, 31)
                        nz = "Rok " & od.Year.ToString
                End Select

                ' Clipping the period to DataDo also ends the loop after this pass.
                If dot > DataDo Then dot = DataDo
                With Okres
                    .Id = idx
                    .DataOd = od
                    .DataDo = dot
                    .Nazwa = nz
                    .OkresId = id
                End With
                OutputList.Add(Okres)
                idx = idx + 1
                ' The next period starts the day after this one ends, so periods never overlap or
                ' leave gaps.
                od = dot.AddDays(1)

            End While
        End If

        If Podsumowanie = OkresyPodsumowanie.PodsumowanieNaKoncu Then
            Okres.DataOd = DataOd
            Okres.DataDo = DataDo
            Okres.Nazwa = "Razem okres"
            Okres.Id = idx
            Okres.OkresId = 100000
            OutputList.Add(Okres)
        End If

        Return OutputList
    End Function

    Private Function WyliczProwizje(ByRef rw As DataRow, ByVal ProgObrotu As Decimal) As Decimal
        Dim ProwizjaWartosc As Decimal = 0
        'prowizja

        Select Case cmbM_Prowizja.WybraneId
            Case 1 ' od zysku 
                If IsDBNull(rw("dok_ZSK")) Then
                    ProwizjaWartosc = 0
                Else
                    ' Rounded to 2 decimal places.
                    ProwizjaWartosc = Math.Round((rw("dok_ZSK") * num_ProwPrc.Value) / 100, 2)
                End If
            Case 2 ' od netto
                If IsDBNull(rw("dok_WN")) Then
                    ProwizjaWartosc = 0
                Else
                    ProwizjaWartosc = Math.Round((rw("dok_WN") * num_ProwPrc.Value) / 100, 2)
                End If
            ' Turnover mode sets no value, so it always returns 0.
            Case 3 ' od obrotu

        End Select
        ' The turnover threshold applies in every mode. A null dok_WN or one below ProgObrotu
        ' gives 0.
        If IsDBNull(rw("dok_WN")) OrElse rw("dok_WN") < ProgObrotu Then
            ProwizjaWartosc = 0
        End If


        Return ProwizjaWartosc

    End Function

    Private Sub dgv_coladd(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv.ColumnAdded
        ' Equal weights give every added column the same share of the width.
        e.Column.FillWeight = 10
    End Sub
    Private Sub dgv2_coladd(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv2.ColumnAdded
        e.Column.FillWeight = 10
    End Sub

End Class
