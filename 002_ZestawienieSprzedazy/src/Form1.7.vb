Imports System.Drawing.Printing

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public WithEvents iKh As GT_KhInstynkt

#Region "Kolorowanie"

    ''' <summary>
    ''' Colours period i's cells against period i-1 (j) in the same row, for each metric: pink for a
    ''' fall, green for a rise, blue for no change. The row must have netto, ilosc, koszt, zysk,
    ''' marza, prowizja and ildok columns suffixed with both indexes, or the Cells lookup fails.
    ''' </summary>
    Private Sub KolorujGrid(dv As DataGridViewRow, i As Integer)
        Dim j As Integer = i - 1
        Dim netto1 As Decimal
        Dim netto2 As Decimal
        Dim ilosc1 As Decimal
        Dim ilosc2 As Decimal
        Dim koszt1 As Decimal
        Dim koszt2 As Decimal
        Dim zysk1 As Decimal
        Dim zysk2 As Decimal
        Dim marz1 As Decimal
        Dim marz2 As Decimal
        Dim prow1 As Decimal
        Dim prow2 As Decimal
        Dim il1 As Integer
        Dim il2 As Integer
        If IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
            netto1 = 0
        Else
            netto1 = CDec(dv.Cells("netto" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then
            ilosc1 = 0
        Else
            ilosc1 = CDec(dv.Cells("ilosc" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then
            koszt1 = 0
        Else
            koszt1 = CDec(dv.Cells("koszt" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then
            zysk1 = 0
        Else
            zysk1 = CDec(dv.Cells("zysk" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("marza" & j.ToString).Value) Then
            marz1 = 0
        Else
            marz1 = CDec(dv.Cells("marza" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then
            prow1 = 0
        Else
            prow1 = CDec(dv.Cells("prowizja" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then
            il1 = 0
        Else
            ' CInt rounds a fractional document count to the nearest integer, with halves going to
            ' the even number.
            il1 = CInt(dv.Cells("ildok" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
            netto2 = 0
        Else
            netto2 = CDec(dv.Cells("netto" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
            ilosc2 = 0
        Else
            ilosc2 = CDec(dv.Cells("ilosc" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
            koszt2 = 0
        Else
            koszt2 = CDec(dv.Cells("koszt" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
            zysk2 = 0
        Else
            zysk2 = CDec(dv.Cells("zysk" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
            marz2 = 0
        Else
            marz2 = CDec(dv.Cells("marza" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
            prow2 = 0
        Else
            prow2 = CDec(dv.Cells("prowizja" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
            il2 = 0
        Else
            il2 = CInt(dv.Cells("ildok" & i.ToString).Value)
        End If
        ' A null cell counts as 0 for the comparison. When the current cell is null but the
        ' previous one holds a non-zero value, 0 is written into the current cell so the coloured
        ' cell shows a number. Example: previous 120, current null gives pink and the cell shows
        ' 0.
        If netto1 > netto2 Then
            dv.Cells("netto" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
                    If dv.Cells("netto" & j.ToString).Value <> 0 Then
                        dv.Cells("netto" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf netto1 = netto2 Then
            If Not IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
                    dv.Cells("netto" & i.ToString).Style.BackColor = Color.LightBlue
                End If
            End If
        ElseIf netto1 < netto2 Then
            dv.Cells("netto" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
                    If dv.Cells("netto" & j.ToString).Value <> 0 Then
                        dv.Cells("netto" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If ilosc1 > ilosc2 Then
            dv.Cells("ilosc" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then
                    If dv.Cells("ilosc" & j.ToString).Value <> 0 Then
                        dv.Cells("ilosc" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf ilosc1 = ilosc2 Then
            If Not IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then _
                    dv.Cells("ilosc" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf ilosc1 < ilosc2 Then
            dv.Cells("ilosc" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then
                    If dv.Cells("ilosc" & j.ToString).Value <> 0 Then
                        dv.Cells("ilosc" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If koszt1 > koszt2 Then
            dv.Cells("koszt" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then
                    If dv.Cells("koszt" & j.ToString).Value <> 0 Then
                        dv.Cells("koszt" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf koszt1 = koszt2 Then
            If Not IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then _
                    dv.Cells("koszt" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf koszt1 < koszt2 Then
            dv.Cells("koszt" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then
                    If dv.Cells("koszt" & j.ToString).Value <> 0 Then
                        dv.Cells("koszt" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If zysk1 > zysk2 Then
            dv.Cells("zysk" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then
                    If dv.Cells("zysk" & j.ToString).Value <> 0 Then
                        dv.Cells("zysk" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf zysk1 = zysk2 Then
            If Not IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then _
                    dv.Cells("zysk" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf zysk1 < zysk2 Then
            dv.Cells("zysk" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then
                    If dv.Cells("zysk" & j.ToString).Value <> 0 Then
                        dv.Cells("zysk" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If marz1 > marz2 Then
            dv.Cells("marza" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("marza" & j.ToString).Value) Then
                    If dv.Cells("marza" & j.ToString).Value <> 0 Then
                        dv.Cells("marza" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf marz1 = marz2 Then
            If Not IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("marza" & j.ToString).Value) Then _
                    dv.Cells("marza" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf marz1 < marz2 Then
            dv.Cells("marza" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("marza" & j.ToString).Value) Then
                    If dv.Cells("marza" & j.ToString).Value <> 0 Then
                        dv.Cells("marza" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If prow1 > prow2 Then
            dv.Cells("prowizja" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then
                    If dv.Cells("prowizja" & j.ToString).Value <> 0 Then
                        dv.Cells("prowizja" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf prow1 = prow2 Then
            If Not IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then _
                    dv.Cells("prowizja" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf prow1 < prow2 Then
            dv.Cells("prowizja" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then
                    If dv.Cells("prowizja" & j.ToString).Value <> 0 Then
                        dv.Cells("prowizja" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If il1 > il2 Then
            dv.Cells("ildok" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then
                    If dv.Cells("ildok" & j.ToString).Value <> 0 Then
                        dv.Cells("ildok" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf il1 = il2 Then
            If Not IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then _
                    dv.Cells("ildok" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf il1 < il2 Then
            dv.Cells("ildok" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then
                    If dv.Cells("ildok" & j.ToString).Value <> 0 Then
                        dv.Cells("ildok" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Scroll"

    ''' <summary>
    ''' The totals grid and the main grid share one horizontal scroll position, so the columns stay
    ''' aligned in both directions.
    ''' </summary>
    Private Sub dgv2_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles dgv2.Scroll
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            dgv.HorizontalScrollingOffset = dgv2.HorizontalScrollingOffset
        End If
    End Sub

    Private Sub dgv_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles dgv.Scroll
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            dgv2.HorizontalScrollingOffset = dgv.HorizontalScrollingOffset
        End If
    End Sub

    ''' <summary>
    ''' dgv2 must have a column with the same Name as every dgv column, or resizing a column fails.
    ''' </summary>
    Private Sub dgv_ColumnResize(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv.ColumnWidthChanged
        dgv2.Columns(e.Column.Name).Width = e.Column.Width
    End Sub

#End Region

#Region "sortowanie"

    Private Sub dgv_AfterSort(sender As Object, e As EventArgs) Handles dgv.Sorted
        ' Colouring is skipped while Liczone is set, while the checkbox is off, and when there is
        ' no data. Colours live on grid cells, not in DTwynik, so they are applied again after
        ' every sort.
        If PrgInit AndAlso
            Not Liczone AndAlso
            ch_koloruj.Checked AndAlso
            dgv.DataSource IsNot Nothing AndAlso
            dgv2.DataSource IsNot Nothing AndAlso
            DTwynik.Rows.Count > 0 Then
            For i As Integer = 0 To okresy.Count - 1
                ' Only indexes from 2 upward are coloured, so the first comparison is between the
                ' columns suffixed 1 and 2. Columns 0 and 1 are never coloured here.
                If i > 1 Then
                    For Each row As DataGridViewRow In dgv.Rows
                        KolorujGrid(row, i)
                    Next
                End If
            Next
        End If
    End Sub

#End Region

#Region "filtr"

    Private Sub F8_ON()

        Dim firmadod As Integer = 0

        ' The panel opens only when DtF8Off is more than one second before the current UTC time,
        ' so DtF8Off must be kept in UTC.
        If DtF8Off.AddSeconds(1) < Date.UtcNow Or RodzajF8 < 1 And RodzajF8 > 2 Then
            lb_left_filtr.Location = New Point(lb_Dokumenty.Location.X, lk_OpiekunKh.Location.Y)
            ' RodzajF8 1 opens a plain text filter, and 2 opens a company lookup. For any other
            ' value the panel still opens, but the label keeps its previous text.
            Select Case RodzajF8
                Case 1
                    lb_left_filtr.Text = "Filtr:"
                    sb_nazwa.Text = ""
                    sb_nazwa.Visible = False
                    lk_Kontrahent.Visible = False
                Case 2
                    lb_left_filtr.Text = "Firma:"
                    sb_nazwa.Text = ""
                    sb_nazwa.Visible = True
                    sb_nazwa.Location = lk_Kontrahent.Location
                    ' In mode 2 the text box and both buttons move 5 px right. For example, the
                    ' text box sits at x = 51 instead of 46.
                    firmadod = 5
                    ' A new lookup helper is created each time the company mode opens. Its width
                    ' is 2.5 times the text box width, truncated, so a 150 px box gives 375.
                    iKh = New GT_KhInstynkt
                    iKh.Init(tx_left_filtr, sb_nazwa, Myconn.SqlConn, GT_KhInstynkt.GTTypDok.FS, CInt(Int(tx_left_filtr.Width * 2.5)), 10)
            End Select
            lb_left_filtr.Visible = True
            tx_left_filtr.Location = New Point(46 + firmadod, lk_CoLiczyc.Location.Y - 2)
            bt_left_filtr_cancel.Location = New Point(428 + firmadod, lk_CoLiczyc.Location.Y - 4)
            bt_left_filtr_ok.Location = New Point(404 + firmadod, lk_CoLiczyc.Location.Y - 4)
            bt_left_filtr_cancel.Visible = True
            bt_left_filtr_ok.Visible = True
            tx_left_filtr.Visible = True
            ' Each opening clears both the typed text and the stored filter, so no earlier filter
            ' carries over.
            tx_left_filtr.Text = ""
            left_filtr_f8 = ""
            lb_opiekun.Visible = False
            lk_OpiekunKh.Visible = False
            ' Keeps the OK button above lk_WystawilDok where the two overlap.
            bt_left_filtr_ok.BringToFront()
            lk_WystawilDok.SendToBack()
            tx_left_filtr.Focus()
        End If

    End Sub

    Private Sub dane_left_key(sender As Object, e As KeyEventArgs) Handles dgv.KeyUp
        If e.KeyCode = Keys.F8 Then
            ' F8 toggles the panel, and the label's visibility is the open or closed flag. Opening
            ' from the grid always uses the plain filter mode.
            If lb_left_filtr.Visible = True Then
                F8_OFF()
            Else
                RodzajF8 = 1
                F8_ON()
            End If
        End If
    End Sub

#End Region

#Region "drukowanie"

    Public Sub drukuj(preview As Boolean)
        Dim dr As DataTable = New DataTable
        Dim fi As String = ""
        pg1.Visible = False
        ' Printing needs both grids bound and at least one result row and one totals row, because
        ' razem.Rows(0) is read below.
        If dgv.DataSource Is Nothing Or DTwynik.Rows.Count = 0 Or dgv2.DataSource Is Nothing Or razem.Rows.Count = 0 Then
            TipShowUni(bt_drukuj, ToolTip1, "Nie ma co drukować", True, 1.5D)
            Exit Sub
        End If
        ' The row filter is cleared so the copy holds every row, then restored after printing. An
        ' empty filter is left unset.
        If Not String.IsNullOrEmpty(DTwynik.DefaultView.RowFilter) Then
            fi = DTwynik.DefaultView.RowFilter
            DTwynik.DefaultView.RowFilter = Nothing
        End If
        ' Printing works on a copy bound to dgvTmp, so the visible grids and DTwynik are not
        ' changed. The totals row is appended as the last row. ImportRow matches columns by name,
        ' so razem needs the same column names as DTwynik for its values to come across.
        dr = DTwynik.Copy
        dr.ImportRow(razem.Rows(0))
        Application.DoEvents()
        dgvTmp.DataSource = dr
        KopiujUstawieniaDataGridView(False)
        With New DataGridPrinter(dgvTmp)
            .TitleForeColor = Color.Black
            .TitleFont = New Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Point)
            .CenterOnPage = False
            ' A list of separate periods gets a generic title; a single range shows its start and
            ' end dates.
            If LOkres.PrzedzialDat Then
                .Title = "Zestawienie Sprzedaży w okresach"
            Else
                .Title = "Zestawienie Sprzedaży za okres: " & dt2str(LOkres.DataOd, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(LOkres.DataDo, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
            End If
            .ProgressBar = pg1
            ' IIf returns Object, so the chosen PrintAction is converted back to an integer for
            ' Print.
            .Print(CInt(IIf(preview, PrintAction.PrintToPreview, PrintAction.PrintToPrinter)))
        End With
        dr.Dispose()
        If Not String.IsNullOrEmpty(fi) Then
            DTwynik.DefaultView.RowFilter = fi
        End If
        pg1.Visible = False
    End Sub

    Private Sub bt_drukuj_Click(sender As Object, e As EventArgs) Handles bt_drukuj.Click
        ' Printing is refused while a calculation is running, because DTwynik may be incomplete.
        If Liczone Then
            TipShowUni(bt_drukuj, ToolTip1, "Trwa liczenie", True, 1.5D)
            Exit Sub
        End If
        drukuj(False)
    End Sub

    Private Sub DrukujToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DrukujToolStripMenuItem.Click
        drukuj(False)
    End Sub

#End Region

#Region "kopiowanie"

    Private Sub lb_kopiuj_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_kopiuj.LinkClicked
        ' Copying is refused while a calculation is running.
        If Liczone Then
            TipShowUni(lk_kopiuj, ToolTip1, "Trwa liczenie", True, 1.5D)
            Exit Sub
        End If
        KopiujDoSchowka()
    End Sub

#End Region

End Class
