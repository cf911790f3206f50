' Shows a modal dialog for picking products (tw__Towar rows) from SQL Server and returns the
' chosen ones as StrTwResult values. GTTwListInit creates the form and restores the last sort
' column from the registry. It then calls InitTwList, shows the dialog, reads ZaznaczoneTw only
' when WynikOK is set, and stores the grid's sort column back. InitTwList must run before anything
' else: it builds the controls, the filter pickers, the icon tables and the query text, then loads
' the grid through UstawDGV, which every filter change calls again via lk_Odswiez_LinkClicked.
' PrgInit is shared by all grid handlers and stays False until a load succeeds, so events raised
' while DtTw is rebuilt are ignored. A pick is made either by ticking the Zaznacz column of DtTw
' (multi mode) or from the single selected row, helped by an F8 text filter and a type-ahead
' search on the grid.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.IO

Public Class GT_TwList
    ''' <summary>
    ''' Uruchomienie listy towarów z dokumentu
    ''' </summary>
    ''' <param name="SqlCon">Polaczenie z sqlem</param>
    ''' <param name="RodzajTowarow">Dostepny rodzaje towarów</param>
    ''' <param name="TowaryAktywne">Czy tylko towary aktywne</param>
    ''' <param name="MultiWybor">Czy możliwe wyiélenie kilku towarów</param>
    ''' <param name="FlagaWidoczna">Czy widoczna kolumna z flagami</param>
    ''' <param name="OpisWidoczny">Czy widoczna kolumna z opisem</param>
    ''' <param name="TypRodzajWidoczny">Czy wswitlany rodzaj towary ikonami</param>
    ''' <param name="GrupaWidoczna">Czy widoczna flaga towaru</param>
    ''' <param name="SQLWhereOptional">Dodanie warunków where podawanych w postaci: "Nazwa=4" (AND dodawane jest przed nimi)</param>
    ''' <param name="ZaznaczWybraneTowar">Jeżeli podawane, to wartości już wybrane towary</param>
    ''' <param name="NazwaProgramu">Nazwa programu w Registry</param>
    ''' <param name="NazwaOknaWyboruTowaru">Nazwa okna wyboru towaru</param>
    ''' <returns></returns>
    Public Shared Function GTTwListInit(WinForm As Form, SqlCon As SqlConnection, Optional ByVal RodzajTowarow As RodzajTowarowEnum = RodzajTowarowEnum.Wszystkie,
                                        Optional ByVal TowaryAktywne As Boolean = True, Optional ByVal MultiWybor As Boolean = True,
                                        Optional ByVal FlagaWidoczna As Boolean = True, Optional ByVal OpisWidoczny As Boolean = True,
                                        Optional ByVal TypRodzajWidoczny As Boolean = True, Optional ByVal GrupaWidoczna As Boolean = False,
                                        Optional SQLWhereOptional As String = "", Optional ZaznaczWybraneTowar As List(Of Integer) = Nothing,
                                        Optional ByVal NazwaProgramu As String = "RalsaZaTwLista", Optional ByVal NazwaOknaWyboruTowaru As String = "") As List(Of StrTwResult)
        ' A fresh form per call; it is disposed before the function returns, so nothing carries
        ' over between calls except the sort column kept in the registry.
        Dim FrmTwList As New GT_TwList
        Dim WynikDokLista As New List(Of StrTwResult)
        Dim RegEdytor As RegistryConfiguration = New RegistryConfiguration(NazwaProgramu, False)
        ' Name of the grid column the list was last sorted by, or empty when the previous run left
        ' it unsorted; InitTwList applies it only if that column exists.
        Dim OrderByStr As String = RegEdytor.ReadRegConfigKey("TwListaOrderBy", "")
        FrmTwList.ListaSortujPo = OrderByStr

        ' ustawienie odpowiedniego ikony programu na ikone okna rodzica
        FrmTwList.Icon = WinForm.Icon
        ' InitTwList switches the parent window to the wait cursor and back, so the parent must be
        ' set before it runs.
        FrmTwList.LWinForm = WinForm
        ' When InitTwList returns False the dialog is never shown and the caller gets an empty
        ' list.
        If FrmTwList.InitTwList(SqlCon, RodzajTowarow, TowaryAktywne, MultiWybor, FlagaWidoczna, OpisWidoczny, TypRodzajWidoczny, GrupaWidoczna, SQLWhereOptional, ZaznaczWybraneTowar) Then
            If Not String.IsNullOrEmpty(NazwaOknaWyboruTowaru) Then
                FrmTwList.Text = NazwaOknaWyboruTowaru
            End If
            ' Blocks until bt_Ok_Click or bt_Anuluj_Click closes the form; only bt_Ok_Click leaves
            ' WynikOK True.
            FrmTwList.ShowDialog()
            If FrmTwList.WynikOK Then
                ' Pressing OK with nothing picked still yields an empty list here.
                WynikDokLista = FrmTwList.ZaznaczoneTw  ' pobranie wyników dodania pozycji
            End If
        End If
        ' The sort column is saved on every exit, whether OK, cancel or failed init, and is saved
        ' as empty when no column is sorted; the grid can still be read here because the form is
        ' disposed only afterwards.
        OrderByStr = If(FrmTwList.dgv_dok.SortedColumn Is Nothing, "", FrmTwList.dgv_dok.SortedColumn.Name)
        RegEdytor.WriteRegConfigKey("TwListaOrderBy", OrderByStr)
        FrmTwList.Close()
        FrmTwList.Dispose()
        ' Never Nothing: the list is created up front and only replaced by ZaznaczoneTw.
        Return WynikDokLista
    End Function

    ''' <summary>
    ''' Struktura przechowująca elementy wybrane z listy
    ''' </summary>
    Public Structure StrTwResult
        ''' <summary>
        ''' Copied from tw_id; the placeholder rows added by OpcjaBrak and OpcjaDowolny carry 0 and
        ''' -1.
        ''' </summary>
        Public twId As Integer
        ''' <summary>
        ''' Copied from tw_Rodzaj: one of the RodzajTowarowEnum codes for real products, -1 for the
        ''' (brak) row and -2 for the dowolny row.
        ''' </summary>
        Public twRodzaj As Integer
        Public twSymbol As String
        Public twNazwa As String
        ''' <summary>
        ''' The query turns a missing group into 0, and bt_Ok_Click maps DBNull to 0 as well.
        ''' </summary>
        Public twIdGrupy As Integer
    End Structure

    ''' <summary>
    ''' Wartoźci z listy wyboru
    ''' </summary>
    Friend ZaznaczoneTw As New List(Of StrTwResult)

    ''' <summary>
    ''' Czy list wyboru została zakończona naciśnięciem OK
    ''' </summary>
    Friend WynikOK As Boolean = False

    ''' <summary>
    ''' Set by GTTwListInit before InitTwList, which sorts the grid ascending by this column after
    ''' the first load.
    ''' </summary>
    Public ListaSortujPo As String = "" ' Kolumna, po która na liście domyślnie będą sortowane kontrahenci
    ''' <summary>
    ''' Opened by InitTwList when it is closed; the grid and flag queries themselves go through
    ''' Form1.Myconn.SqlConn.
    ''' </summary>
    Private MySqlConn As SqlConnection
    ''' <summary>
    ''' Data source of dgv_dok. Its Zaznacz column holds the ticks of multi mode, and UstawDGV
    ''' clears and refills it on every refresh, so each refresh starts with every tick off.
    ''' </summary>
    Private DtTw As New DataTable
    ''' <summary>
    ''' Flags of group 19 as loaded by ZaladujFlagi; UstawDGV looks up the flg_Numer of the chosen
    ''' flag id here.
    ''' </summary>
    Private DtFlagi As New DataTable
    ''' <summary>
    ''' These combo filters and the two pickers below are set up in InitTwList, and each calls
    ''' lk_Odswiez_LinkClicked after a change, so any filter change queries the grid again.
    ''' </summary>
    Private ReadOnly cmbM_Flaga As New ComboMenuBox
    Private ReadOnly cmbM_RodzajTw As New ComboMenuBox
    Private ReadOnly cmbM_TypTw As New ComboMenuBox
    Private ReadOnly opc_GrupaTw As New Wybor_Opcji
    Private ReadOnly opc_CechaTw As New Wybor_Opcji
    Private TwOpisWidoczny As Boolean = False
    ''' <summary>
    ''' Set to Not TowaryAktywne: the status column is shown only when blocked products can appear
    ''' in the list.
    ''' </summary>
    Private TwStatusWidoczny As Boolean = False
    Private TwFlagiWidoczne As Boolean = False
    Private TwGrupaWidoczna As Boolean = False
    Private TwTypRodzajWidoczne As Boolean = False
    Private TwAktywne As Boolean = False
    ''' <summary>
    ''' Chooses how a pick is made: True uses the Zaznacz ticks, False the single selected row;
    ''' bt_Ok_Click and the mouse and key handlers all branch on it.
    ''' </summary>
    Private TwMultiWybor As Boolean = False    ' czy możliwe wybranie kilku faktur z listy

    ''' <summary>
    ''' Bit mask of RodzajTowarowEnum values allowed for this list, e.g. 9 for Towar plus Komplet.
    ''' </summary>
    Private TwDostepnyRodzaj As Integer = 0 '1+2+4+8
    Private sqlTw As String = ""            ' zapytanie od pobrania towarów
    ''' <summary>
    ''' Empty unless OpcjaBrak or OpcjaDowolny is set; its rows come after the WHERE clause, so the
    ''' filters never remove them.
    ''' </summary>
    Private sqlTwUnion As String = ""       ' dołączane zapytanie od pobrania towarów w przypadku opcji OpcjaDowolny da inne typy
    ''' <summary>
    ''' Type-ahead prefix built by ObsluzKlawiszKeyDown; dgv_dok_KeyDown drops it after 10 seconds
    ''' without a key, and a mouse click on the grid drops it at once.
    ''' </summary>
    Private SzukajTekst As String = ""
    ''' <summary>
    ''' ORDER BY clause chosen in InitTwList; UstawDGV adds a leading sort key when placeholder rows
    ''' are present.
    ''' </summary>
    Private sqlTwOrder As String = ""
    ''' <summary>
    ''' Caller's raw condition, appended to the WHERE clause after AND on each refresh.
    ''' </summary>
    Private SQLWhereOpt As String = ""
    ''' <summary>
    ''' Comma list of the kind codes allowed by TwDostepnyRodzaj, used for the IN filter when the
    ''' kind picker is on (dowolny); mask 9 gives 1,8.
    ''' </summary>
    Private TwDostepnyRodzajStr As String = ""

    ''' <summary>
    ''' Gate for the grid handlers and UstawDGV: False until InitTwList succeeds, and False again
    ''' while UstawDGV rebuilds the grid.
    ''' </summary>
    Private PrgInit As Boolean = False
    ''' <summary>
    ''' True when the dowolny placeholder row exists; WybierzZaznaczoneToolStripMenuItem_Click then
    ''' keeps that row exclusive of the real ones.
    ''' </summary>
    Private LBDowolny As Boolean = False                    ' Czy lista ma możliwość wyiélenia dowolny
    Private LWinForm As Form                                    ' okno rodzica
    ''' <summary>
    ''' Indexes 0 to 100: index 0 is a white blank and the others are slices of flagi.bmp, chosen by
    ''' flg_Numer Mod 100.
    ''' </summary>
    Private ReadOnly FlagaImage(100) As Bitmap               ' ikony kolejno flag
    ''' <summary>
    ''' Indexes 0 to 5, sliced from sgt_twRodzaj.bmp; dgv_dok_CellFormatting uses 0 to 4.
    ''' </summary>
    Private ReadOnly TwRodzajImage(5) As Bitmap               ' ikony kolejno flag
    ''' <summary>
    ''' Indexes 0 to 10, sliced from sgt_dokStatus.bmp; dgv_dok_CellFormatting uses 0 and 2.
    ''' </summary>
    Private ReadOnly TwStatusImage(10) As Bitmap               ' ikony kolejno flag
    ''' <summary>
    ''' Time of the last handled grid key; the old start value makes the first key begin a fresh
    ''' search.
    ''' </summary>
    Private KeyTime As DateTime = New Date(1980, 1, 1)

    ''' <summary>
    ''' Win32 call that turns a virtual key plus a 256-byte keyboard state into characters and
    ''' returns how many it wrote.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="ToAscii", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function ToAscii(ByVal uVirtKey As Integer, ByVal uScanCode As Integer, ByVal lpbKeyState As Byte(), ByVal lpChar As Byte(), ByVal uFlags As Integer) As Integer
    End Function

    ''' <summary>
    ''' Win32 call that fills a 256-byte array with the state of every virtual key, so ToAscii sees
    ''' Shift, Caps Lock and similar keys.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="GetKeyboardState", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetKeyboardState(ByVal pbKeyState As Byte()) As Integer
    End Function

    ''' <summary>
    ''' Rodzaj towarów, które mogą być wyświetlane na liście
    ''' </summary>
    Enum RodzajTowarowEnum
        ''' <summary>
        ''' Each kind is one bit matching the tw_Rodzaj codes filtered in UstawDGV and the ids given
        ''' to cmbM_RodzajTw, so kinds combine with Or.
        ''' </summary>
        Towar = 1
        Usługa = 2
        Opakowanie = 4
        Komplet = 8
        Oplata = 16
        ''' <summary>
        ''' Equals 31, with all five bits set.
        ''' </summary>
        Wszystkie = 1 + 2 + 4 + 8 + 16
    End Enum

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Dla okien ustawionych na topmost, przywrucenie im wartoźci
        MeTopMost(Me)
    End Sub

    ''' <summary>
    ''' Builds ZaznaczoneTw and closes with WynikOK True, even when nothing is picked, in which case
    ''' the caller gets an empty list. It is also reached by a double click and, in single mode, by
    ''' Enter on the grid.
    ''' </summary>
    Private Sub bt_Ok_Click(sender As Object, e As EventArgs) Handles bt_Ok.Click
        ' Przycisk Ok
        Dim FakWyb As StrTwResult
        Dim ZewRow As DataGridViewRow

        ZaznaczoneTw.Clear()
        If TwMultiWybor Then
            ' jeżeli multiSelect dla faktur, to sprawdzane jest zaznaczenie checboxa
            dgv_dok.BindingContext(DtTw).EndCurrentEdit() ' Mono's grid leaves its current row in edit, where Select does not see a tick
            ' Select runs on the whole table, not on DefaultView, so rows that were ticked and
            ' then hidden by the F8 filter are still returned.
            For Each ZewRow2 As DataRow In DtTw.Select("Zaznacz=1")
                FakWyb = New StrTwResult With {
                    .twId = CInt(ZewRow2("tw_id")),
                    .twRodzaj = CInt(ZewRow2("tw_Rodzaj")),
                    .twIdGrupy = IIf(IsDBNull(ZewRow2("tw_IdGrupa")), 0, ZewRow2("tw_IdGrupa")),
                    .twNazwa = IIf(IsDBNull(ZewRow2("Nazwa")), "", ZewRow2("Nazwa")),
                    .twSymbol = IIf(IsDBNull(ZewRow2("Symbol")), "", ZewRow2("Symbol"))
                }
                ZaznaczoneTw.Add(FakWyb)
            Next
        Else
            ' Jeżeli pojedyncze skanowanie - to sprawdzane jest pojedyncze zaznaczone wiersze
            If dgv_dok.SelectedRows.Count > 0 Then
                If Not IsDBNull(dgv_dok.SelectedRows(0).Cells("tw_id").Value) Then
                    ZewRow = dgv_dok.SelectedRows(0)
                    FakWyb = New StrTwResult With {
                        .twId = ZewRow.Cells("tw_id").Value,
                        .twRodzaj = ZewRow.Cells("tw_Rodzaj").Value,
                        .twIdGrupy = IIf(IsDBNull(ZewRow.Cells("tw_IdGrupa").Value), 0, ZewRow.Cells("tw_IdGrupa").Value),
                        .twNazwa = IIf(IsDBNull(ZewRow.Cells("Nazwa").Value), "", ZewRow.Cells("Nazwa").Value.ToString),
                        .twSymbol = IIf(IsDBNull(ZewRow.Cells("Symbol").Value), "", ZewRow.Cells("Symbol").Value.ToString)
                    }
                    ZaznaczoneTw.Add(FakWyb)
                End If
            End If
        End If
        WynikOK = True
        Me.Close()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        ' Przycisk anuluj
        ZaznaczoneTw.Clear()
        WynikOK = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' F8 opens or closes the text filter panel, and F5 reloads the grid with the current filters.
    ''' </summary>
    Private Sub fm_WyborPozycjiDodanie_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Rozpoznanie ustawienia filtrów
        If e.KeyCode = Keys.F8 Then
            If PanelF8.Visible Then
                bt_F8_Zamknij_Click(Nothing, Nothing)
            Else
                PanelF8.Visible = True
                tx_F8.Focus()
                tx_F8.SelectAll()
                ' Clearing CancelButton keeps Escape from pressing the cancel button and closing
                ' the dialog while the filter is being typed; bt_F8_Zamknij_Click sets it back.
                Me.CancelButton = Nothing
            End If
        End If
        If e.KeyCode = Keys.F5 Then lk_Odswiez_LinkClicked(Nothing, Nothing)

    End Sub

    Private Sub lk_Odswiez_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Odswiez.LinkClicked
        ' Does nothing before InitTwList finishes, or after a load that left PrgInit False.
        If PrgInit Then UstawDGV()
    End Sub

    Private Sub bt_F8_Czysc_Click(sender As Object, e As EventArgs) Handles bt_F8_Czysc.Click
        ' Czyszczenie treśći filtru
        tx_F8.Text = ""
        ' Keeps the panel open, unlike bt_F8_Zamknij_Click.
        DtTw.DefaultView.RowFilter = ""
    End Sub

    Private Sub tx_F8_KeyDown(sender As Object, e As KeyEventArgs) Handles tx_F8.KeyDown
        ' Rozpoznanie treści filtru przez kliknięcie Enter
        If e.KeyCode = Keys.Enter Then
            ' Marks the key as consumed so Enter and Escape act only on the filter.
            e.SuppressKeyPress = True
            bt_F8_OK_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            bt_F8_Zamknij_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub bt_F8_OK_Click(sender As Object, e As EventArgs) Handles bt_F8_OK.Click
        ' Matches the trimmed text anywhere in Symbol or Nazwa through the DataView, without a new
        ' query; typing ab gives Symbol Like '%ab%' OR Nazwa LIKE '%ab%' after str2sql. With the
        ' DataTable's default CaseSensitive of False, the match ignores case.
        DtTw.DefaultView.RowFilter = "Symbol Like '%" + str2sql(tx_F8.Text.Trim) + "%' OR Nazwa LIKE '%" + str2sql(tx_F8.Text.Trim) + "%'"
    End Sub

    Private Sub dgv_dok_DblClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseDoubleClick
        ' double click do DGV - zamknięcie okna
        If PrgInit AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Symbol").Value) Then
            If TwMultiWybor Then
                WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
            Else
                bt_Ok_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub dgv_dok_CellClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseClick
        ' click czy wybory multiselect checbox w DGV
        If TwMultiWybor AndAlso PrgInit AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 AndAlso Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Symbol").Value) Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgv_dok_MouseClick(sender As Object, e As MouseEventArgs) Handles dgv_dok.MouseClick
        ' Zamknięcie trybu szukania
        lb_Tekst.Text = ""
        lb_Tekst.Visible = False
        SzukajTekst = ""
    End Sub

    ''' <summary>
    ''' Reads the live keyboard state first so Shift and Caps Lock shape the result; any count other
    ''' than exactly one written character gives Chr(0).
    ''' </summary>
    Public Shared Function GetAsciiCharacter(ByVal uVirtKey As Integer) As Char
        ' Zwrócenie charakteru wg uVirtKey
        Dim bytes(255) As Byte
        GetKeyboardState(bytes)
        Dim str(1) As Byte
        If ToAscii(uVirtKey, 0, bytes, str, 0) = 1 Then
            Return System.Convert.ToChar(str(0))
        Else
            Return Chr(0)  ' Return null character if conversion fails
        End If
    End Function

    ''' <summary>
    ''' Updates SzukajTekst by reference from one key and marks the key handled. Any key outside the
    ''' accepted set clears the text and leaves e.Handled untouched, so the grid still acts on it.
    ''' Alt with A, C, E, L, N, O, S, Z or X appends the matching Polish capital, so Alt+S then O
    ''' gives ŚO. Other letters, digits and punctuation go through GetAsciiCharacter and are
    ''' upper-cased.
    ''' </summary>
    Public Shared Sub ObsluzKlawiszKeyDown(ByRef e As KeyEventArgs, ByRef SzukajTekst As String)
        ' Obsługa klawiszy, aby zwiększać SzukajTekst i rozpoznawać znaczki dziwne
        If e.KeyCode >= Keys.A And e.KeyCode <= Keys.Z OrElse e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9 OrElse e.KeyCode = Keys.Space OrElse
            e.KeyCode = Keys.Back OrElse e.KeyCode >= Keys.OemSemicolon And e.KeyCode <= Keys.Oemtilde OrElse
            e.KeyCode = Keys.ShiftKey OrElse e.KeyCode = Keys.Menu OrElse e.KeyCode >= Keys.OemOpenBrackets AndAlso e.KeyCode <= Keys.Oemquotes Then

            Select Case e.KeyCode
                Case Keys.Back
                    ' Backspace on empty text leaves it empty.
                    If SzukajTekst.Length > 0 Then SzukajTekst = Strings.Left(SzukajTekst, SzukajTekst.Length - 1)
                Case Keys.A
                    If e.Alt Then
                        SzukajTekst += "Ą"
                    Else
                        SzukajTekst += "A"
                    End If
                Case Keys.C
                    If e.Alt Then
                        SzukajTekst += "Ć"
                    Else
                        SzukajTekst += "C"
                    End If
                Case Keys.E
                    If e.Alt Then
                        SzukajTekst += "Ę"
                    Else
                        SzukajTekst += "E"
                    End If
                Case Keys.L
                    If e.Alt Then
                        SzukajTekst += "Ł"
                    Else
                        SzukajTekst += "L"
                    End If
                Case Keys.N
                    If e.Alt Then
                        SzukajTekst += "Ń"
                    Else
                        SzukajTekst += "N"
                    End If
                Case Keys.O
                    If e.Alt Then
                        SzukajTekst += "Ó"
                    Else
                        SzukajTekst += "O"
                    End If
                Case Keys.S
                    If e.Alt Then
                        SzukajTekst += "Ś"
                    Else
                        SzukajTekst += "S"
                    End If
                Case Keys.Z
                    If e.Alt Then
                        SzukajTekst += "Ż"
                    Else
                        SzukajTekst += "Z"
                    End If
                Case Keys.X
                    If e.Alt Then
                        SzukajTekst += "Ź"
                    Else
                        SzukajTekst += "X"
                    End If
                ' Shift and Alt alone add nothing but still count as handled.
                Case Keys.ShiftKey
                    ' nic nie rób
                Case Keys.Menu
                    ' nic nie rób
                Case Else
                    SzukajTekst += GetAsciiCharacter(e.KeyCode).ToString.ToUpper
            End Select
            e.Handled = True
        Else
            SzukajTekst = ""
        End If
    End Sub

    ''' <summary>
    ''' Handles Space (multi mode, no search pending), Enter (single mode), Home and End. Any other
    ''' key feeds the type-ahead search, which moves the current cell to the first row whose value
    ''' starts with the typed text.
    ''' </summary>
    Private Sub dgv_dok_KeyDown(sender As Object, e As KeyEventArgs) Handles dgv_dok.KeyDown
        ' Rozpoznanie przycisków w DGV - enter, spacja, szukanie tekstowe
        Dim Obsluzony As Boolean = False
        If PrgInit Then
            If TwMultiWybor Then
                ' obsługa SPACE - bo SPACE nie zaznacza w multiselect elementu
                If e.KeyCode = Keys.Space AndAlso String.IsNullOrEmpty(SzukajTekst) Then
                    WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
                    Obsluzony = True
                End If
            Else
                If e.KeyCode = Keys.Enter Then
                    bt_Ok_Click(Nothing, Nothing)
                    Obsluzony = True
                End If
            End If

            If e.KeyCode = Keys.Home Then
                If dgv_dok.Rows.Count > 0 Then
                    ' Home and End jump to the first and last row and place the current cell in
                    ' Symbol.
                    dgv_dok.CurrentCell = dgv_dok.Rows(0).Cells("Symbol")
                    Obsluzony = True
                End If
            End If
            If e.KeyCode = Keys.End Then
                If dgv_dok.Rows.Count > 0 Then
                    dgv_dok.CurrentCell = dgv_dok.Rows(dgv_dok.Rows.Count - 1).Cells("Symbol")
                    Obsluzony = True
                End If
            End If

            ' A key handled above also ends any search in progress.
            If Obsluzony Then
                e.Handled = True
                SzukajTekst = ""
                KeyTime = Now()
            Else
                ' Obsługa wypełnienia treści Szukaj przez kilka klawiszy w ciągu 10 sek. Po tym czasie zostaje wyzerowana
                If (Now() - KeyTime).TotalSeconds > 10 Then SzukajTekst = ""
                ObsluzKlawiszKeyDown(e, SzukajTekst)
                KeyTime = Now()
                If String.IsNullOrEmpty(SzukajTekst) Then
                    lb_Tekst.Text = ""
                    lb_Tekst.Visible = False
                Else
                    Dim SearchColumnName As String
                    ' The search follows the sorted column when it is Nazwa or Symbol, uses Symbol
                    ' when the grid is unsorted, and is switched off for any other sorted column.
                    If dgv_dok.SortedColumn IsNot Nothing Then
                        SearchColumnName = dgv_dok.SortedColumn.Name
                        If Not (SearchColumnName.ToUpper = "NAZWA" Or SearchColumnName.ToUpper = "SYMBOL") Then SearchColumnName = ""
                    Else
                        SearchColumnName = "Symbol"
                    End If

                    If Not String.IsNullOrEmpty(SearchColumnName) Then
                        lb_Tekst.Text = "Szukaj (" + SearchColumnName + "): " + SzukajTekst
                        lb_Tekst.Visible = True
                        SzukajTekst = SzukajTekst.ToUpper
                        ' Scans from the top over the rows in display order; comparing upper-cased
                        ' prefixes ignores case, e.g. typed KA with the grid sorted by Nazwa stops
                        ' at the first name starting with ka or KA.
                        For i As Integer = 0 To dgv_dok.Rows.Count - 1
                            If Strings.Left(dgv_dok.Rows(i).Cells(SearchColumnName).Value.ToString.ToUpper, SzukajTekst.Length) = SzukajTekst Then
                                dgv_dok.CurrentCell = dgv_dok.Rows(i).Cells(SearchColumnName)
                                Exit For
                            End If
                        Next
                    Else
                        lb_Tekst.Text = ""
                        lb_Tekst.Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes F8 entirely: all rows are visible again, focus returns to the grid, and Escape is
    ''' bound to bt_Anuluj again.
    ''' </summary>
    Private Sub bt_F8_Zamknij_Click(sender As Object, e As EventArgs) Handles bt_F8_Zamknij.Click
        ' Zamknięcie filtra
        DtTw.DefaultView.RowFilter = ""
        PanelF8.Visible = False
        dgv_dok.Focus()
        Me.CancelButton = bt_Anuluj
    End Sub

    Private Sub lk_Zaznacz_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczTw.LinkClicked
        Dim LK As LinkLabel = CType(sender, LinkLabel)

        ' Opens the tick menu just below the link.
        CMnu_Zaznacz.Show(LK, 0, LK.Height)
    End Sub

    Private Sub ZaznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZaznaczWszystkieToolStripMenuItem.Click
        'Ustawienie wszystkich na true
        dgv_dok_UstawAll(False, True)
    End Sub

    Private Sub OdznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdznaczWszystkieToolStripMenuItem.Click
        ' Ustawienie wszystkich na false
        dgv_dok_UstawAll(False, False)
    End Sub

    ''' <summary>
    ''' Toggles the ticks of the selected rows. When a dowolny row is present it is kept exclusive:
    ''' selecting it alone clears every other tick and ticks it, while toggling real rows clears it
    ''' through OdznaczDowolny.
    ''' </summary>
    Private Sub WybierzZaznaczoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WybierzZaznaczoneToolStripMenuItem.Click
        ' Ustawienie zaznacznia w zależnościć od tego czy jest dowolny
        If LBDowolny Then
            ' Jeżeli jest dowolny i zaznaczono tylko 1 wiersz i jest to dowolny to go uzaznacz, jak normalne wiersze to odznacz dowolny
            If dgv_dok.SelectedRows.Count = 1 AndAlso dgv_dok.SelectedRows(0).Cells("tw_rodzaj").Value = -2 Then
                ' Clearing everything first means the following toggle always leaves the dowolny
                ' row ticked.
                dgv_dok_UstawAll(False, False)
                dgv_dok_UstawWybrane(True, True)
            Else
                dgv_dok_UstawWybrane(True, True)
                OdznaczDowolny()
            End If
        Else
            ' Nie ma dowolnego, to normalnie zaznacz
            dgv_dok_UstawWybrane(True, True)
        End If
    End Sub

    ''' <summary>
    ''' Unticks the dowolny row when it is ticked together with any other row; rows with tw_rodzaj
    ''' above -2, which includes the (brak) row at -1, count as other rows.
    ''' </summary>
    Private Sub OdznaczDowolny()
        ' tutaj zostalo sprawdzenie czy wsröd zaznaczonych wierszy jest DOWOLNY i jezeli tak to operacja nie moze sie udac i musi nastapic przerwanie
        If LBDowolny Then
            Dim Dowolny As Boolean = False, JakikolwiekWiersz As Boolean = False
            For i As Integer = 0 To DtTw.Rows.Count - 1
                If CBool(DtTw.Rows(i)("Zaznacz")) AndAlso DtTw.Rows(i)("tw_rodzaj") > -2 Then JakikolwiekWiersz = True
                If DtTw.Rows(i)("tw_rodzaj") = -2 AndAlso CBool(DtTw.Rows(i)("Zaznacz")) Then Dowolny = True
            Next
            If Dowolny Then
                If JakikolwiekWiersz Then
                    For i As Integer = 0 To DtTw.Rows.Count - 1
                        If DtTw.Rows(i)("tw_rodzaj") = -2 Then
                            DtTw.Rows(i)("Zaznacz") = False
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the null image placeholder columns at paint time with the bitmaps loaded by
    ''' LoadImagesFlagaStatus and sets the matching tooltips.
    ''' </summary>
    Private Sub dgv_dok_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting
        ' formatowanie komórek w DGV
        Dim ToolTipText As String = ""
        If e.ColumnIndex = dgv_dok.Columns("FLW").Index Then
            With dgv_dok.Rows(e.RowIndex)
                e.Value = FlagaImage(0) ' blank: .NET paints a null image cell empty, Mono's grid cannot paint it
                If Not IsDBNull(.Cells("flg_Numer").Value) AndAlso .Cells("flg_Numer").Value > 0 Then
                    ' Mod 100 keeps the index inside FlagaImage(0..100); flag number 105 uses
                    ' image 5. Rows with no flag have flg_Numer -1 and get the blank image 0.
                    e.Value = FlagaImage(dgv_dok.Rows(e.RowIndex).Cells("flg_Numer").Value Mod 100)
                    ToolTipText = .Cells("flg_Text").Value.ToString.Trim
                    ' A non-empty flag comment replaces the flag text in the tooltip.
                    If Not IsDBNull(.Cells("flg_Komentarz").Value) AndAlso Not String.IsNullOrEmpty(.Cells("flg_Komentarz").Value) Then ToolTipText = .Cells("flg_Komentarz").Value.ToString.Trim
                End If
                .Cells(e.ColumnIndex).ToolTipText = ToolTipText
            End With
        End If
        If TwStatusWidoczny AndAlso e.ColumnIndex = dgv_dok.Columns("Status").Index Then
            Dim StatusId As Integer
            With dgv_dok.Rows(e.RowIndex)
                ' Blocked products show status image 2 with a Zablokowany tooltip; other products
                ' show image 0 and no tooltip.
                If Not IsDBNull(.Cells("tw_Zablokowany").Value) AndAlso .Cells("tw_Zablokowany").Value Then
                    ToolTipText = "Zablokowany"
                    StatusId = 2
                Else
                    ToolTipText = ""
                    StatusId = 0
                End If
                e.Value = TwStatusImage(StatusId)
                dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = ToolTipText
            End With
        End If
        If TwTypRodzajWidoczne AndAlso e.ColumnIndex = dgv_dok.Columns("Rodzaj").Index Then
            Dim RodzajId As Integer
            With dgv_dok.Rows(e.RowIndex)
                RodzajId = 0
                ' DBNull and the negative codes of the placeholder rows keep image 0 with no
                ' tooltip.
                If Not IsDBNull(.Cells("tw_Rodzaj").Value) AndAlso .Cells("tw_Rodzaj").Value >= 0 Then
                    RodzajId = .Cells("tw_Rodzaj").Value
                    ' Each kind bit maps to its bit position: 1 to 0, 2 to 1, 4 to 2, 8 to 3, 16
                    ' to 4, so a komplet (8) shows image 3.
                    Select Case RodzajId
                        Case 3 ' obsługa obu usług i towarów
                        Case 1
                            ToolTipText = "Rodzaj: towar"
                            RodzajId = 0
                        Case 2
                            ToolTipText = "Rodzaj: usługa"
                            RodzajId = 1
                        Case 4
                            ToolTipText = "Rodzaj: opakowanie"
                            RodzajId = 2
                        Case 8
                            ToolTipText = "Rodzaj: komplet"
                            RodzajId = 3
                        Case 16
                            ToolTipText = "Rodzaj: opłata"
                            RodzajId = 4
                    End Select
                End If
                e.Value = TwRodzajImage(RodzajId)
                dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = ToolTipText
            End With
        End If
    End Sub

    ''' <summary>
    ''' Prepares the form and loads the grid. The steps run in order, and each filter step runs only
    ''' if the earlier ones succeeded. The last three options add the (brak) and dowolny placeholder
    ''' rows; GTTwListInit does not pass them, so lists opened through it have neither. Returns
    ''' False when the connection, icons or filters fail, and the caller then skips the dialog.
    ''' </summary>
    Public Function InitTwList(SqlCon As SqlConnection, Optional ByVal RodzajTowarow As RodzajTowarowEnum = RodzajTowarowEnum.Wszystkie,
                               Optional ByVal TowaryAktywne As Boolean = True, Optional ByVal MultiWybor As Boolean = True, Optional ByVal FlagaWidoczna As Boolean = True, Optional ByVal OpisWidoczny As Boolean = True,
                               Optional TypRodzajWidoczny As Boolean = True, Optional ByVal GrupaWidoczna As Boolean = False, Optional SQLWhereOptional As String = "", Optional ByVal ZaznaczWybraneTowary As List(Of Integer) = Nothing,
                               Optional OpcjaDowolny As Boolean = False, Optional OpcjaNazwaDowolny As String = "dowolny", Optional OpcjaBrak As Boolean = False) As Boolean
        ' Zainicjowanie listy towarów
        ' zmienne

        Dim zwrot As Boolean = True

        MySqlConn = SqlCon
        Try
            ' An open connection is reused; a failed open is reported and sets zwrot False, which
            ' stops the filter setup and the first load.
            If MySqlConn.State <> ConnectionState.Open Then MySqlConn.Open()
        Catch ex As Exception
            blad("Błąd otwarcia połacznia SQL", ex, Nothing, Nothing)
            zwrot = False
        End Try
        LWinForm.Cursor = Cursors.WaitCursor
        ' Lets the parent repaint with the wait cursor before the slow work starts.
        Application.DoEvents()
        InitializeComponent()
        ' Mono's grid binds anew, rebuilding its columns, when its handle is made: it is made here, before the first load.
        Dim UchwytDgv As IntPtr = dgv_dok.Handle
        TwOpisWidoczny = OpisWidoczny
        TwStatusWidoczny = Not TowaryAktywne
        TwGrupaWidoczna = GrupaWidoczna
        TwTypRodzajWidoczne = TypRodzajWidoczny
        TwFlagiWidoczne = FlagaWidoczna
        TwAktywne = TowaryAktywne
        LBDowolny = OpcjaDowolny

        dgv_dok.MultiSelect = MultiWybor
        TwDostepnyRodzaj = RodzajTowarow
        TwMultiWybor = MultiWybor

        ' The tick link and the tick context menu exist only in multi mode.
        If MultiWybor Then
            lk_ZaznaczTw.Visible = True
            dgv_dok.ContextMenuStrip = CMnu_Zaznacz
        Else
            lk_ZaznaczTw.Visible = False
            dgv_dok.ContextMenuStrip = Nothing
        End If
        SQLWhereOpt = SQLWhereOptional

        ' załadowanie ikon
        If zwrot Then zwrot = LoadImagesFlagaStatus()
        ' Inicjalizacja filtrów
        If zwrot Then zwrot = cmbM_TypTw.Init(lk_typ, True, "(dowolny)", False, "", False)
        If zwrot Then
            cmbM_TypTw.Dodaj("Aktywny", 1, False, Nothing, "")
            cmbM_TypTw.Dodaj("Nieaktywny", 2, False, Nothing, "")
        End If
        If zwrot Then zwrot = cmbM_TypTw.WybierzDowolny()
        ' With only active products the WHERE clause already forces tw_Zablokowany=0, so the type
        ' filter is hidden.
        If TowaryAktywne Then
            lb_typ.Visible = False
            lk_typ.Visible = False
        End If
        If zwrot Then cmbM_TypTw.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)

        If zwrot Then zwrot = cmbM_RodzajTw.Init(lk_Rodzaj, True, "(dowolny)", False, "", False)

        ' Adds one kind option per bit set in the mask and builds TwDostepnyRodzajStr alongside;
        ' Towar plus Komplet (9) gives the options Towary and Komplety and the string 1,8.
        If zwrot Then
            If (TwDostepnyRodzaj And 1) = 1 Then
                cmbM_RodzajTw.Dodaj("Towary", 1, False, Nothing, "")
                TwDostepnyRodzajStr += IIf(TwDostepnyRodzajStr.Length > 0, ",", "") & "1"
            End If
            If (TwDostepnyRodzaj And 2) = 2 Then
                cmbM_RodzajTw.Dodaj("Usługi", 2, False, Nothing, "")
                TwDostepnyRodzajStr += IIf(TwDostepnyRodzajStr.Length > 0, ",", "") & "2"
            End If
            If (TwDostepnyRodzaj And 4) = 4 Then
                cmbM_RodzajTw.Dodaj("Opakowania", 4, False, Nothing, "")
                TwDostepnyRodzajStr += IIf(TwDostepnyRodzajStr.Length > 0, ",", "") & "4"
            End If
            If (TwDostepnyRodzaj And 8) = 8 Then
                cmbM_RodzajTw.Dodaj("Komplety", 8, False, Nothing, "")
                TwDostepnyRodzajStr += IIf(TwDostepnyRodzajStr.Length > 0, ",", "") & "8"
            End If
            If (TwDostepnyRodzaj And 16) = 16 Then
                cmbM_RodzajTw.Dodaj("Opłaty", 16, False, Nothing, "")
                TwDostepnyRodzajStr += IIf(TwDostepnyRodzajStr.Length > 0, ",", "") & "16"
            End If
        End If
        If zwrot Then zwrot = cmbM_RodzajTw.WybierzDowolny()
        If zwrot Then cmbM_RodzajTw.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)

        ' Group picker filled from sl_GrupaTw; UstawDGV turns its chosen ids into an IN list on
        ' tw_IdGrupa.
        If zwrot Then zwrot = opc_GrupaTw.Init(lk_Grupa, "Wybierz Grupę towarów", SqlCon, "SELECT grt_id, grt_Nazwa FROM dbo.sl_GrupaTw", True, True,
                                               "dowolna", True, ToolTip1, Nothing, False)
        If zwrot Then zwrot = opc_GrupaTw.ZaznaczID(-1, True)
        If zwrot Then opc_GrupaTw.DodajUruchomienieProceduryPoKliknieciu(AddressOf lk_Odswiez_LinkClicked)

        ' Feature picker filled from sl_CechaTw; UstawDGV filters its chosen ids through
        ' tw_CechaTw.
        If zwrot Then zwrot = opc_CechaTw.Init(lk_Cecha, "Wybierz Cechę towarów", SqlCon, "SELECT ctw_id, ctw_Nazwa FROM dbo.sl_CechaTw", True, True,
                                               "dowolna", False, ToolTip1, Nothing, False)
        If zwrot Then zwrot = opc_CechaTw.ZaznaczID(-1, True)
        If zwrot Then opc_CechaTw.DodajUruchomienieProceduryPoKliknieciu(AddressOf lk_Odswiez_LinkClicked)

        ' Only the filter controls are hidden; the flags are still loaded below.
        If Not FlagaWidoczna Then
            lb_Flaga.Visible = False
            lk_Flaga.Visible = False
        End If
        ' Must follow LoadImagesFlagaStatus, because each flag option takes its icon from
        ' FlagaImage.
        If zwrot Then zwrot = ZaladujFlagi() ' Załadowanie flag
        If Not zwrot Then blad("Bład inicjalizacji komponentów filtrów. Uruchom opcję ponownie", Nothing, Nothing, Nothing)

        ' Base query. Zaznacz starts as bit 0 for the tick column, and Status, Typ, Rodzaj and FLW
        ' are null image placeholders that dgv_dok_CellFormatting fills. ISNULL gives empty text,
        ' group 0 and flg_Numer -1 in place of DBNull.
        sqlTw = "SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, CAST (null as image) as Rodzaj, T.tw_Id, T.tw_symbol as Symbol, T.tw_Rodzaj, T.tw_Zablokowany, " + Environment.NewLine
        sqlTw += " ISNULL (T.tw_Nazwa,'') as Nazwa, ISNULL (T.tw_IdGrupa,0) as tw_IdGrupa, ISNULL (G.grt_Nazwa,'') as Grupa, ISNULL (T.tw_Opis,'') as Opis, " + Environment.NewLine
        sqlTw += "ISNULL (flg_Numer,-1) as flg_Numer , ISNULL (flg_Text,'') as flg_Text, CAST (null as image) as FLW, ISNULL (flw_Komentarz,'') as flg_Komentarz " + Environment.NewLine
        sqlTw += "FROM dbo.tw__Towar T WITH (NOLOCK) LEFT JOIN dbo.pw_Dane P WITH (NOLOCK) ON (P.pwd_IdObiektu=T.tw_id AND P.pwd_TypObiektu=-14) LEFT JOIN dbo.sl_GrupaTW G ON G.grt_Id=T.tw_IdGrupa " + Environment.NewLine
        ' Flag values are joined for flag group 19, the same group that ZaladujFlagi loads.
        sqlTw += "LEFT JOIN fl_Wartosc FW WITH (NOLOCK) ON (T.tw_Id=FW.flw_IdObiektu AND FW.flw_IdGrupyFlag=19) LEFT JOIN fl__Flagi F WITH (NOLOCK) ON FW.flw_IdFlagi=F.flg_Id " + Environment.NewLine

        ' Placeholder rows are joined by UNION ALL after the WHERE clause: (brak) with tw_Id 0 and
        ' tw_Rodzaj -1, dowolny with tw_Id -1 and tw_Rodzaj -2. With them the order uses the alias
        ' Nazwa, because UstawDGV wraps the union in an outer query where the table alias T is not
        ' visible.
        If OpcjaBrak OrElse OpcjaDowolny Then
            If OpcjaBrak Then
                sqlTwUnion += "UNION ALL SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, CAST (null as image) as Rodzaj, CAST (0 as int) as tw_Id, '(brak)' as Symbol,  " + Environment.NewLine
                sqlTwUnion += "CAST (-1 as int) as tw_Rodzaj, CAST (0 as bit) as tw_Zablokowany, '' as Nazwa, CAST (0 as int) as tw_IdGrupa, '' as Grupa, '' as Opis, " + Environment.NewLine
                sqlTwUnion += "CAST (-1 as int) as flg_Numer , '' as flg_Text, CAST (null as image) as FLW, '' as flg_Komentarz " + Environment.NewLine
            End If
            If OpcjaDowolny Then
                ' Apostrophes in OpcjaNazwaDowolny are doubled so the value stays a valid SQL
                ' literal; the default shows as (dowolny).
                sqlTwUnion += "UNION ALL SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, CAST (null as image) as Rodzaj, CAST (-1 as int) as tw_Id, '(" + Replace(OpcjaNazwaDowolny, "'", "''") + ")' as Symbol,  " + Environment.NewLine
                sqlTwUnion += "CAST (-2 as int) as tw_Rodzaj, CAST (0 as bit) as tw_Zablokowany, '' as Nazwa, CAST (0 as int) as tw_IdGrupa, '' as Grupa, '' as Opis, " + Environment.NewLine
                sqlTwUnion += "CAST (-1 as int) as flg_Numer , '' as flg_Text, CAST (null as image) as FLW, '' as flg_Komentarz " + Environment.NewLine
            End If
            sqlTwOrder = "ORDER BY Nazwa"
        Else
            sqlTwOrder = "ORDER BY T.tw_Nazwa"
        End If

        ' Must be set before the first load, because UstawDGV exits while PrgInit is False.
        PrgInit = zwrot

        If zwrot Then lk_Odswiez_LinkClicked(Nothing, Nothing)

        ' Ticks the rows whose tw_id is in the caller's list, taking the first match per id; ids
        ' not on the grid are skipped. UpdateCellValue on column 0 then repaints the tick cells.
        If ZaznaczWybraneTowary IsNot Nothing Then
            For Each element As Integer In ZaznaczWybraneTowary
                For Each Wiersz As DataGridViewRow In dgv_dok.Rows
                    If Not IsDBNull(Wiersz.Cells("tw_id").Value) AndAlso (Wiersz.Cells("tw_id").Value = element) Then
                        Wiersz.Cells("Zaznacz").Value = True
                        Exit For
                    End If
                Next
            Next
            For i As Integer = 0 To dgv_dok.Rows.Count - 1
                dgv_dok.UpdateCellValue(0, i)
            Next
        End If
        ' The saved sort is applied only when the column still exists; an exception from Sort is
        ' swallowed and the query order stays.
        If Not String.IsNullOrEmpty(ListaSortujPo) AndAlso dgv_dok.Columns.Contains(ListaSortujPo) Then
            Try
                dgv_dok.Sort(dgv_dok.Columns(ListaSortujPo), System.ComponentModel.ListSortDirection.Ascending)
            Catch ex As Exception
            End Try
        End If

        InitTwList = zwrot

        LWinForm.Cursor = Cursors.Default
        Application.DoEvents()
    End Function

    ''' <summary>
    ''' Loads the flags of group 19 into DtFlagi and into the flag combo; with BezInit the combo is
    ''' not initialised again. A PoprzedniaFlaga above -2 reselects that flag id and falls back to
    ''' (dowolna) when it is not found; the default -100 always starts on (dowolna).
    ''' </summary>
    Private Function ZaladujFlagi(Optional PoprzedniaFlaga As Integer = -100, Optional BezInit As Boolean = False) As Boolean
        Dim zwrot As Boolean = True
        If zwrot Then zwrot = sql_Select(Form1.Myconn.SqlConn, True, DtFlagi, "SELECT flg_id, flg_IdGrupy, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=19 ORDER BY flg_IdGrupy, flg_Text", "Błąd odczytu flag", Nothing, 1500, Nothing)

        If Not BezInit Then
            If zwrot Then zwrot = cmbM_Flaga.Init(lk_Flaga, True, "(dowolna)", True, "(brak)", False)
        End If
        If zwrot Then
            For Each Row As DataRow In DtFlagi.Rows
                ' The icon is chosen by flg_Numer Mod 100, the same rule the FLW column uses.
                If zwrot Then zwrot = cmbM_Flaga.Dodaj(Row("flg_Text"), Row("flg_id"), False, FlagaImage(Row("flg_Numer") Mod 100), "")
            Next
        End If
        If zwrot AndAlso PoprzedniaFlaga > -2 Then
            zwrot = cmbM_Flaga.WybierzOpcjeID(PoprzedniaFlaga)
            If Not zwrot Then zwrot = cmbM_Flaga.WybierzDowolny()
        Else
            If zwrot Then zwrot = cmbM_Flaga.WybierzDowolny()
        End If
        If zwrot Then cmbM_Flaga.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)

        ZaladujFlagi = zwrot
    End Function

    ''' <summary>
    ''' Enlarges the form to at least 80% of the working area of its screen and centres it there; on
    ''' a 1920 by 1040 area a smaller form becomes 1536 by 832 at (192, 104).
    ''' </summary>
    Private Sub fm_GTDokList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ustawienie wielkośći przy ładowaniu
        Dim ScreenArea As Rectangle = Screen.GetWorkingArea(Me.Location)
        Dim FormMinWidth As Integer = CInt(Int(ScreenArea.Width * 0.8))
        Dim FormMinHeight As Integer = CInt(Int(ScreenArea.Height * 0.8))

        Me.Size = New Size(If(Me.Size.Width < FormMinWidth, FormMinWidth, Me.Size.Width), If(Me.Size.Height < FormMinHeight, FormMinHeight, Me.Size.Height))
        Me.Location = New Point(CInt(Int((ScreenArea.Width - Me.Size.Width) / 2)), CInt(Int((ScreenArea.Height - Me.Size.Height) / 2)))
    End Sub

    Private Sub OdwróćZaznacznieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdwrocZaznacznieToolStripMenuItem.Click
        ' Odwócenie zaznaczenia towarów - uaktualniona także buforowa tablica DtZewTowary
        dgv_dok_UstawAll(True, True)
    End Sub

    ''' <summary>
    ''' Sets or toggles Zaznacz directly in DtTw for the rows passing the current F8 filter; an
    ''' empty filter selects all rows. With Odwroc True, Wartosc is ignored and each row flips, with
    ''' DBNull counting as unticked. Column 0 of every grid row is then refreshed so the ticks
    ''' repaint.
    ''' </summary>
    Private Sub dgv_dok_UstawAll(ByVal Odwroc As Boolean, ByVal Wartosc As Boolean)
        Dim ZewZaznacz As Boolean
        For Each elemnt As DataRow In DtTw.Select(DtTw.DefaultView.RowFilter)
            If Odwroc Then
                If IsDBNull(elemnt("Zaznacz")) Then
                    ZewZaznacz = False
                Else
                    ZewZaznacz = elemnt("Zaznacz")
                End If
                ZewZaznacz = Not ZewZaznacz
            Else
                ZewZaznacz = Wartosc
            End If
            elemnt("Zaznacz") = ZewZaznacz
        Next
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next
    End Sub

    ''' <summary>
    ''' Works like dgv_dok_UstawAll but on the grid's selected rows, writing through the cells; rows
    ''' with a DBNull tw_id are skipped.
    ''' </summary>
    Private Sub dgv_dok_UstawWybrane(ByVal Odwroc As Boolean, ByVal Wartosc As Boolean)
        Dim ZewZaznacz As Boolean
        For Each elemnt As DataGridViewRow In dgv_dok.SelectedRows
            If elemnt.Selected AndAlso Not IsDBNull(elemnt.Cells("tw_id").Value) Then
                If Odwroc Then
                    If IsDBNull(elemnt.Cells("Zaznacz").Value) Then
                        ZewZaznacz = False
                    Else
                        ZewZaznacz = elemnt.Cells("Zaznacz").Value
                    End If
                    ZewZaznacz = Not ZewZaznacz
                Else
                    ZewZaznacz = Wartosc
                End If
                elemnt.Cells("Zaznacz").Value = ZewZaznacz
            End If
        Next
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next
    End Sub

    ''' <summary>
    ''' Loads the button icons and slices the three icon strips into FlagaImage, TwStatusImage and
    ''' TwRodzajImage, with magenta made transparent. A missing resource is reported but the
    ''' function still returns True; only an exception returns False, which stops the rest of
    ''' InitTwList's setup.
    ''' </summary>
    Friend Function LoadImagesFlagaStatus() As Boolean
        ' Załadowanie ikon statusu
        Dim zwrot As Boolean = True
        Try
            Dim TmpBmp As Bitmap
            Dim CloneRect As Rectangle
            Dim i As Integer

            TmpBmp = BitmapFromResource("Check_16x16.png")
            If TmpBmp IsNot Nothing Then bt_Ok.Image = TmpBmp
            TmpBmp = BitmapFromResource("Delete_16x16.png")
            If TmpBmp IsNot Nothing Then bt_Anuluj.Image = TmpBmp

            TmpBmp = BitmapFromResource("flagi.bmp")
            If TmpBmp IsNot Nothing Then
                ' Plik powinien mieć 20*15 pixeli i na pasku 24 ikony
                TmpBmp.MakeTransparent(Drawing.Color.Magenta)
                ' Index 0 is filled as a white 20 by 15 blank for rows without a flag.
                FlagaImage(0) = New Bitmap(20, 15)
                With Graphics.FromImage(FlagaImage(0))
                    .FillRectangle(New SolidBrush(System.Drawing.Color.White), 0, 0, 20, 15)
                    .Dispose()
                End With
                For i = 1 To 100
                    FlagaImage(i) = New Bitmap(20, 15)
                    With Graphics.FromImage(FlagaImage(i))
                        ' Cell i starts at x = i*20, so flag image 5 is cut from (100, 0, 20, 15).
                        CloneRect = New Rectangle(i * 20, 0, 20, 15)
                        .DrawImage(TmpBmp, 0, 0, CloneRect, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków flagi.bmp")
            End If

            TmpBmp = BitmapFromResource("sgt_dokStatus.bmp")
            If TmpBmp IsNot Nothing Then
                ' Plik powinien mieć 1x10 pixeli / 10 ikon
                TmpBmp.MakeTransparent(Drawing.Color.Magenta)
                TwStatusImage(0) = New Bitmap(15, 15)
                With Graphics.FromImage(TwStatusImage(0))
                    .FillRectangle(New SolidBrush(System.Drawing.Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                For i = 0 To TwStatusImage.Length - 1
                    TwStatusImage(i) = New Bitmap(15, 15)
                    With Graphics.FromImage(TwStatusImage(i))
                        ' Cells are 15 pixels wide, so image 2 is cut from x 30.
                        CloneRect = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(TmpBmp, 0, 0, CloneRect, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków sgt_dokStatus.bmp")
            End If

            TmpBmp = BitmapFromResource("sgt_twRodzaj.bmp")
            If TmpBmp IsNot Nothing Then
                ' Plik powinien mieć 1x5 pixeli / 5 ikon
                TmpBmp.MakeTransparent(Drawing.Color.Magenta)
                TwRodzajImage(0) = New Bitmap(15, 15)
                With Graphics.FromImage(TwRodzajImage(0))
                    .FillRectangle(New SolidBrush(System.Drawing.Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                For i = 0 To TwRodzajImage.Length - 1
                    TwRodzajImage(i) = New Bitmap(15, 15)
                    With Graphics.FromImage(TwRodzajImage(i))
                        CloneRect = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(TmpBmp, 0, 0, CloneRect, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków sgt_twRodzaj.bmp")
            End If
        Catch ex As Exception
            blad("Błąd ładowania obrazków statusów/flag", ex)
            zwrot = False
        End Try
        LoadImagesFlagaStatus = zwrot
    End Function

    ''' <summary>
    ''' Looks the file up as an embedded resource named after the assembly, so flagi.bmp is looked
    ''' up as the assembly name followed by .flagi.bmp; a missing or unreadable resource gives
    ''' Nothing.
    ''' </summary>
    Private Function BitmapFromResource(nazwa As String) As Bitmap
        BitmapFromResource = Nothing
        ' wczytanie rysunku z zasobów
        Dim BitmapResource As Bitmap = Nothing
        nazwa = Assembly.GetExecutingAssembly().GetName().Name + "." + nazwa
        Try
            Dim imageStream As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(nazwa)
            If imageStream IsNot Nothing Then
                BitmapResource = Image.FromStream(imageStream)
            End If
        Catch ex As Exception
            BitmapResource = Nothing
        End Try
        BitmapFromResource = BitmapResource
    End Function

    ''' <summary>
    ''' Reloads the grid in stages: it builds the WHERE clause from every filter and remembers the
    ''' current product. It then unbinds and empties DtTw, runs the query and rebinds. Finally it
    ''' lays out the visible columns and restores the F8 filter and the current row.
    ''' </summary>
    Private Sub UstawDGV()

        Dim SQLWhereStr As String
        Dim SZapytanie As String
        Dim FlagaRow As DataRow
        Dim CurId As Integer = -1
        Dim Pozycja As Integer = 0

        ' Ustawienie poprzez nałożenie filtrów SQL
        If Not PrgInit Then Exit Sub

        ' 1=1 lets every following condition start with AND; with TowaryAktywne, blocked products
        ' are always excluded.
        SQLWhereStr = "WHERE 1=1 " & IIf(TwAktywne, " AND T.tw_Zablokowany=0", "")

        ' A chosen kind adds one equality; (dowolny) limits the list to the kinds allowed for it,
        ' e.g. mask 9 adds AND (T.tw_Rodzaj IN (1,8)).
        If Not cmbM_RodzajTw.WybranaOpcjaDowolny Then
            Select Case cmbM_RodzajTw.WybraneId
                Case 1 ' Towary
                    SQLWhereStr += " AND (T.tw_Rodzaj=1)"
                Case 2 ' Usługi
                    SQLWhereStr += " AND (T.tw_Rodzaj=2)"
                Case 4 ' Opakowania
                    SQLWhereStr += " AND (T.tw_Rodzaj=4)"
                Case 8 ' Komplety
                    SQLWhereStr += " AND (T.tw_Rodzaj=8)"
                Case 16 ' Opłaty
                    SQLWhereStr += " AND (T.tw_Rodzaj=16)"
                Case 31 ' wszystkie
                    SQLWhereStr = If(SQLWhereStr, "")
            End Select
        Else
            If TwDostepnyRodzaj > 0 Then SQLWhereStr += " AND (T.tw_Rodzaj IN (" + TwDostepnyRodzajStr + "))"
        End If
        If Not cmbM_TypTw.WybranaOpcjaDowolny Then
            ' Type id 1 keeps active products, and any other id keeps blocked ones.
            SQLWhereStr += " AND T.tw_Zablokowany=" & IIf(cmbM_TypTw.WybraneId = 1, "0", "1")
        End If
        ' The flag filter compares flg_Numer, not flg_id: (brak) matches rows without a flag
        ' through ISNULL to 0, and a chosen flag is first turned into its number from DtFlagi.
        If Not cmbM_Flaga.WybranaOpcjaDowolny Then
            SQLWhereStr += " AND ISNULL (flg_Numer,0)="
            If cmbM_Flaga.WybranaOpcjaBrak Then
                SQLWhereStr += "0"
            Else
                For Each FlagaRow In DtFlagi.Rows
                    If FlagaRow("flg_id") = cmbM_Flaga.WybraneId Then
                        SQLWhereStr += FlagaRow("flg_Numer").ToString
                        Exit For
                    End If
                Next
            End If
        End If
        ' ISNULL maps a missing group to 0, so products without a group match id 0; (dowolna) or
        ' an empty choice adds nothing.
        If opc_GrupaTw.ZaznaczoneID.Length > 0 AndAlso Not opc_GrupaTw.IsDowolneChecked Then
            SQLWhereStr += " AND ISNULL (T.tw_IdGrupa,0) IN (" + opc_GrupaTw.ZaznaczoneIdSQLStr + ")"
        End If
        If opc_CechaTw.ZaznaczoneID.Length > 0 AndAlso Not opc_CechaTw.IsDowolneChecked Then
            ' Keeps products that have any of the chosen features.
            SQLWhereStr += " AND T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" + opc_CechaTw.ZaznaczoneIdSQLStr + "))"
        End If
        If Not String.IsNullOrEmpty(SQLWhereOpt.Trim) Then
            SQLWhereStr += " AND " + SQLWhereOpt
        End If

        ' PrgInit is cleared while DtTw is rebuilt so grid handlers ignore the half-built grid. It
        ' is set back after the columns are laid out, only when the query succeeds. Otherwise it
        ' stays False, and later calls through lk_Odswiez_LinkClicked do nothing.
        PrgInit = False

        If dgv_dok.CurrentCellAddress.X >= 0 Then
            If dgv_dok.CurrentCellAddress.Y >= 0 AndAlso dgv_dok.CurrentRow IsNot Nothing Then
                ' The product id of the current row is kept only when a row is selected, so that
                ' row can be made current again after the reload.
                If dgv_dok.SelectedRows.Count > 0 AndAlso Not IsDBNull(dgv_dok.CurrentRow.Cells("tw_id").Value) Then CurId = dgv_dok.CurrentRow.Cells("tw_id").Value
            End If
        End If
        dgv_dok.DataSource = Nothing
        dgv_dok.Columns.Clear() ' on Mono the image columns added below stay after DataSource = Nothing
        DtTw.DefaultView.RowFilter = "" ' a filter left bound to the columns cleared below fails the load; it is set again below
        DtTw.Clear()
        DtTw.Rows.Clear()
        DtTw.Columns.Clear()
        Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' Without placeholders the query is the base SELECT, the WHERE clause and the order. With
        ' them, the union is wrapped as FM and the order gets a leading key: ORDER BY Nazwa
        ' becomes ORDER BY CASE WHEN tw_Rodzaj<0 THEN tw_Rodzaj ELSE 0 END, Nazwa. Dowolny (-2)
        ' then comes first, then (brak) (-1), then products by name.
        If String.IsNullOrEmpty(sqlTwUnion) Then
            SZapytanie = sqlTw + Environment.NewLine + SQLWhereStr + Environment.NewLine + sqlTwOrder
        Else
            SZapytanie = "SELECT * FROM (" + Environment.NewLine + sqlTw + Environment.NewLine + SQLWhereStr + Environment.NewLine + sqlTwUnion + ") as FM " + Environment.NewLine +
                                             sqlTwOrder.Replace("ORDER BY", "ORDER BY CASE WHEN tw_Rodzaj<0 THEN tw_Rodzaj ELSE 0 END,")
        End If

        ' When the query fails the grid stays unbound and PrgInit stays False.
        If sql_Select(Form1.Myconn.SqlConn, True, DtTw, SZapytanie, "Błąd przygotowania tabeli towarów", Nothing, 1500, Nothing) Then

            dgv_dok.DataSource = DtTw
            ' .NET makes an image column for each Byte() placeholder column (Status, Typ, Rodzaj, FLW); Mono's grid makes none.
            For Each Kolumna As DataColumn In DtTw.Columns
                If dgv_dok.Columns(Kolumna.ColumnName) Is Nothing Then dgv_dok.Columns.Insert(Kolumna.Ordinal, New DataGridViewImageColumn With {.Name = Kolumna.ColumnName, .DataPropertyName = Kolumna.ColumnName})
            Next
            ' The count is shown with digit groups of three separated by spaces.
            lb_IloscTw.Text = "Ilość towarów: " + DtTw.Rows.Count.ToString("### ### ### ### ##0")

            ' Every column is hidden and made read-only first; only the columns configured below
            ' are shown, and only Zaznacz becomes editable.
            For Each Column As DataColumn In DtTw.Columns
                dgv_dok.Columns(Column.ColumnName).Visible = False
                dgv_dok.Columns(Column.ColumnName).ReadOnly = True
            Next
            Application.DoEvents()

            ' Fixed-width columns opt out of Fill. Symbol, Nazwa, Grupa and Opis share the
            ' remaining width by FillWeight 80, 120, 70 and 70, so with Grupa and Opis hidden,
            ' Symbol takes 40% and Nazwa 60%.
            dgv_dok.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            If TwMultiWybor Then
                dgv_dok.Columns("Zaznacz").Visible = True
                dgv_dok.Columns("Zaznacz").HeaderText = "Wybierz"
                dgv_dok.Columns("Zaznacz").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                dgv_dok.Columns("Zaznacz").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dgv_dok.Columns("Zaznacz").Resizable = DataGridViewTriState.NotSet
                dgv_dok.Columns("Zaznacz").Width = 60
                dgv_dok.Columns("Zaznacz").ReadOnly = False
                ' Pozycja gives the shown columns consecutive display positions in the order they
                ' are set up here.
                dgv_dok.Columns("Zaznacz").DisplayIndex = Pozycja : Pozycja += 1
            End If
            If TwStatusWidoczny Then
                dgv_dok.Columns("Status").Visible = True
                dgv_dok.Columns("Status").HeaderText = "S"
                dgv_dok.Columns("Status").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                dgv_dok.Columns("Status").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dgv_dok.Columns("Status").DefaultCellStyle.NullValue = Nothing
                dgv_dok.Columns("Status").Resizable = DataGridViewTriState.NotSet
                dgv_dok.Columns("Status").Width = 30
                dgv_dok.Columns("Status").DisplayIndex = Pozycja : Pozycja += 1
            End If
            If TwTypRodzajWidoczne Then
                dgv_dok.Columns("Rodzaj").Visible = True
                dgv_dok.Columns("Rodzaj").HeaderText = "Rodzaj"
                dgv_dok.Columns("Rodzaj").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                dgv_dok.Columns("Rodzaj").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dgv_dok.Columns("Rodzaj").DefaultCellStyle.NullValue = Nothing
                dgv_dok.Columns("Rodzaj").Resizable = DataGridViewTriState.NotSet
                dgv_dok.Columns("Rodzaj").Width = 40
                dgv_dok.Columns("Rodzaj").DisplayIndex = Pozycja : Pozycja += 1
            End If
            dgv_dok.Columns("Symbol").Visible = True
            dgv_dok.Columns("Symbol").HeaderText = "Symbol"
            dgv_dok.Columns("Symbol").FillWeight = 80
            dgv_dok.Columns("Symbol").DisplayIndex = Pozycja : Pozycja += 1
            dgv_dok.Columns("Nazwa").Visible = True
            dgv_dok.Columns("Nazwa").HeaderText = "Nazwa"
            dgv_dok.Columns("Nazwa").FillWeight = 120
            dgv_dok.Columns("Nazwa").DisplayIndex = Pozycja : Pozycja += 1
            If TwGrupaWidoczna Then
                dgv_dok.Columns("Grupa").Visible = True
                dgv_dok.Columns("Grupa").HeaderText = "Grupa"
                dgv_dok.Columns("Grupa").FillWeight = 70
                dgv_dok.Columns("Grupa").DisplayIndex = Pozycja : Pozycja += 1
            End If
            If TwOpisWidoczny Then
                dgv_dok.Columns("Opis").Visible = True
                dgv_dok.Columns("Opis").HeaderText = "Opis"
                dgv_dok.Columns("Opis").FillWeight = 70
                dgv_dok.Columns("Opis").DisplayIndex = Pozycja : Pozycja += 1
            End If
            If TwFlagiWidoczne Then
                dgv_dok.Columns("FLW").Visible = True
                dgv_dok.Columns("FLW").HeaderText = "FW"
                dgv_dok.Columns("FLW").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                dgv_dok.Columns("FLW").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dgv_dok.Columns("FLW").DefaultCellStyle.NullValue = Nothing
                dgv_dok.Columns("FLW").Resizable = DataGridViewTriState.NotSet
                dgv_dok.Columns("FLW").Width = 30
                ' FLW is placed last, so Pozycja is not advanced.
                dgv_dok.Columns("FLW").DisplayIndex = Pozycja
            End If

            PrgInit = True

            ' The load cleared the DataView filter, so the text of an open F8 panel is applied
            ' again.
            If PanelF8.Visible Then bt_F8_OK_Click(Nothing, Nothing)
            ' Placeholder rows have tw_id 0 or -1, so only a real product is made current again;
            ' if that product dropped out of the filters, the grid keeps its default row.
            If CurId > 0 Then
                For Each Wiersz As DataGridViewRow In dgv_dok.Rows
                    If Wiersz.Cells("tw_id").Value = CurId Then
                        dgv_dok.CurrentCell = Wiersz.Cells("Symbol")
                        Exit For
                    End If
                Next
            End If
            ' Focus returns to the grid so type-ahead and Enter work straight away.
            dgv_dok.Focus()
        End If
        Cursor = Cursors.Default
        Application.DoEvents()
    End Sub

End Class
