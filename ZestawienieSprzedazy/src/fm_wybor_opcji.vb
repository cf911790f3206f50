''' <summary>
''' Dialog for ticking any number of rows of a DataTable: each row is identified by an integer ID
''' column and shown by a name column, and the dialog returns the ticked IDs plus a comma-separated
''' label. InitForm copies the table and the incoming IDs, then ZrobOpcjeZDanych fills the checked
''' list and sizes the window. An F8 panel filters the list by a substring of the name and rebuilds
''' it from DTDaneOrg, while PolaTMP carries the ticks across rebuilds, including those of hidden
''' rows. OK turns PolaTMP into ArPolaWybrane in table row order and builds StrPolaWybrane. InitOK
''' must be False while the list is rebuilt, so ItemCheck leaves PolaTMP alone.
''' </summary>
Public Class fm_wybor_opcji
    ''' <summary>
    ''' Rows currently shown, index-aligned with the items of chl_opcje; the handlers use one index
    ''' for both.
    ''' </summary>
    Public DTDane As DataTable
    ''' <summary>
    ''' All rows of the input table; the F8 filter is applied to its DefaultView, and the final
    ''' choice and label are read from it.
    ''' </summary>
    Public DTDaneOrg As DataTable
    Public IDPole As String
    Public NazwaPole As String
    Public ArPolaWybrane() As Integer
    Public PolaTMP() As Integer

    ''' <summary>
    ''' Gates ItemCheck and the tick menus, so that rebuilding the list does not change PolaTMP.
    ''' </summary>
    Public InitOK As Boolean = False
    ''' <summary>
    ''' Set only by OK; the closing handler reads it to decide whether the label must be rebuilt
    ''' from the unchanged incoming IDs.
    ''' </summary>
    Public CloseOK As Boolean = False
    Public StrPolaWybrane As String

    ''' <summary>
    ''' Caps the number of rows used for sizing the window; 0 means no cap.
    ''' </summary>
    Public LMaxIloscPozycji As Integer = 0

#Region "Klawiatura:"
    Private Sub fm_WyborPozycjiDodanie_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F8 opens or closes the filter panel; keypad plus ticks every shown row, keypad minus
        ' unticks them.
        If e.KeyCode = Windows.Forms.Keys.F8 Then
            MnuPF8_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Windows.Forms.Keys.Add Then
            MnuPZaznacz_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Windows.Forms.Keys.Subtract Then
            MnuPOdznacz_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tx_F8_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tx_F8.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps Enter and Escape from also acting as keystrokes in the text
            ' box.
            e.SuppressKeyPress = True
            bt_F8_OK_Click(Nothing, Nothing)
        End If

        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            bt_F8_Zamknij_Click(Nothing, Nothing)
        End If
    End Sub

#End Region


#Region "Filtr:"
    Private Sub bt_F8_OK_Click(sender As Object, e As EventArgs) Handles bt_F8_OK.Click
        Dim LR_ListaZaznaczonych As New List(Of Integer)
        For lpp As Integer = 0 To DTDane.Rows.Count - 1
            If chl_opcje.GetItemChecked(lpp) = True Then
                ' The ticked IDs are saved because ZrobOpcjeZDanych clears the list before
                ' refilling it.
                LR_ListaZaznaczonych.Add(DTDane.Rows(lpp).Item(IDPole))
            End If
        Next

        ' With InitOK False, the ticks set while refilling the list do not reach ItemCheck.
        InitOK = False

        ' LIKE with % on both sides gives a substring match: typing "ab" keeps every name that
        ' contains "ab".
        DTDaneOrg.DefaultView.RowFilter = NazwaPole & " Like '%" & str2sql(tx_F8.Text.Trim) & "%'"
        DTDane = DTDaneOrg.DefaultView.ToTable.Copy

        ZrobOpcjeZDanych()
        ' InitOK is set back before re-ticking, so the ticks set below pass through ItemCheck.
        InitOK = True
        '---------------------------------
        For lpp As Integer = 0 To DTDane.Rows.Count - 1
            If LR_ListaZaznaczonych.Contains(DTDane.Rows(lpp).Item(IDPole)) Then
                chl_opcje.SetItemChecked(lpp, True)
            End If
        Next
    End Sub

    Private Sub bt_F8_Zamknij_Click(sender As Object, e As EventArgs) Handles bt_F8_Zamknij.Click
        Dim LR_ListaZaznaczonych As New List(Of Integer)
        For lpp As Integer = 0 To DTDane.Rows.Count - 1
            If chl_opcje.GetItemChecked(lpp) = True Then
                LR_ListaZaznaczonych.Add(DTDane.Rows(lpp).Item(IDPole))
            End If
        Next

        InitOK = False
        ' An empty RowFilter shows all rows again, and the list is rebuilt from a full copy.
        DTDaneOrg.DefaultView.RowFilter = ""
        DTDane = DTDaneOrg.Copy

        ZrobOpcjeZDanych()
        Panel_F8.Visible = False
        chl_opcje.Focus()
        ' Escape cancels the form again once the panel is hidden; MnuPF8_Click clears CancelButton
        ' while the panel is open, so Escape reaches the text box.
        Me.CancelButton = bt_Anuluj
        InitOK = True

        For lpp As Integer = 0 To DTDane.Rows.Count - 1
            If LR_ListaZaznaczonych.Contains(DTDane.Rows(lpp).Item(IDPole)) Then
                chl_opcje.SetItemChecked(lpp, True)
            End If
        Next

    End Sub
#End Region

#Region "Zaznaczenie:"
    Private Sub lk_Zaznaczenie_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Zaznaczenie.LinkClicked
        Dim LK As LinkLabel = sender
        MnuZaznacz.Show(LK, 0, LK.Height)

    End Sub

    Private Sub MnuPZaznacz_Click(sender As Object, e As EventArgs) Handles MnuPZaznacz.Click
        If InitOK = True Then
            For i As Integer = 0 To DTDane.Rows.Count - 1
                ' The -1 "none" row is left unticked, and ticking any other row through ItemCheck
                ' also clears it. Only shown rows change; hidden rows keep their state in PolaTMP.
                If DTDane.Rows(i).Item(IDPole) = -1 Then
                    chl_opcje.SetItemChecked(i, False)
                Else
                    chl_opcje.SetItemChecked(i, True)
                End If
            Next
        End If

    End Sub

    Private Sub MnuPOdznacz_Click(sender As Object, e As EventArgs) Handles MnuPOdznacz.Click
        If InitOK = True Then
            For i As Integer = 0 To DTDane.Rows.Count - 1
                chl_opcje.SetItemChecked(i, False)
            Next
        End If
    End Sub

    Private Sub MnuPOdwroc_Click(sender As Object, e As EventArgs) Handles MnuPOdwroc.Click
        If InitOK = True Then
            For i As Integer = 0 To DTDane.Rows.Count - 1
                ' Inverting skips the "none" row and always leaves it unticked.
                If DTDane.Rows(i).Item(IDPole) = -1 Then
                    chl_opcje.SetItemChecked(i, False)
                Else
                    If chl_opcje.GetItemChecked(i) = True Then
                        chl_opcje.SetItemChecked(i, False)
                    Else
                        chl_opcje.SetItemChecked(i, True)
                    End If
                End If
            Next
        End If

    End Sub

    Private Sub MnuPF8_Click(sender As Object, e As EventArgs) Handles MnuPF8.Click
        ' A second F8 closes the panel and removes the filter.
        If Panel_F8.Visible = True Then
            bt_F8_Zamknij_Click(Nothing, Nothing)
            Exit Sub
        End If

        Panel_F8.Visible = True
        tx_F8.Focus()
        tx_F8.SelectAll()
        Me.CancelButton = Nothing

    End Sub
#End Region

#Region "OK / Anuluj"
    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        '----------------
        ' Rows hidden by the filter keep their ticks in PolaTMP, so the choice is taken from every row.
        ReDim ArPolaWybrane(-1)
        ' The IDs are collected in DTDaneOrg row order, not in tick order: with PolaTMP {7,3} and
        ' rows ordered 3 then 7, the result is {3,7}.
        For lp As Integer = 0 To DTDaneOrg.Rows.Count - 1
            If PolaTMP.Contains(CInt(DTDaneOrg.Rows(lp).Item(IDPole))) Then
                Dim size As Integer = ArPolaWybrane.Length
                ' ReDim Preserve grows the array by one for each match; ReDim(-1) above gives a
                ' new empty array, so the caller's array is not changed.
                ReDim Preserve ArPolaWybrane(size)
                ArPolaWybrane(size) = DTDaneOrg.Rows(lp).Item(IDPole)
            End If
        Next

        StrPolaWybrane = ZrobString()

        CloseOK = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' The label follows the order of ArPolaWybrane and uses names from all rows (DTDaneOrg), also
    ''' those the filter hides. IDs {3,7} with
    ''' names "A","B" give "A, B". With nothing chosen, it gives "Wybierz".
    ''' </summary>
    Private Function ZrobString() As String
        Dim PC As String = ""
        For a As Integer = 0 To ArPolaWybrane.Length - 1
            For Each DRA As DataRow In DTDaneOrg.Rows
                If DRA.Item(IDPole) = ArPolaWybrane(a) Then
                    ' Each chosen ID is matched against every row, so an ID that appears in
                    ' several rows adds each of their names.
                    PC += IIf(PC.Length > 0, ", ", "") + DRA.Item(NazwaPole)
                End If
            Next
        Next
        If PC.Length = 0 Then PC = "Wybierz"

        ZrobString = PC
    End Function
    ''' <summary>
    ''' A row whose ID is -1 is the "none" entry. Ticking it clears all other ticks, and ticking any
    ''' other row clears it. ItemCheck fires before the state changes, and the nested SetItemChecked
    ''' calls only untick, so they don't cascade further. PolaTMP follows every change, and the rule
    ''' also clears the ticks of rows the filter hides.
    ''' </summary>
    Private Sub chl_opcje_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chl_opcje.ItemCheck
        If InitOK = True Then
            ' The ID is taken before the nested SetItemChecked calls; PolaTMP is updated with it
            ' at the end.
            Dim ID As Integer = DTDane.Rows(e.Index).Item(IDPole)
            If DTDane.Rows(e.Index).Item(IDPole) = -1 Then
                If e.NewValue = CheckState.Checked Then
                    For x As Integer = 0 To DTDane.Rows.Count - 1
                        If DTDane.Rows(x).Item(IDPole) <> -1 Then
                            chl_opcje.SetItemChecked(x, False)
                        End If
                    Next
                    ReDim PolaTMP(-1)
                End If
            Else
                If e.NewValue = CheckState.Checked Then
                    For x As Integer = 0 To chl_opcje.Items.Count - 1
                        If DTDane.Rows(x).Item(IDPole) = -1 And chl_opcje.GetItemChecked(x) Then
                            chl_opcje.SetItemChecked(x, False)
                        End If
                    Next
                    ' Drops the "none" ID even when its row is hidden by the filter.
                    PolaTMP = PolaTMP.Where(Function(a) a <> -1).ToArray
                End If
            End If
            ' The ID is removed first and then added only when ticked, so it appears once at most
            ' and a new tick goes to the end.
            PolaTMP = PolaTMP.Where(Function(a) a <> ID).ToArray
            If e.NewValue = CheckState.Checked Then PolaTMP = PolaTMP.Concat({ID}).ToArray

        End If


    End Sub
    Private Sub bt_Anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Anuluj.Click
        CloseOK = False
        Me.Close()
    End Sub

    Private Sub fm_wybor_opcji_close(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing
        ' On Cancel or the window's close box, ArPolaWybrane still holds the incoming IDs, so the
        ' label matches the choice passed in.
        If CloseOK = False Then
            StrPolaWybrane = ZrobString()
        End If
    End Sub
#End Region

#Region "Public:"

    Public Sub InitForm(Nazwa_Formy As String, DT_TabelaWejsciowaDanych As DataTable, DT_NazwaPolaID As String, DT_NazwaPolaName As String,
                        LR_ListaZaznaczonychID As List(Of Integer), CzcionkaLinku As Single)

        ' The list is turned into an array; a Nothing list throws here.
        InitForm(Nazwa_Formy, DT_TabelaWejsciowaDanych, DT_NazwaPolaID, DT_NazwaPolaName, LR_ListaZaznaczonychID.ToArray, CzcionkaLinku)

    End Sub

    Private Sub ZrobOpcjeZDanych()
        chl_opcje.Items.Clear()

        Dim ID As Integer
        For lp As Integer = 0 To DTDane.Rows.Count - 1
            ' Each row is ticked if PolaTMP holds its ID. The callers have InitOK False at this
            ' point, so these ticks leave PolaTMP unchanged.
            chl_opcje.Items.Add(DTDane.Rows(lp).Item(NazwaPole).ToString.Trim)
            '----------------------------------------------------------------
            ID = DTDane.Rows(lp).Item(IDPole)
            For Each a As Integer In PolaTMP
                If a = ID Then
                    chl_opcje.SetItemChecked(lp, True)
                End If
            Next
        Next

        Dim h As Integer
        If DTDane.Rows.Count > 0 Then
            h = chl_opcje.GetItemHeight(0)

            ' Height is the item height times the number of rows, capped by LMaxIloscPozycji when
            ' that is set. Above 15 rows each row gets 1 extra pixel and one more row height is
            ' added: height 16 with 20 rows gives (16+1)*20+16 = 356.
            If DTDane.Rows.Count > LMaxIloscPozycji And LMaxIloscPozycji > 0 Then
                If LMaxIloscPozycji > 15 Then
                    h += 1
                    h *= LMaxIloscPozycji
                    h += chl_opcje.GetItemHeight(0)
                Else
                    h *= LMaxIloscPozycji
                End If

            Else
                If DTDane.Rows.Count > 15 Then
                    h += 1
                    h *= DTDane.Rows.Count
                    h += chl_opcje.GetItemHeight(0)
                Else
                    h *= DTDane.Rows.Count
                End If
            End If

            ' The window is held to 80% of the primary screen height, with 131 pixels for the
            ' other controls. On a 1080 screen, h becomes 1080-131-216 = 733.
            If h + 131 > Screen.PrimaryScreen.Bounds.Height - 0.2 * Screen.PrimaryScreen.Bounds.Height Then
                h = Screen.PrimaryScreen.Bounds.Height - 131 - 0.2 * Screen.PrimaryScreen.Bounds.Height
            End If

        Else
            ' With no rows, h starts at 0, so only the link label's height is reserved.
            h += lk_Zaznaczenie.Height
        End If

        If DTDane.Rows.Count <= 5 Then h += 10

        ' The width is fixed at 420; the height is the list height plus 131.
        Me.ClientSize = New Size(420, h + 131)
    End Sub

    Public Sub InitForm(Nazwa_Formy As String, DT_TabelaWejsciowaDanych As DataTable, DT_NazwaPolaID As String, DT_NazwaPolaName As String,
                        AR_TabelaZaznaczonychID() As Integer, CzcionkaLinku As Single)
        '---------------------------------------------------------------------
        InitOK = False
        InitializeComponent()
        Me.Text = Nazwa_Formy

        If CzcionkaLinku > 0 Then
            chl_opcje.Font = New Font(chl_opcje.Font.Name, CzcionkaLinku, FontStyle.Regular)
        End If

        ' Both tables are copies, so the filter and the rebuilds never touch the caller's table.
        DTDane = DT_TabelaWejsciowaDanych.Copy
        DTDaneOrg = DT_TabelaWejsciowaDanych.Copy
        IDPole = DT_NazwaPolaID
        NazwaPole = DT_NazwaPolaName
        ' Both fields start as the same array. PolaTMP is only ever replaced by new arrays, never
        ' changed in place, so ArPolaWybrane keeps the incoming IDs.
        ArPolaWybrane = AR_TabelaZaznaczonychID
        ' PolaTMP holds the current ticks of all rows; ArPolaWybrane stays the incoming choice until OK.
        PolaTMP = AR_TabelaZaznaczonychID

        ZrobOpcjeZDanych()

        InitOK = True
    End Sub

#End Region
End Class
