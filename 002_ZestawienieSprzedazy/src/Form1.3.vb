Imports Wspolne_RALSAZA
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Private Sub KopiujDoSchowka()
        Dim DTnoweRazem As DataTable
        Dim CurrentFilter As String = ""

        ' All four operands are evaluated because this uses And rather than AndAlso, so DTwynik
        ' and razem must not be Nothing even when a grid has no data source.
        If dgv.DataSource IsNot Nothing And dgv2.DataSource IsNot Nothing And DTwynik.Rows.Count > 0 And razem.Rows.Count > 0 Then


            If Not String.IsNullOrEmpty(DTwynik.DefaultView.RowFilter) Then
                CurrentFilter = DTwynik.DefaultView.RowFilter
                DTwynik.DefaultView.RowFilter = Nothing
            End If

            DTnoweRazem = DTwynik.Copy

            ' Appends the single totals row from razem as the last row of the copy.
            DTnoweRazem.ImportRow(razem.Rows(0))

            dgvTmp.DataSource = DTnoweRazem

            KopiujUstawieniaDataGridView(True)

            If Not kopiuj_grid_do_schowka(dgvTmp, False) Then
                TipShowUni(Me.dgv, Me.ToolTip1, "Błąd kopiowania do schowka", True, 1.5D)
            End If

            DTnoweRazem.Dispose()

            ' The saved filter is put back after the copy. An empty filter was never cleared, so
            ' there is nothing to restore.
            If Not String.IsNullOrEmpty(CurrentFilter) Then
                DTwynik.DefaultView.RowFilter = CurrentFilter
            End If
        Else
            TipShowUni(Me.dgv, Me.ToolTip1, "Nie ma co kopiować", True, 1.5D)
        End If
    End Sub
    Private Sub KopiujUstawieniaDataGridView(ByVal Koloruj As Boolean)
        Dim nazwaKol As String
        For Each col As DataGridViewColumn In dgvTmp.Columns
            col.Visible = False
        Next

        For Each col As DataGridViewColumn In dgv.Columns
            If col.Visible Then
                nazwaKol = col.Name

                ' Every visible column in dgv must exist by name in dgvTmp, or this lookup fails.
                dgvTmp.Columns(nazwaKol).Visible = True

                dgvTmp.Columns(nazwaKol).HeaderText = col.HeaderText
                dgvTmp.Columns(nazwaKol).Width = col.Width
                dgvTmp.Columns(nazwaKol).DefaultCellStyle.Format = col.DefaultCellStyle.Format
                dgvTmp.Columns(nazwaKol).DefaultCellStyle.Alignment = col.DefaultCellStyle.Alignment

                If Koloruj Then
                    ' This loops over dgv's rows only, so dgvTmp needs at least as many rows. The
                    ' totals row appended at the end keeps default colours.
                    For ir As Integer = 0 To dgv.Rows.Count - 1
                        dgvTmp.Rows(ir).Cells(nazwaKol).Style.BackColor = dgv.Rows(ir).Cells(nazwaKol).Style.BackColor
                        dgvTmp.Rows(ir).Cells(nazwaKol).Style.ForeColor = dgv.Rows(ir).Cells(nazwaKol).Style.ForeColor
                    Next
                End If
            End If
        Next

    End Sub
    Private Sub ReloadKhGrupa()
        Dim wyb() As Integer
        ' The selection is read before Zakoncz so it can be restored after Init.
        wyb = Me.OpcFirma.ZaznaczoneID

        Me.OpcFirma.Zakoncz()

        ' Company choices are limited to the selected customer groups, with no group counted as 0.
        ' There is no limit when "any" is checked or nothing is selected.
        If Me.OpcFirma.Init(Me.lk_Kontrahent, Me, "Wybierz Firmę", Myconn.SqlConn, Wybor_OpcjiKhTw.enumRodzajListy.Kontrahenci, Wybor_OpcjiKhTw.enumAktywnosc.Dowolny, IIf(Not Me.OpcKhGrupa.IsDowolneChecked AndAlso Me.OpcKhGrupa.ZaznaczoneID.Length > 0, " ISNULL (kh_IdGrupa,0) IN (" & Me.OpcKhGrupa.ZaznaczoneIdSQLStr & ")", ""), True, True, "dowlony", True, Me.ToolTip1, Nothing) Then
            If wyb.Length > 0 Then
                Me.OpcFirma.ZaznaczID(wyb)
            End If
        End If
    End Sub
    Private Sub OdbiorcaPlatnik()

        ' An ID of 1 switches labels and the counting options to customers. Any other value
        ' switches them to recipients.
        If Me.cmbM_firma.WybraneId = 1 Then
            Me.lb_opiekun.Text = "Opiekun kontrahenta: "
            Me.lb_KhGrupa.Text = "Grupa kontr."
            Me.lb_KhCecha.Text = "Cecha kontr."
            Me.lb_KhAktywny.Text = "Status kontr."

            WypelnijCoLiczyc(False)
        Else
            Me.lb_opiekun.Text = "Opiekun odbiorcy: "
            Me.lb_KhGrupa.Text = "Grupa odbio."
            Me.lb_KhCecha.Text = "Cecha odbio."
            Me.lb_KhAktywny.Text = "Status odbio."


            WypelnijCoLiczyc(True)
        End If

    End Sub
    ''' <summary>
    ''' Adds one column per custom field to LCol and returns that same list. Date, number and amount
    ''' fields default to NULL and other fields to ''. Date columns are 90 wide and all others 150.
    ''' A negative IDPola adds the "PW." prefix, e.g. "ISNULL (PW." &amp; PoleSQL &amp; ",NULL)".
    ''' </summary>
    Friend Function DodajPolaWlasneCol(ByVal LPW As List(Of PolaWlasne), ByVal LCol As List(Of PolaWlasne)) As List(Of PolaWlasne)
        Dim txt As String
        For Each pw As PolaWlasne In LPW

            txt = "''"
            If pw.PoleSQL.Contains("pwd_Data") OrElse pw.PoleSQL.Contains("pwd_Liczba") OrElse pw.PoleSQL.Contains("pwd_Kwota") Then
                txt = "NULL"
            End If

            LCol.Add(New PolaWlasne(pw.IDPola, pw.NazwaPola, pw.PoleSQL, If(pw.PoleSQL.Contains("pwd_Data"), 90, 150),
                                   "ISNULL (" & If(pw.IDPola < 0, "PW.", "") & pw.PoleSQL & "," & txt & ")", True))
        Next

        Return LCol
    End Function
    ''' <summary>
    ''' Non-numeric and zero entries are dropped, and duplicates are kept. For example, "10,x,0,14"
    ''' gives {10, 14}, and an empty string gives an empty array.
    ''' </summary>
    Friend Function TstrItbl(ByVal strPar As String) As Integer()
        Dim tbl(-1) As Integer
        Dim tmpInt As Integer = 0
        Dim idx As Integer

        Dim TE() As String = strPar.Split(","c)
        For Each agx As String In TE
            tmpInt = 0
            If Integer.TryParse(agx, tmpInt) AndAlso tmpInt <> 0 Then
                idx = tbl.Length
                ReDim Preserve tbl(idx)
                tbl(idx) = tmpInt
            End If
        Next

        Return tbl
    End Function
    Private Function WypelnijCoLiczyc(ByVal Odbiorca As Boolean, Optional ByVal Przywroc As Boolean = True)
        ' The current choice is saved before clearing so it can be re-selected when Przywroc is
        ' true.
        Dim IDZap As Integer = Me.cmbM_CoLiczyc.WybraneId
        Dim ret As Boolean
        Me.cmbM_CoLiczyc.Czysc()

        ret = Me.cmbM_CoLiczyc.Dodaj(If(Odbiorca, {"Zestawienie liczone dla odbiorców"}, {"Zestawienie liczone dla kontrahentów"}), 1, -2)

        ' Each later Dodaj runs only if the previous one succeeded.
        If ret Then ret = Me.cmbM_CoLiczyc.Dodaj({"Zestawienie liczone dla towarów"}, 2, -2)

        If ret Then ret = Me.cmbM_CoLiczyc.Dodaj(If(Odbiorca, {"Zestawienie liczone dla odbiorców (pogrupopowane w.g. grupy odbiorcy)"}, {"Zestawienie liczone dla kontrah. (pogrupopowane w.g. grupy kontrah.)"}), 3, -2)

        If ret Then ret = Me.cmbM_CoLiczyc.Dodaj({"Zestawienie liczone dla towarów (pogrupowane w.g. grupy towarów)", "Zestawienie liczone dla towarów (pogrupowane w.g. cechy towarów)", "Zestawienie dokumentów (bez podziału na okresy)", "Zestawienie okresów (tylko podsumowanie)",
                                                  "Zestawienie liczone dla opiekunów", "Zestawienie liczone dla wystawców dokumentów", "Zestawienie liczone dla magazynów", "Zestawienie remanentów (w podziale na towary)", "Zestawienie remanentów (Suma)", "Zestawienie liczone dla producentów towarów", "Zestawienie liczone dla kontrah. (pogrupopowane w.g. branż kontrah.)", "Zestawienie liczone dla kontrah. (pogrupopowane w.g. regionów kontrah.)"}, 4, -2)

        If ret Then
            If Przywroc Then ret = Me.cmbM_CoLiczyc.WybierzOpcjeID(IDZap)
        End If

        Return ret
    End Function
    ''' <summary>
    ''' The setting holds customer field IDs and product field IDs separated by Chr(253). A missing
    ''' or malformed value is replaced with the default and saved.
    ''' </summary>
    Friend Sub UstalCoWidacKolumny()
        If String.IsNullOrEmpty(konf.VStrL10) OrElse Not konf.VStrL10.Contains(CStr(Chr(253))) Then
            konf.VStrL10 = "10,11,12" & Chr(253) & "10,11,14"
            konf.WriteConfig(Nothing, Nothing)
        End If

        Dim TE() As String = konf.VStrL10.Split(Chr(253))

        ' This handles more than one separator by falling back to the defaults without saving.
        If TE.Length <> 2 Then
            ReDim TE(1)
            TE(0) = "10,11,12"
            TE(1) = "10,11,14"
        End If

        ' The sign of TypPola marks visibility. Every field is made negative here, then only the
        ' listed IDs are made positive again. A TypPola of 0 stays 0 and is never selected.
        For Each kpol As PolaWlasne In KhPola
            kpol.TypPola = Math.Abs(kpol.TypPola) * -1
        Next
        For Each kpol As PolaWlasne In TwPola
            kpol.TypPola = Math.Abs(kpol.TypPola) * -1
        Next


        'kh
        Dim ikh() As Integer = TstrItbl(TE(0))

        For Each aidKh As Integer In ikh
            For Each kpol As PolaWlasne In KhPola
                If kpol.IDPola = aidKh Then
                    kpol.TypPola = Math.Abs(kpol.TypPola)
                End If
            Next
        Next


        'tw
        Dim itw() As Integer = TstrItbl(TE(1))

        For Each aidT As Integer In itw
            For Each kpol As PolaWlasne In TwPola
                If kpol.IDPola = aidT Then
                    kpol.TypPola = Math.Abs(kpol.TypPola)
                End If
            Next
        Next
    End Sub
    Private Function JestWybranePole(ByVal IdPola As Integer, ByVal Kol As List(Of PolaWlasne)) As Boolean
        Dim ret As Boolean = False
        For Each kh As PolaWlasne In Kol
            ' Only fields with a positive TypPola count as chosen.
            If kh.TypPola > 0 AndAlso IdPola = kh.IDPola Then
                ret = True
                Exit For
            End If
        Next
        Return ret
    End Function

End Class
