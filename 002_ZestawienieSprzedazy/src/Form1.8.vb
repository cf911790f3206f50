Imports Wspolne_RALSAZA
Imports System.Threading
Imports System.ComponentModel

Partial Public Class Form1

    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Turns every filter and action control on or off together, so nothing can be changed while a
    ''' report is being calculated. Turning on does not simply undo turning off: the permission
    ''' checks run again afterwards and may switch some controls back off.
    ''' </summary>
    Private Sub TrwaLiczenie(ByVal Wlaczone As Boolean)
        lk_Platnosc.Enabled = Wlaczone
        lk_Okres.Enabled = Wlaczone
        lb_mag.Enabled = Wlaczone
        lk_mag.Enabled = Wlaczone
        lb_Dokumenty.Enabled = Wlaczone
        lk_Dokumenty.Enabled = Wlaczone
        lb_opiekun.Enabled = Wlaczone
        lk_OpiekunKh.Enabled = Wlaczone
        Me.lk_Firma.Enabled = Wlaczone
        Me.bt_kh_add.Enabled = Wlaczone
        Me.bt_kh_clear.Enabled = Wlaczone
        Me.lk_Kontrahent.Enabled = Wlaczone
        Me.lb_Sumowanie.Enabled = Wlaczone
        Me.lk_sumowanie.Enabled = Wlaczone
        Me.ch_PusteWiersze.Enabled = Wlaczone
        Me.lb_miasto.Enabled = Wlaczone
        Me.cmb_miasto.Enabled = Wlaczone
        Me.lk_Wojewodztwo.Enabled = Wlaczone
        Me.lb_Wojewodztwo.Enabled = Wlaczone
        Me.ch_Netto.Enabled = Wlaczone
        Me.ch_ilosci.Enabled = Wlaczone
        Me.ch_prowizja.Enabled = Wlaczone
        Me.lb_ProwPrc.Enabled = Wlaczone
        Me.lk_ProwJaka.Enabled = Wlaczone
        Me.lb_ProwPrc.Enabled = Wlaczone
        Me.num_ProwPrc.Enabled = Wlaczone
        Me.lb_WystawilDok.Enabled = Wlaczone
        Me.lk_WystawilDok.Enabled = Wlaczone
        Me.pb_przeczytaj.Enabled = Wlaczone
        Me.lb_Pokaz.Enabled = Wlaczone
        Me.Pnl_Platnosci.Enabled = Wlaczone
        ' The checks below must run after the plain Enabled assignments above, so that their
        ' stricter result is the one that stays.
        If Wlaczone = True Then
            Call cmb_co_liczyc_SelectedIndexChanged()
            ' Runs on every unlock, so a selection the user is not allowed to see is reset again
            ' each time, even if it was changed in between.
            Call SprawdzUzytkownikKoszty()
            Call SprawdzUzytkownikOpiekun()
            Call SprawdzUzytkownikWystawca()
            Call ch_ilosci_CheckedChanged(Nothing, Nothing)

            ' The stock checkbox is enabled only for the listed calculation types. For types 1 and
            ' 3 it also needs the quantities checkbox to be ticked.
            ch_StanMag.Enabled =
                (cmb_co_liczyc_ID = 11 OrElse cmb_co_liczyc_ID = 10 OrElse (ch_ilosci.Checked And (cmb_co_liczyc_ID = 1 Or cmb_co_liczyc_ID = 3)) _
                 OrElse cmb_co_liczyc_ID = 0 OrElse cmb_co_liczyc_ID = 2 OrElse cmb_co_liczyc_ID = 7 OrElse cmb_co_liczyc_ID = 8 OrElse cmb_co_liczyc_ID = 9 OrElse cmb_co_liczyc_ID = 13 OrElse cmb_co_liczyc_ID = 14)

        Else
            ' The cost, margin and profit boxes are not in the common list above, because on
            ' unlock SprawdzUzytkownikKoszty decides them. On lock they must be turned off here.
            Me.ch_koszt.Enabled = Wlaczone
            Me.ch_marza.Enabled = Wlaczone
            Me.ch_zysk.Enabled = Wlaczone
            ch_StanMag.Enabled = Wlaczone
        End If
        Me.ch_Zdjecie.Enabled = Wlaczone
        Me.bt_SaveExcel.Enabled = Wlaczone
        Me.bt_zapisz.Enabled = Wlaczone
        Me.bt_otworz.Enabled = Wlaczone
        Me.ch_koloruj.Enabled = Wlaczone
        Me.ch_rok_rok.Enabled = Wlaczone
        Me.bt_left_filtr_cancel.Enabled = Wlaczone
        Me.bt_left_filtr_ok.Enabled = Wlaczone
        lk_CoLiczyc.Enabled = Wlaczone
        lk_KhAktywny.Enabled = Wlaczone
        lb_KhAktywny.Enabled = Wlaczone
        lk_TwAktywny.Enabled = Wlaczone
        lb_TwAktywny.Enabled = Wlaczone
        lb_TwRodzaj.Enabled = Wlaczone
        lk_TwRodzaj.Enabled = Wlaczone
        lb_Waluta.Enabled = Wlaczone
        lk_Waluta.Enabled = Wlaczone
        lk_kopiuj.Enabled = Wlaczone
        bt_wylicz.Enabled = Wlaczone
        bt_drukuj.Enabled = Wlaczone

        lk_TwCecha.Enabled = Wlaczone
        lb_TwCecha.Enabled = Wlaczone
        lk_TwGrupa.Enabled = Wlaczone
        lb_TwGrupa.Enabled = Wlaczone
        lk_TwModel.Enabled = Wlaczone
        lb_TwModel.Enabled = Wlaczone

        lk_KhCecha.Enabled = Wlaczone
        lb_KhCecha.Enabled = Wlaczone
        lk_KhGrupa.Enabled = Wlaczone
        lb_KhGrupa.Enabled = Wlaczone
        bt_zamknij.Enabled = Wlaczone
        ProgramToolStripMenuItem.Enabled = Wlaczone
    End Sub

    Private Sub PodgladWydrukuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PodgladWydrukuToolStripMenuItem.Click
        Call drukuj(True)

    End Sub

    Private Sub OProgramieToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OProgramieToolStripMenuItem.Click
        Dim fm = New fm_about
        Call fm.init(False, True)
        Call fm.Close()
        fm.Dispose()
    End Sub

    ''' <summary>
    ''' User 1 always passes. Anyone else passes only if their id, or -1 meaning everyone, is in the
    ''' list stored in konf.VStrL8. An empty list therefore allows only user 1.
    ''' </summary>
    Private Function SprawdzUzytkownikKoszty() As Boolean
        Dim OK As Boolean = False
        If Myconn.GTUserId = 1 Then
            OK = True
        Else
            For Each IdUzytkownika As Integer In Wybor_Opcji.Str2Id(konf.VStrL8)
                If IdUzytkownika = Myconn.GTUserId Or Myconn.GTUserId = 1 Or IdUzytkownika = -1 Then OK = True : Exit For
            Next
        End If

        ' Even a permitted user gets no cost options for calculation types 10 and 11. The return
        ' value still reports the permission alone.
        If OK = True _
            AndAlso cmb_co_liczyc_ID <> 10 AndAlso cmb_co_liczyc_ID <> 11 Then
            Me.ch_koszt.Enabled = True
            Me.ch_zysk.Enabled = True
            Me.ch_marza.Enabled = True
            Me.ch_prowizja.Enabled = True
        Else
            Me.ch_koszt.Enabled = False
            Me.ch_zysk.Enabled = False
            Me.ch_marza.Enabled = False
            Me.ch_prowizja.Enabled = False
            ' Unticking as well as disabling keeps a value ticked earlier from reaching the next
            ' calculation after access is lost.
            Me.ch_koszt.Checked = False
            Me.ch_zysk.Checked = False
            Me.ch_marza.Checked = False
            Me.ch_prowizja.Checked = False
        End If
        Return OK
    End Function

    Private Function SprawdzUzytkownikOpiekun() As Boolean
        Dim OK As Boolean = False
        Dim listOp As List(Of Integer) = Wybor_Opcji.Str2LId(konf.VStrL9)

        ' Same rule as the cost check, with the list from konf.VStrL9.
        If Myconn.GTUserId = 1 OrElse listOp.Contains(-1) OrElse listOp.Contains(Myconn.GTUserId) Then
            OK = True

            lk_OpiekunKh.Enabled = True
            ' An empty selection becomes {-1}, meaning every carer. An existing choice is kept.
            If OpcOpiekun.ZaznaczoneID.Length = 0 Then OpcOpiekun.ZaznaczID(New Integer() {-1})

        Else
            lk_OpiekunKh.Enabled = False
            ' Users without permission are always limited to themselves as carer, and the link is
            ' locked so they cannot widen it.
            OpcOpiekun.ZaznaczID(New Integer() {Myconn.GTUserId})

        End If

        Return OK
    End Function

    ''' <summary>
    ''' Stores the cell under the pointer for the cell copy menu. A click outside the cells clears
    ''' it, and the copy then does nothing.
    ''' </summary>
    Private Sub dg_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dgv.MouseDown
        Dim hti As DataGridView.HitTestInfo = dgv.HitTest(e.X, e.Y)
        If hti.Type = DataGridViewHitTestType.Cell Then
            dgvClickedCell = dgv.Rows(hti.RowIndex).Cells(hti.ColumnIndex)
        Else
            dgvClickedCell = Nothing
        End If
    End Sub
    Private Sub KopiujWierszeDoSchowkaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KopujRowMenuItem.Click
        If dgv.DataSource IsNot Nothing AndAlso Form1.DTwynik.Rows.Count > 0 AndAlso dgv.SelectedRows.Count > 0 Then
            ' Clone copies only the columns. Every result row whose dok_PlatnikId matches a
            ' selected row is imported, so one selected grid row can bring several result rows.
            ' Two selected rows with the same id bring the same rows twice.
            Dim dt As DataTable = Form1.DTwynik.Clone
            Dim kupiec As Integer
            For Each dgvr As DataGridViewRow In dgv.SelectedRows
                kupiec = CInt(dgvr.Cells("dok_PlatnikId").Value)
                For Each dtr As DataRow In Form1.DTwynik.Rows
                    If dtr("dok_PlatnikId") = kupiec Then dt.ImportRow(dtr)
                Next
            Next
            ' The copy goes through the hidden dgvTmp so that the column settings of the visible
            ' grid can be applied to it before copying.
            dgvTmp.DataSource = dt
            Call KopiujUstawieniaDataGridView(False)

            If kopiuj_grid_do_schowka(dgvTmp, False) = False Then
                TipShowUni(dgv, ToolTip1, "Błąd kopiowania do schowka", True, 1.5D)
            End If
            dt.Dispose()
        Else
            TipShowUni(dgv, ToolTip1, "Nie ma co kopiować", True, 1.5D)
        End If
    End Sub
    Private Sub KopiujDoSchowkaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopujGridMenuItem.Click
        Call KopiujDoSchowka()
    End Sub
    Private Sub KopujCellMenuItem_Click(sender As Object, e As EventArgs) Handles KopujCellMenuItem.Click

        If dgvClickedCell Is Nothing = False _
            AndAlso IsDBNull(dgvClickedCell.Value) = False Then
            Dim txt As String
            ' Integer and Decimal values get group separators and two decimals. For example
            ' 1234567 becomes 1,234,567.00 under an English culture; the separators follow the
            ' current culture. Other types are copied as ToString gives them.
            If dgvClickedCell.Value.GetType Is GetType(Integer) _
                Or dgvClickedCell.Value.GetType Is GetType(Decimal) Then

                txt = CType(dgvClickedCell.Value, Decimal).ToString("###,###,###,##0.00")
            Else
                txt = dgvClickedCell.Value.ToString
            End If
            Try
                ' The second argument keeps the text on the clipboard after the application exits.
                Clipboard.SetDataObject(txt, True)

            Catch ex As Exception
                TipShowUni(dgv, ToolTip1, "Błąd kopiowania do schowka", True, 1.5D)
            End Try
        End If


    End Sub


    Private Sub PgStop()
        ' Only acts while the photo window is running. The window lives on the worker thread, so
        ' it must be closed through Invoke. The short TopMost toggle brings the main form back in
        ' front of other windows.
        If LbgwLogResult_work = True Then
            Dim DelegateCall = New DelegateClose(AddressOf SetClose_TS)
            fmZdj.Invoke(DelegateCall)
            Me.BringToFront()
            Me.TopMost = True
            System.Windows.Forms.Application.DoEvents()
            Me.TopMost = False
        End If
    End Sub
    Private Sub PgStart()
        LbgwLogResult = New BackgroundWorker
        Me.LbgwLogResult.WorkerSupportsCancellation = True
        LbgwLogResult_work = True
        LbgwLogResult.RunWorkerAsync()
        Me.Activate()
        Me.BringToFront()
        ' Blocks the UI thread in 100 ms steps until bw_DoWork has assigned fmZdj, so that the
        ' following Invoke calls have a target.
        While fmZdj Is Nothing
            Thread.Sleep(100)
        End While
    End Sub
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles LbgwLogResult.DoWork
        ' Saved position and size are read from the registry.
        Dim X = GetRegData("ZdjX")
        Dim Y = GetRegData("ZdjY")
        Dim w = GetRegData("ZdjW")
        ' A width below zero, or above a quarter of the working area's width or height, falls back
        ' to a tenth of the width. For a 1920x1040 area the limit is 260 and the fallback is 192.
        If w < 0 _
            Or w > Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 4) _
            Or w > Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 4) Then
            w = Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 10)
        End If
        ' If either saved coordinate is negative, the window goes to the right edge, raised by a
        ' tenth of the height. With w=192 on 1920x1040 this gives X=1728 and Y=1040-192-104=744.
        If X < 0 _
            Or Y < 0 Then
            X = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - w)
            Y = ((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - w) - Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 10))
            If Y < 0 Then Y = 0
        End If
        LbgwLogResult_work = True
        fmZdj = New fm_zdjecie
        fmZdj.StartPosition = FormStartPosition.Manual
        fmZdj.Location = New Point(X, Y)
        ' The window starts square. SetPic_TS later sets its height to match the image's
        ' proportions.
        fmZdj.Size = New Size(w, w)
        fmZdj.TopMost = True
        ' ShowDialog runs the photo window's message loop on this worker thread and blocks until
        ' the window closes. Every access to fmZdj from the UI thread must therefore go through
        ' Invoke.
        fmZdj.ShowDialog()
        fmZdj.Close()
        fmZdj.Dispose()
        fmZdj = Nothing
        LbgwLogResult_work = False
        LbgwLogResult.CancelAsync()
    End Sub

    Private Sub bw_Complete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles LbgwLogResult.RunWorkerCompleted
        ' Runs on the UI thread and catches a window that DoWork did not dispose.
        If fmZdj Is Nothing = False Then
            fmZdj.Close()
            fmZdj.Dispose()
            fmZdj = Nothing
        End If
        LbgwLogResult_work = False
    End Sub

    Private Sub ZdjZmien(ByVal twid As Integer)
        Dim DelegateCall2 = New DelegateSetProcent(AddressOf SetPic_TS)
        ' The form's shared connection is handed over, and the query runs on the photo window's
        ' thread.
        If fmZdj Is Nothing = False Then fmZdj.Invoke(DelegateCall2, twid, Myconn.SqlConn)
    End Sub


    Private Sub ZdjFront()
        Dim DelegateCall2 = New DelegateFront(AddressOf SetFront_TS)
        If fmZdj Is Nothing = False Then fmZdj.Invoke(DelegateCall2)
        ' Remembers the last requested state, so that a resize does not raise the window again
        ' when it is already on top.
        fmZdjTopMost = True
    End Sub
    Private Sub ZdjBack()
        Dim DelegateCall2 = New DelegateBack(AddressOf SetBack_TS)
        If fmZdj Is Nothing = False Then fmZdj.Invoke(DelegateCall2)
        fmZdjTopMost = False
    End Sub
    Private Sub SetFront_TS()
        fmZdj.TopMost = True
    End Sub
    Private Sub SetBack_TS()
        fmZdj.TopMost = False
    End Sub

    Private Sub SetPic_TS(ByVal twid As Integer, ByVal myConnSql As System.Data.SqlClient.SqlConnection)
        Dim DTz As New DataTable
        ' Only the main photo (zd_Glowne=1) is loaded. No row or a NULL image clears the picture
        ' instead of keeping the previous product's photo.
        If sql_Select(myConnSql, True, DTz, "SELECT zd_Zdjecie FROM dbo.tw_ZdjecieTw WHERE zd_Glowne=1 AND zd_IdTowar=" & twid.ToString, Nothing, Nothing, 1500, Nothing) = True _
            AndAlso DTz.Rows.Count > 0 _
            AndAlso IsDBNull(DTz.Rows(0)("zd_Zdjecie")) = False Then
            Dim imageBytes() As Byte = CType(DTz.Rows(0)("zd_Zdjecie"), Byte())
            Dim imageStream As New System.IO.MemoryStream(imageBytes)

            fmZdj.picBox.Image = System.Drawing.Image.FromStream(imageStream)
            ' Height follows the image's aspect ratio at the current width. For a width of 200 and
            ' an 800x600 image the ratio is 0.25 and the height 150.
            Dim klamra As Decimal = CDec(fmZdj.Width / fmZdj.picBox.Image.Width)
            fmZdj.Height = CInt(fmZdj.picBox.Image.Height * klamra)
        Else
            fmZdj.picBox.Image = Nothing
        End If
        fmZdj.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub SetClose_TS()
        fmZdj.TopMost = False
        fmZdj.Refresh()
        System.Windows.Forms.Application.DoEvents()
        fmZdj.Close()
    End Sub
    Private Sub Form_SizeChange(ByVal sendes As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If LbgwLogResult_work = True Then
            ' When the main form is minimized, the photo window loses TopMost so it does not stay
            ' above other programs. Restoring raises it again, and after 500 ms the focus goes
            ' back to the main form.
            If Me.WindowState = FormWindowState.Minimized Then
                Call ZdjBack()
            Else
                If fmZdjTopMost = False Then
                    Call ZdjFront()
                    System.Threading.Thread.Sleep(500)
                    Me.BringToFront()
                    Me.Activate()
                End If
            End If
        End If
    End Sub

    Private Sub ch_Zdjecie_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ch_Zdjecie.CheckedChanged
        ' The photo is offered only when the shown results are of type 1. Ticking it under another
        ' type behaves like unticking.
        If ch_Zdjecie.Checked AndAlso WyliczoneDane_ID = 1 Then
            ch_Zdjecie.BackColor = Color.LightGreen
            Application.DoEvents()
            PgStart()
            System.Threading.Thread.Sleep(500)
            Call ZdjFront()
            Me.Activate()
            Application.DoEvents()
            ' The product id comes from the dok_PlatnikId column of the selected row. Null, zero
            ' and negative values are skipped.
            If dgv.SelectedRows.Count > 0 _
                AndAlso IsDBNull(dgv.SelectedRows(0).Cells("dok_PlatnikId").Value) = False _
                AndAlso dgv.SelectedRows(0).Cells("dok_PlatnikId").Value > 0 Then
                Dim twid = CInt(dgv.SelectedRows(0).Cells("dok_PlatnikId").Value)
                ZdjZmien(twid)
            End If
        Else
            ch_Zdjecie.BackColor = SystemColors.Control
            PgStop()
            Application.DoEvents()
        End If
    End Sub

    Private Sub ch_PominProwizjeObrot_CheckedChanged(sender As Object, e As EventArgs) Handles ch_PominProwizjeObrot.CheckedChanged
        num_PominProwizjeObrot.Enabled = ch_PominProwizjeObrot.Checked

    End Sub

    ''' <summary>
    ''' Bound to RowEnter, so the photo also follows keyboard navigation, not only clicks.
    ''' </summary>
    Private Sub dgv_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.RowEnter
        If LbgwLogResult_work = True Then
            If e.RowIndex >= 0 _
                AndAlso IsDBNull(dgv.Rows(e.RowIndex).Cells("dok_PlatnikId").Value) = False _
                AndAlso dgv.Rows(e.RowIndex).Cells("dok_PlatnikId").Value > 0 Then
                Dim twid = CInt(dgv.Rows(e.RowIndex).Cells("dok_PlatnikId").Value)
                ZdjZmien(twid)
            End If
        End If

    End Sub

    Private Function SprawdzUzytkownikWystawca() As Boolean
        Dim OK As Boolean = False
        Dim listOp As List(Of Integer) = Wybor_Opcji.Str2LId(konf.VStr7)

        ' Same rule as the carer check, with the list from konf.VStr7 and the document issuer
        ' selection.
        If Myconn.GTUserId = 1 OrElse listOp.Contains(-1) OrElse listOp.Contains(Myconn.GTUserId) Then
            OK = True

            lk_WystawilDok.Enabled = True
            If OpcWystawil.ZaznaczoneID.Length = 0 Then OpcWystawil.ZaznaczID(New Integer() {-1})
        Else
            lk_WystawilDok.Enabled = False
            OpcWystawil.ZaznaczID(New Integer() {Myconn.GTUserId})
        End If

        Return OK
    End Function


    Private Sub KonfiguracjaToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles KonfiguracjaToolStripMenuItem.Click
        ' Configuration and exit are refused while a calculation is running.
        If Me.Liczone = True Then
            TipShowUni(bt_zamknij, ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            If Myconn.GTUserId = 1 Then
                Dim fm2 As New fm_konfiguracja
                fm2.myconn = Myconn.SqlConn
                fm2.ShowDialog(Me)
                fm2.Close()
                fm2.Dispose()
                ' The configuration may have changed the permission lists, so all three checks run
                ' again straight away.
                Call SprawdzUzytkownikKoszty()
                Call SprawdzUzytkownikOpiekun()
                Call SprawdzUzytkownikWystawca()
            Else
                blad("Dostęp do konfiguracji możliwy tylko dla Szefa", Nothing, Nothing, Nothing)
            End If
        End If
    End Sub


    Private Sub WyjścieToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WyjścieToolStripMenuItem.Click
        If Me.Liczone = True Then
            TipShowUni(bt_zamknij, ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            Me.Close()
        End If
    End Sub


    Private Sub pb_przeczytaj_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles pb_przeczytaj.Click
        MsgBox("Uwaga!" & NewLine(1) &
               "Jeśli towar ma przypisaną więcej niż jedną cechę to wtedy obrót/zysk/koszt tego towar naliczy się osobno dla każdej z cech" & NewLine(1) & NewLine(1) &
               "Czyli jesli towar ma cechy: Promocja i Perfumy" & NewLine(1) &
               "i obrót na towarze jest 1000,00 netto, to wtedy zestawienie wykaże obrót dla Promocji: 1000,00 i obrót dla Perfumy 1000,00", MsgBoxStyle.Information, "Informacja o zestawieniu towary w.g. cech")
    End Sub


End Class
