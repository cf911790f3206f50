''' <summary>
''' Lets the user check items from a DataTable in a checked list box, and returns the chosen IDs in
''' ArPolaWybrane and their names, comma-joined, in StrPolaWybrane. InitForm copies the table twice:
''' DTDaneOrg keeps every row, and DTDane holds the rows now listed, with item y matching row y.
''' PolaTMP carries the checks of all rows across filtering. The ItemCheck handler updates PolaTMP
''' only while InitOK is True, so code that rebuilds the list sets InitOK to False first. The F8
''' panel filters by name, link labels check groups of IDs by ID / 65536, and OK copies PolaTMP into
''' ArPolaWybrane before closing.
''' </summary>
Public Class fm_wybor_opcji_Dok
    Public DTDane As DataTable
    Public DTDaneOrg As DataTable
    Public IDPole As String
    Public NazwaPole As String
    Public ArPolaWybrane() As Integer
    Public PolaTMP() As Integer
    Public InitOK As Boolean = False
    Public CloseOK As Boolean = False
    Public StrPolaWybrane As String
    Public LMaxIloscPozycji As Integer = 0
    ''' <summary>
    ''' Group numbers for the link labels: a row joins a group when Int(ID / 65536) is in the list,
    ''' e.g. ID 196612 gives 3 and matches LDokZak.
    ''' </summary>
    Public LDokSp As New List(Of Integer) From {2, 4, 6, 14, 21, 62, 67}
    Public LDokZak As New List(Of Integer) From {1, 3, 5}
    Public LDokWZ As New List(Of Integer) From {11, 13, 36}
    Public LDokPZ As New List(Of Integer) From {10, 12, 35}

    Private Sub fm_WyborPozycjiDodanie_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F8 toggles the filter panel, keypad plus checks all and keypad minus unchecks all; the
        ' handlers are called with Nothing arguments, which they do not use.
        If e.KeyCode = Keys.F8 Then MnuPF8_Click(Nothing, Nothing)
        If e.KeyCode = Keys.Add Then MnuPZaznacz_Click(Nothing, Nothing)
        If e.KeyCode = Keys.Subtract Then MnuPOdznacz_Click(Nothing, Nothing)
    End Sub

    Private Sub tx_F8_KeyDown(sender As Object, e As KeyEventArgs) Handles tx_F8.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps Enter and Escape from reaching the text box as key presses.
            e.SuppressKeyPress = True
            bt_F8_OK_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            bt_F8_Zamknij_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilding the list clears the checks and restores those kept in PolaTMP; the IDs checked on
    ''' the rows now visible are also saved first and checked again afterwards.
    ''' </summary>
    Private Sub bt_F8_OK_Click(sender As Object, e As EventArgs) Handles bt_F8_OK.Click
        Dim Lzaznaczenie As New List(Of Integer)
        For y = 0 To DTDane.Rows.Count - 1
            If chl_opcje.GetItemChecked(y) Then Lzaznaczenie.Add(DTDane.Rows(y)(IDPole))
        Next
        ' InitOK False stops ItemCheck from editing PolaTMP while ZrobOpcjeZDanych re-checks rows
        ' from it.
        InitOK = False

        ' Keeps rows whose name contains the typed text; an empty box gives '%%', which matches
        ' every row with a non-null name.
        DTDaneOrg.DefaultView.RowFilter = NazwaPole & " Like '%" & str2sql(tx_F8.Text.Trim) & "%'"
        DTDane = DTDaneOrg.DefaultView.ToTable.Copy

        ZrobOpcjeZDanych()
        InitOK = True

        For y = 0 To DTDane.Rows.Count - 1
            If Lzaznaczenie.Contains(DTDane.Rows(y)(IDPole)) Then chl_opcje.SetItemChecked(y, True)
        Next
    End Sub

    Private Sub bt_F8_Zamknij_Click(sender As Object, e As EventArgs) Handles bt_F8_Zamknij.Click
        Dim Lzaznaczenie As New List(Of Integer)
        For y = 0 To DTDane.Rows.Count - 1
            If chl_opcje.GetItemChecked(y) Then Lzaznaczenie.Add(DTDane.Rows(y)(IDPole))
        Next
        InitOK = False
        DTDaneOrg.DefaultView.RowFilter = ""
        ' Clearing RowFilter and copying DTDaneOrg brings back every row in its original order.
        DTDane = DTDaneOrg.Copy

        ZrobOpcjeZDanych()
        Panel_F8.Visible = False
        chl_opcje.Focus()
        ' Restores Escape as the form's cancel key, which MnuPF8_Click removed while the panel was
        ' open.
        CancelButton = bt_Anuluj
        InitOK = True

        ' ItemCheck runs again here, so these re-applied checks are also recorded in PolaTMP.
        For y = 0 To DTDane.Rows.Count - 1
            If Lzaznaczenie.Contains(DTDane.Rows(y)(IDPole)) Then chl_opcje.SetItemChecked(y, True)
        Next
    End Sub

    Private Sub lk_Zaznaczenie_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Zaznaczenie.LinkClicked
        Dim LK As LinkLabel = CType(sender, LinkLabel)
        MnuZaznacz.Show(LK, 0, LK.Height)
    End Sub

    Private Sub lk_ZaznaczenieSp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczenieSp.LinkClicked
        ' Each group link clears all checks first, so the group replaces the selection rather than
        ' adding to it; with InitOK False nothing changes.
        MnuPOdznacz_Click(Nothing, Nothing)
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                ' 131073 is 2 * 65536 + 1, so it falls in group 2 but is left out; Int(-1 / 65536)
                ' is -1, so the -1 row matches no group.
                If LDokSp.Contains(Int(DTDane.Rows(y)(IDPole) / 65536)) AndAlso
                    DTDane.Rows(y)(IDPole) <> 131073 Then chl_opcje.SetItemChecked(y, True)
            Next
        End If
    End Sub

    Private Sub lk_ZaznaczenieZak_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczenieZak.LinkClicked
        MnuPOdznacz_Click(Nothing, Nothing)
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                If LDokZak.Contains(Int(DTDane.Rows(y)(IDPole) / 65536)) Then chl_opcje.SetItemChecked(y, True)
            Next
        End If
    End Sub

    Private Sub lk_ZaznaczenieZK_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczenieZK.LinkClicked
        MnuPOdznacz_Click(Nothing, Nothing)
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                If Int(DTDane.Rows(y)(IDPole) / 65536) = 16 Then chl_opcje.SetItemChecked(y, True)
            Next
        End If
    End Sub

    Private Sub lk_ZaznaczenieZD_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczenieZD.LinkClicked
        MnuPOdznacz_Click(Nothing, Nothing)
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                If Int(DTDane.Rows(y)(IDPole) / 65536) = 15 Then chl_opcje.SetItemChecked(y, True)
            Next
        End If
    End Sub
    Private Sub lk_ZaznaczenieWZ_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczenieWZ.LinkClicked
        MnuPOdznacz_Click(Nothing, Nothing)
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                If LDokWZ.Contains(Int(DTDane.Rows(y)(IDPole) / 65536)) Then chl_opcje.SetItemChecked(y, True)
            Next
        End If
    End Sub
    Private Sub lk_ZaznaczeniePZ_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczeniePZ.LinkClicked
        MnuPOdznacz_Click(Nothing, Nothing)
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                If LDokPZ.Contains(Int(DTDane.Rows(y)(IDPole) / 65536)) Then chl_opcje.SetItemChecked(y, True)
            Next
        End If
    End Sub

    Private Sub MnuPZaznacz_Click(sender As Object, e As EventArgs) Handles MnuPZaznacz.Click
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                ' The -1 row is left unchecked, since checking it would make ItemCheck uncheck all
                ' the rest.
                If DTDane.Rows(y)(IDPole) = -1 Then
                    chl_opcje.SetItemChecked(y, False)
                Else
                    chl_opcje.SetItemChecked(y, True)
                End If
            Next
        End If
    End Sub

    Private Sub MnuPOdznacz_Click(sender As Object, e As EventArgs) Handles MnuPOdznacz.Click
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                chl_opcje.SetItemChecked(y, False)
            Next
        End If
    End Sub

    Private Sub MnuPOdwroc_Click(sender As Object, e As EventArgs) Handles MnuPOdwroc.Click
        If InitOK Then
            For y = 0 To DTDane.Rows.Count - 1
                ' The -1 row takes no part in the inversion and always ends unchecked.
                If DTDane.Rows(y)(IDPole) = -1 Then
                    chl_opcje.SetItemChecked(y, False)
                Else
                    If chl_opcje.GetItemChecked(y) Then
                        chl_opcje.SetItemChecked(y, False)
                    Else
                        chl_opcje.SetItemChecked(y, True)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub MnuPF8_Click(sender As Object, e As EventArgs) Handles MnuPF8.Click
        ' The same menu item opens the panel or, if it is already shown, closes it.
        If Panel_F8.Visible Then
            bt_F8_Zamknij_Click(Nothing, Nothing)
        Else
            Panel_F8.Visible = True
            tx_F8.Focus()
            tx_F8.SelectAll()
            ' With no CancelButton, Escape in tx_F8 reaches its KeyDown handler and closes only
            ' the panel instead of triggering bt_Anuluj.
            CancelButton = Nothing
        End If
    End Sub

    Private Sub bt_ok_Click(sender As Object, e As EventArgs) Handles bt_OK.Click

        ' Starts from an empty array. With nothing checked, ZrobString returns "Wybierz". Rows hidden
        ' by the filter keep their checks in PolaTMP, so every row is looked at.
        ReDim ArPolaWybrane(-1)
        ' The result follows DTDaneOrg row order, not the order of checking; IDs in PolaTMP that
        ' have no row are dropped.
        For y = 0 To DTDaneOrg.Rows.Count - 1
            If PolaTMP.Contains(CInt(DTDaneOrg.Rows(y)(IDPole))) Then
                Dim Ile = ArPolaWybrane.Length
                ' Grows the array by one: ReDim Preserve to upper bound Ile gives length Ile + 1.
                ReDim Preserve ArPolaWybrane(Ile)
                ArPolaWybrane(Ile) = CInt(DTDaneOrg.Rows(y)(IDPole))
            End If
        Next
        StrPolaWybrane = ZrobString()

        CloseOK = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Names follow the order of ArPolaWybrane, from all rows (DTDaneOrg), also those the filter
    ''' hides. An ID with no row is skipped.
    ''' </summary>
    Private Function ZrobString() As String
        Dim Tmp As String = ""

        For y = 0 To ArPolaWybrane.Length - 1
            For Each dr As DataRow In DTDaneOrg.Rows
                ' IIf adds the separator only after the first name; names are taken untrimmed,
                ' unlike the list items, and each row sharing the ID adds its name.
                If dr(IDPole) = ArPolaWybrane(y) Then Tmp += IIf(Tmp.Length > 0, ", ", "") + dr(NazwaPole)
            Next

        Next

        If Tmp.Length = 0 Then Tmp = "Wybierz"
        Return Tmp
    End Function

    ''' <summary>
    ''' ItemCheck fires before the change, so e.NewValue is the coming state. Checking -1 unchecks
    ''' all other rows, and checking any other row unchecks -1. PolaTMP follows every change, and the
    ''' rule also clears the checks of rows the filter hides.
    ''' </summary>
    Private Sub chl_opcje_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles chl_opcje.ItemCheck
        If InitOK Then
            Dim Wart As Integer = DTDane.Rows(e.Index)(IDPole)
            If DTDane.Rows(e.Index)(IDPole) = -1 Then
                If e.NewValue = CheckState.Checked Then
                    For x = 0 To DTDane.Rows.Count - 1
                        ' Each SetItemChecked here runs this handler again, which removes that
                        ' row's ID from PolaTMP.
                        If DTDane.Rows(x)(IDPole) <> -1 Then chl_opcje.SetItemChecked(x, False)
                    Next
                    ' Clearing PolaTMP also drops checked IDs hidden by the filter; -1 itself is
                    ' added back below.
                    ReDim PolaTMP(-1)
                End If
            Else
                If e.NewValue = CheckState.Checked Then
                    For x = 0 To chl_opcje.Items.Count - 1
                        If DTDane.Rows(x)(IDPole) = -1 And chl_opcje.GetItemChecked(x) Then
                            chl_opcje.SetItemChecked(x, False)
                        End If
                    Next
                    ' Removes -1 even when its row is hidden by the filter and the loop above
                    ' could not uncheck it.
                    PolaTMP = PolaTMP.Where(Function(itm) itm <> -1).ToArray
                End If
            End If
            ' Removing before adding keeps each ID once, e.g. PolaTMP {-1} and checking 5 ends as
            ' {5}.
            PolaTMP = PolaTMP.Where(Function(itm) itm <> Wart).ToArray
            If e.NewValue = CheckState.Checked Then PolaTMP = PolaTMP.Concat({Wart}).ToArray
        End If
    End Sub


    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        CloseOK = False
        Me.Close()
    End Sub

    Private Sub fm_wybor_opcji_close(sender As Object, e As EventArgs) Handles Me.FormClosing
        ' OK has already built the string; otherwise it is rebuilt from ArPolaWybrane, which still
        ' holds the incoming IDs, so Cancel or the close box returns the names of the original
        ' choice.
        If Not CloseOK Then StrPolaWybrane = ZrobString()
    End Sub

    Public Sub InitForm(Nazwa_Formy As String, ByVal DT_TabelaWejsciowaDanych As DataTable, ByVal DT_NazwaPolaID As String, ByVal DT_NazwaPolaName As String, LR_ListaZaznaczonychID As List(Of Integer), CzcionkaLinku As Single)
        ' Converts the list to an array and hands over to the array overload.
        InitForm(Nazwa_Formy, DT_TabelaWejsciowaDanych, DT_NazwaPolaID, DT_NazwaPolaName, LR_ListaZaznaczonychID.ToArray, CzcionkaLinku)
    End Sub

    Private Sub ZrobOpcjeZDanych()
        ' Items are added in DTDane row order; every handler relies on item y being row y.
        chl_opcje.Items.Clear()
        For x = 0 To DTDane.Rows.Count - 1
            chl_opcje.Items.Add(DTDane.Rows(x)(NazwaPole).ToString.Trim)
            Dim Wart As Integer = DTDane.Rows(x)(IDPole)
            ' Checks come from PolaTMP; InitOK is False during these calls, so they leave PolaTMP
            ' unchanged.
            For Each itm In PolaTMP
                If itm = Wart Then chl_opcje.SetItemChecked(x, True)
            Next
        Next

        Dim Wys = 0
        If DTDane.Rows.Count > 0 Then
            Wys = chl_opcje.GetItemHeight(0)
            ' The height fits LMaxIloscPozycji rows when a limit is set and exceeded, else every
            ' row; past 15 rows each row gets one extra pixel plus one spare row. E.g. item height
            ' 16, 20 rows, no limit: 17 * 20 + 16 = 356.
            If DTDane.Rows.Count > LMaxIloscPozycji AndAlso LMaxIloscPozycji > 0 Then
                If LMaxIloscPozycji > 15 Then
                    Wys += 1
                    Wys *= LMaxIloscPozycji
                    Wys += chl_opcje.GetItemHeight(0)
                Else
                    Wys *= LMaxIloscPozycji
                End If
            ElseIf DTDane.Rows.Count > 15 Then
                Wys += 1
                Wys *= DTDane.Rows.Count
                Wys += chl_opcje.GetItemHeight(0)
            Else
                Wys *= DTDane.Rows.Count
            End If

            ' Caps the list at 80% of the primary screen minus 131: on a 1080-pixel screen, Wys +
            ' 131 above 864 sets Wys to 733.
            If Wys + 131 > Screen.PrimaryScreen.Bounds.Height - 0.20 * Screen.PrimaryScreen.Bounds.Height Then
                Wys = Screen.PrimaryScreen.Bounds.Height - 131 - 0.20 * Screen.PrimaryScreen.Bounds.Height
            End If
        Else
            ' With no rows, the list area takes the height of the link label.
            Wys += lk_Zaznaczenie.Height
        End If

        If DTDane.Rows.Count <= 5 Then
            Wys += 10
        End If

        ' The same 131 is added here and in the cap above, so both limits agree; the width is
        ' fixed at 420.
        Me.ClientSize = New Size(420, Wys + 131)
    End Sub


    Public Sub InitForm(Nazwa_Formy As String, ByVal DT_TabelaWejsciowaDanych As DataTable, ByVal DT_NazwaPolaID As String, ByVal DT_NazwaPolaName As String, ByVal AR_TabelaZaznaczonychID() As Integer, CzcionkaLinku As Single)
        InitOK = False
        InitializeComponent()
        Me.Text = Nazwa_Formy

        ' A size of zero or less keeps the designer's font.
        If CzcionkaLinku > 0 Then
            chl_opcje.Font = New Font(chl_opcje.Font.Name, CzcionkaLinku, FontStyle.Regular)
        End If

        ' Both tables are copies, so filtering never changes the caller's table.
        DTDane = DT_TabelaWejsciowaDanych.Copy
        DTDaneOrg = DT_TabelaWejsciowaDanych.Copy
        IDPole = DT_NazwaPolaID
        NazwaPole = DT_NazwaPolaName
        ArPolaWybrane = AR_TabelaZaznaczonychID
        ' PolaTMP holds the current checks of all rows; ArPolaWybrane stays the incoming choice until OK.
        PolaTMP = AR_TabelaZaznaczonychID

        ZrobOpcjeZDanych()

        ' From here on, ItemCheck updates PolaTMP.
        InitOK = True
    End Sub

End Class
