' Shows a modal picker over counterparty rows from kh__Kontrahent and returns the chosen ones as
' StrKhResult objects. GTKhListInit builds the form, calls InitKhList, shows it as a dialog and
' copies ZaznaczoneKh only when bt_Ok_Click has set WynikOK. InitKhList opens the connection, sets
' up the filter menus, icons and flag list, and composes the base query plus an optional UNION of
' pseudo rows before the first load. Each filter change, F5 and that first load go through
' lk_Odswiez_LinkClicked to UstawDGV, which rebuilds the WHERE clause, reloads DtKh and lays out
' the columns. PrgInit gates these handlers, so they do nothing before a successful init or during
' a reload.
Imports System.Data.SqlClient

Public Class GT_KhList
#Region " Klasa : Struktura wyniku wyboru "
    ''' <summary>
    ''' One picked row, filled by bt_Ok_Click from either a DtKh row (multi mode) or the selected
    ''' grid row (single mode); the -1 and empty defaults stay only for fields bt_Ok_Click does not
    ''' set.
    ''' </summary>
    Public Class StrKhResult
        ''' <summary>
        ''' The "(brak)" pseudo row yields 0 here and the pseudo row named by OpcjaNazwaDowolny
        ''' yields -1, so -1 is also a real answer, not only the unset default.
        ''' </summary>
        Public KhId As Integer = -1 ' Id
        ''' <summary>
        ''' Set from kh_Typ: 0 gives False, anything else True, so both pseudo rows (kh_Typ -1 and
        ''' -2) come back as True.
        ''' </summary>
        Public KhOsoba As Boolean = False ' 0-firma; 1-osoba
        ''' <summary>
        ''' Copied from kh_Rodzaj, which is 0 to 2 for real rows but -1 for the "(brak)" row and -2
        ''' for the OpcjaNazwaDowolny row.
        ''' </summary>
        Public KhRodzaj As Integer = -1 ' 0-dostawcy/odbiorcy; 1-dostawca; 2-odbiorca
        Public khSymbol As String = ""
        Public khNazwa As String = ""
        Public khNazwaPelna As String = ""
        Public khNIP As String = ""
        ''' <summary>
        ''' The query already turns a missing group into 0 through ISNULL, so a returned row carries
        ''' 0 rather than -1 when it has no group.
        ''' </summary>
        Public khIdGrupy As Integer = -1 ' Id
    End Class
#End Region ' Klasa : Struktura wyniku wyboru

    ' Enumeratory dla Rodzaju kontrahentów
    Enum RodzajKontrahentowEnum
        ''' <summary>
        ''' The three values equal the kh_Rodzaj codes; InitKhList maps them one to one into
        ''' KhDostepnyRodzaj, which limits both the Rodzaj menu and the default WHERE clause.
        ''' </summary>
        OdbirocyDostawcy = 0
        Dostawcy = 1
        Odbiorcy = 2
    End Enum

    ''' <summary>
    ''' Returns an empty list when InitKhList fails, when the user cancels, or when the dialog is
    ''' closed without OK, since WynikOK then stays False. WinForm must not be Nothing: its icon is
    ''' copied and InitKhList changes its cursor.
    ''' </summary>
    Public Shared Function GTKhListInit(ByVal WinForm As Form, ByVal SqlCon As SqlClient.SqlConnection, Optional ByVal RodzajKontrahentow As RodzajKontrahentowEnum = RodzajKontrahentowEnum.OdbirocyDostawcy, _
                                        Optional ByVal KontrahenciAktywni As Boolean = True, Optional ByVal KontrahenciPotencjalni As Boolean = False, Optional ByVal MultiWybor As Boolean = True, Optional ByVal FlagaWidoczna As Boolean = True, _
                                        Optional ByVal UwagiWidoczne As Boolean = True, Optional ByVal TypRodzajWidoczny As Boolean = True, Optional ByVal GrupaWidoczna As Boolean = False, Optional ByVal SQLWhereOptional As String = "", _
                                        Optional ByVal ZaznaczWybranychKh As List(Of Integer) = Nothing, Optional OpcjaDowolny As Boolean = False, Optional ByVal OpcjaNazwaDowolny As String = "dowolny", Optional ByVal OpcjaBrak As Boolean = False) As List(Of StrKhResult)
        ' The form instance is used only once: it is built, initialized, shown, then closed and
        ' disposed inside this call.
        Dim fm As New GT_KhList
        Dim wynik As New List(Of StrKhResult)

        fm.Icon = WinForm.Icon
        ' Must be set before InitKhList, which sets LWinForm.Cursor at its start and end.
        fm.LWinForm = WinForm

        ' Inicjacja klasy wyboru dokumentu
        If fm.InitKhList(SqlCon, RodzajKontrahentow, KontrahenciAktywni, KontrahenciPotencjalni, MultiWybor, FlagaWidoczna, UwagiWidoczne, TypRodzajWidoczny, GrupaWidoczna, SQLWhereOptional, ZaznaczWybranychKh, OpcjaDowolny, OpcjaNazwaDowolny, _
                         OpcjaBrak) = True Then

            ' Blocks until bt_Ok_Click or bt_Anuluj_Click closes the form, or the window is closed
            ' some other way.
            fm.ShowDialog()

            If fm.WynikOK = True Then
                ' Takes the reference to the form's own list; bt_Ok_Click has already filled it
                ' before closing.
                wynik = fm.ZaznaczoneKh
            End If
        End If

        ' Runs whether or not the dialog was shown, so a failed init still releases the form.
        fm.Close()
        fm.Dispose()

        Return wynik

    End Function

    ' -----------------------------------------------------------------Właściwości/Zmienne klasy-----------------------------------------------------------------
    '
    Friend ZaznaczoneKh As New List(Of StrKhResult)
    ''' <summary>
    ''' Only bt_Ok_Click sets this True; the locals named WynikOK in InitKhList, ZaladujFlagi and
    ''' LoadImagesFlagaStatus hide it inside those methods.
    ''' </summary>
    Friend WynikOK As Boolean = False
    ''' <summary>
    ''' Opened by InitKhList; the grid and flag loads go through Form1.Myconn.SqlConn instead, while
    ''' the group and feature option lists are handed the SqlCon argument.
    ''' </summary>
    Private MySqlConn As SqlConnection
    ''' <summary>
    ''' Rebuilt, schema included, on each UstawDGV; its Zaznacz column carries the multi-mode ticks
    ''' and its DefaultView.RowFilter carries the F8 search.
    ''' </summary>
    Private DtKh As New DataTable               ' Tabela odczytu dokumentów
    ''' <summary>
    ''' Flag dictionary; UstawDGV maps the menu's selected flg_id back to flg_Numer by scanning it.
    ''' </summary>
    Private DtFlagi As New DataTable            ' Tabela flag
    '
    ' Pola raportów
    Private ReadOnly cmbM_Flaga As New ComboMenuBox
    ''' <summary>
    ''' Ids 1 to 5 are turned into kh_Rodzaj conditions by UstawDGV; which ids exist depends on
    ''' KhDostepnyRodzaj.
    ''' </summary>
    Private ReadOnly cmbM_RodzajKh As New ComboMenuBox
    ''' <summary>
    ''' Id 1 filters kh_Osoba=0 and any other id kh_Osoba=1.
    ''' </summary>
    Private ReadOnly cmbM_TypKh As New ComboMenuBox
    ''' <summary>
    ''' Id 1 filters kh_Zablokowany=0 and any other id kh_Zablokowany=1.
    ''' </summary>
    Private ReadOnly cmbM_StatusKh As New ComboMenuBox
    ''' <summary>
    ''' Its checked ids become an IN list on ISNULL(K.kh_IdGrupa,0) in UstawDGV.
    ''' </summary>
    Private ReadOnly opc_GrupaKh As New Wybor_Opcji
    ''' <summary>
    ''' Its checked ids become a subquery on dbo.kh_CechaKh in UstawDGV.
    ''' </summary>
    Private ReadOnly opc_CechaKh As New Wybor_Opcji
    '
    ' Kolumny/parametry odczytu
    Private KhUwagiWidoczne As Boolean = False      ' Flaga definiujaca czy pokazywac uwagi kontrahentów
    ''' <summary>
    ''' Derived as the opposite of KontrahenciAktywni, so the status icon column appears only when
    ''' blocked rows can be loaded.
    ''' </summary>
    Private KhStatusWidoczny As Boolean = False     ' Flaga definiujaca czy pokazywac status kontrahentów
    Private KhFlagiWidoczne As Boolean = False      ' Flaga definiujaca czy pokazywac Flagi kontrahentów
    Private KhGrupaWidoczna As Boolean = False      ' Flaga definiujaca czy pokazywac informacje o grupie
    Private KhTypRodzajWidoczne As Boolean = False  ' Flaga definiujaca czy pokazywać kolumny Typ i Rodzaj kontrahenta
    '
    Private KhAktywni As Boolean = False                    ' Definiuje czy wczytywac tylko aktywnych
    Private KhPotencjalni As Boolean = False                ' definiuje czy wczytywac tez potencjalnych
    Private KhMultiWybor As Boolean = False                 ' Definiuje czy jest mozliwosc wyboru wielu kontrahentów
    ''' <summary>
    ''' Besides the Rodzaj menu items, a value above 0 adds a default kh_Rodzaj restriction whenever
    ''' the menu stays on its "(dowolny)" entry.
    ''' </summary>
    Private KhDostepnyRodzaj As Integer = 0                 ' 0 - Dostawcy/Odbiorcy, 1 - Dostawcy, 2-Odbiorcy
    ''' <summary>
    ''' SELECT and joins only, with no WHERE or ORDER BY; built once in InitKhList and completed by
    ''' UstawDGV on each load.
    ''' </summary>
    Private sqlKh As String = ""                            ' SQL tabeli Kontrahentów
    ''' <summary>
    ''' Empty unless OpcjaBrak or OpcjaDowolny is set; UstawDGV uses its emptiness to choose between
    ''' the plain and the wrapped query.
    ''' </summary>
    Private sqlKhUnion As String = ""                       ' SQL Union tabeli Kontrahentów
    ''' <summary>
    ''' Prefix typed for incremental search in the grid; cleared by a mouse click, after 10 seconds
    ''' without keys, by any handled key and by keys ObsluzKlawiszKeyDown does not accept.
    ''' </summary>
    Private SzukajTekst As String = ""                      ' Tekst wyszukiwania
    ''' <summary>
    ''' "ORDER BY Nazwa" when the union is present, since the query is then wrapped in a derived
    ''' table where the A alias is not visible; otherwise "ORDER BY A.adr_Nazwa".
    ''' </summary>
    Private sqlKhOrder As String = ""                       ' Order by znajduje się w wewnątrz procedur użytkowych, gdyż może być dynamicznie zmieniane
    ''' <summary>
    ''' Appended verbatim after " AND " on each load when it is not blank.
    ''' </summary>
    Private SQLWhereOpt As String = ""                  ' Parametry wyszukiwania kontrahentów
    ''' <summary>
    ''' True only after a successful init and outside a reload; UstawDGV drops it while it rebuilds
    ''' the grid so grid events raised meanwhile do nothing.
    ''' </summary>
    Private PrgInit As Boolean = False                  ' Zliczanie inicjalizacji
    ''' <summary>
    ''' When True, WybierzZaznaczoneToolStripMenuItem_Click keeps the OpcjaNazwaDowolny row from
    ''' staying ticked together with other rows.
    ''' </summary>
    Private LBDowolny As Boolean = False                ' Okresla czy pokazuje opcje dowolny
    Private LWinForm As Form
    ''' <summary>
    ''' 101 entries: 0 is a white blank, 1 to 100 are 20x15 tiles cut from flagi.bmp; lookups use
    ''' flg_Numer Mod 100, so number 7 gives tile 7 and number 100 gives the blank.
    ''' </summary>
    Private ReadOnly FlagaImage(100) As Bitmap        ' Rysunki flag
    ''' <summary>
    ''' Indexed by kh_Rodzaj in dgv_dok_CellFormatting; filled from 15-pixel tiles of
    ''' sgt_khRodzaj.bmp.
    ''' </summary>
    Private ReadOnly khRodzajImage(3) As Bitmap    ' Rysunki kontrahetów wg. rodzaju
    ''' <summary>
    ''' Indexed by kh_Typ, 0 or 1, in dgv_dok_CellFormatting.
    ''' </summary>
    Private ReadOnly khTypImage(2) As Bitmap    ' Rysunki kontrahetów wg. typu Osoba/Firma
    ''' <summary>
    ''' dgv_dok_CellFormatting uses entry 2 for blocked rows and entry 0 for the rest.
    ''' </summary>
    Private ReadOnly khStatusImage(10) As Bitmap       ' Rysunki statusów
    ''' <summary>
    ''' Starts far in the past, so the first keystroke is always more than 10 seconds after it and
    ''' begins a fresh search text.
    ''' </summary>
    Private KeyTime As DateTime = New Date(1980, 1, 1)

    '
    ' --------------------------------------------------------------Obsługa formularza/klasy---------------------------------------------------------------------
    '
    ' Inicjacja Klasy
    Public Function InitKhList(ByVal SqlCon As SqlConnection, Optional ByVal RodzajKontrahentow As RodzajKontrahentowEnum = RodzajKontrahentowEnum.OdbirocyDostawcy, Optional ByVal KontrahenciAktywni As Boolean = True, _
                               Optional ByVal KontrahenciPotencjalni As Boolean = False, Optional ByVal MultiWybor As Boolean = True, Optional ByVal FlagaWidoczna As Boolean = True, Optional ByVal UwagiWidoczne As Boolean = True, _
                               Optional ByVal TypRodzajWidoczny As Boolean = True, Optional ByVal GrupaWidoczna As Boolean = False, Optional ByVal SQLWhereOptional As String = "", Optional ByVal ZaznaczWybranychKh As List(Of Integer) = Nothing, _
                               Optional OpcjaDowolny As Boolean = False, Optional ByVal OpcjaNazwaDowolny As String = "dowolny", Optional ByVal OpcjaBrak As Boolean = False) As Boolean
        ' Each later step runs only while this stays True, so the first failure skips the
        ' remaining guarded steps.
        Dim WynikOK As Boolean = True

        MySqlConn = SqlCon

        Try
            ' An already open connection is reused; on failure the error is shown, the guarded
            ' steps are skipped, yet the controls and SQL text below are still built.
            If MySqlConn.State <> ConnectionState.Open Then
                MySqlConn.Open()
            End If
        Catch ex As Exception
            blad("Błąd otwarcia połacznia SQL", ex, Nothing, Nothing)
            WynikOK = False
        End Try

        ' Wait cursor on the calling form; it is reset at the end of this method, and DoEvents
        ' lets the change repaint.
        LWinForm.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        InitializeComponent()
        ' Mono's grid binds anew, rebuilding its columns, when its handle is made: it is made here, before the first load.
        Dim UchwytDgv As IntPtr = dgv_dok.Handle

        ' Stored before any load because UstawDGV and dgv_dok_CellFormatting read these flags when
        ' building and painting columns.
        KhUwagiWidoczne = UwagiWidoczne
        KhStatusWidoczny = Not (KontrahenciAktywni)
        KhGrupaWidoczna = GrupaWidoczna
        KhFlagiWidoczne = FlagaWidoczna
        KhTypRodzajWidoczne = TypRodzajWidoczny
        LBDowolny = OpcjaDowolny
        '
        KhAktywni = KontrahenciAktywni
        KhPotencjalni = KontrahenciPotencjalni
        ' Grid multi-row selection follows MultiWybor, so in single mode SelectedRows holds at
        ' most one row for bt_Ok_Click.
        dgv_dok.MultiSelect = MultiWybor
        Select Case RodzajKontrahentow
            Case RodzajKontrahentowEnum.OdbirocyDostawcy
                KhDostepnyRodzaj = 0
            Case RodzajKontrahentowEnum.Dostawcy
                KhDostepnyRodzaj = 1
            Case RodzajKontrahentowEnum.Odbiorcy
                KhDostepnyRodzaj = 2
        End Select
        '
        KhMultiWybor = MultiWybor
        ' Multi mode exposes the tick link and the context menu; single mode hides both, since
        ' picks then come from the selected row.
        If MultiWybor = True Then
            lk_ZaznaczKh.Visible = True
            dgv_dok.ContextMenuStrip = CMnu_Zaznacz
        Else
            lk_ZaznaczKh.Visible = False
            dgv_dok.ContextMenuStrip = Nothing
        End If

        SQLWhereOpt = SQLWhereOptional

        If WynikOK = True Then
            ' Must run before ZaladujFlagi, which passes FlagaImage entries to the flag menu.
            WynikOK = LoadImagesFlagaStatus()
        End If
        '
        ' Inicjacja Typu kontrahenta
        If WynikOK = True Then
            ' Type menu with a "(dowolny)" entry; the ids 1 and 2 added next are read back by
            ' UstawDGV.
            WynikOK = cmbM_TypKh.Init(lk_typ, True, "(dowolny)", False, "", False)
        End If
        '
        If WynikOK = True Then
            cmbM_TypKh.Dodaj("Firma", 1, False, Nothing, "")
            cmbM_TypKh.Dodaj("Osoba", 2, False, Nothing, "")
        End If
        '
        If WynikOK = True Then
            ' Starts unfiltered.
            WynikOK = cmbM_TypKh.WybierzDowolny()
        End If
        '
        If WynikOK = True Then
            ' Attached after the initial choice; even an earlier trigger would do nothing, as
            ' lk_Odswiez_LinkClicked returns while PrgInit is False.
            cmbM_TypKh.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        End If
        '
        '
        ' Inicjacja statusu
        If WynikOK = True Then
            ' Status menu, same pattern as the type menu; id 1 means not blocked, id 2 blocked.
            WynikOK = cmbM_StatusKh.Init(lk_Aktywny, True, "(dowolny)", False, "", False)
        End If
        '
        If WynikOK = True Then
            cmbM_StatusKh.Dodaj("Aktywny", 1, False, Nothing, "")
            cmbM_StatusKh.Dodaj("Nieaktywny", 2, False, Nothing, "")
        End If
        '
        If WynikOK = True Then
            WynikOK = cmbM_StatusKh.WybierzDowolny()
        End If
        '
        If WynikOK = True Then
            cmbM_StatusKh.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        End If
        '
        ' Inicjacja Rodzaj kontrahenta
        If WynikOK = True Then
            WynikOK = cmbM_RodzajKh.Init(lk_Rodzaj, True, "(dowolny)", False, "", False)
        End If
        '
        If WynikOK = True Then
            ' Id 1 is always offered; 2 and 4 only when suppliers are allowed (0 or 1), 3 and 5
            ' only when customers are (0 or 2). With KhDostepnyRodzaj 2 the menu holds ids 1, 3
            ' and 5.
            cmbM_RodzajKh.Dodaj("Dostawcy/Odbiorcy", 1, False, Nothing, "")
            ' ----
            If KhDostepnyRodzaj = 0 Or KhDostepnyRodzaj = 1 Then
                cmbM_RodzajKh.Dodaj("Wszyscy Dostawcy", 2, False, Nothing, "")
            End If
            ' ----
            If KhDostepnyRodzaj = 0 Or KhDostepnyRodzaj = 2 Then
                cmbM_RodzajKh.Dodaj("Wszyscy Odbiorcy", 3, False, Nothing, "")
            End If
            ' ----
            If KhDostepnyRodzaj = 0 Or KhDostepnyRodzaj = 1 Then
                cmbM_RodzajKh.Dodaj("Tylko Dostawcy", 4, False, Nothing, "")
            End If
            ' ----
            If KhDostepnyRodzaj = 0 Or KhDostepnyRodzaj = 2 Then
                cmbM_RodzajKh.Dodaj("Tylko Odbiorcy", 5, False, Nothing, "")
            End If
        End If
        '
        If WynikOK = True Then
            WynikOK = cmbM_RodzajKh.WybierzDowolny()
        End If
        '
        If WynikOK = True Then
            cmbM_RodzajKh.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        End If
        '
        ' Inicjacja Grupy kontrahentów
        If WynikOK = True Then
            ' Group list read from dbo.sl_GrupaKh through the caller's connection, with a
            ' "dowolna" choice.
            WynikOK = opc_GrupaKh.Init(lk_Grupa, "Wybierz Grupę kontrahenta", SqlCon, "SELECT grk_id, grk_Nazwa FROM dbo.sl_GrupaKh", True, True, "dowolna", True, ToolTip1, Nothing, False)
        End If
        '
        If WynikOK = True Then
            WynikOK = opc_GrupaKh.ZaznaczID(-1, True)
        End If
        '
        If WynikOK = True Then
            opc_GrupaKh.DodajUruchomienieProceduryPoKliknieciu(AddressOf lk_Odswiez_LinkClicked)
        End If
        '
        ' Inicjacja Cechy kontrahentów
        If WynikOK = True Then
            ' Same set-up as the group list, for features read from dbo.sl_CechaKh.
            WynikOK = opc_CechaKh.Init(lk_Cecha, "Wybierz Cechę kontrahenta", SqlCon, "SELECT ckh_id, ckh_Nazwa FROM dbo.sl_CechaKh", True, True, "dowolna", False, ToolTip1, Nothing, False)
        End If
        '
        If WynikOK = True Then
            WynikOK = opc_CechaKh.ZaznaczID(-1, True)
        End If
        '
        If WynikOK = True Then
            opc_CechaKh.DodajUruchomienieProceduryPoKliknieciu(AddressOf lk_Odswiez_LinkClicked)
        End If
        '
        ' Inicjacja flagi
        If FlagaWidoczna = False Then
            lb_Flaga.Visible = False
            lk_Flaga.Visible = False
        End If
        '
        '
        ' Wczytuje flagi
        If WynikOK = True Then
            ' Default arguments: PoprzedniaFlaga -100 is not above -2, so the menu starts on
            ' "(dowolna)", and BezInit False makes it initialize the menu.
            WynikOK = ZaladujFlagi()
        End If

        ' On failure PrgInit stays False below, so no load happens and the dialog opens with an
        ' empty grid.
        If WynikOK = False Then
            blad("Bład inicjalizacji komponentów filtrów. Uruchom opcję ponownie", Nothing, Nothing, Nothing)
        End If

        ' Zaznacz starts as a 0 bit for every row; Status, Typ, Rodzaj and FLW are null image
        ' placeholders that dgv_dok_CellFormatting fills; kh_Osoba is cast to int as kh_Typ so
        ' pseudo rows can use -1 and -2.
        sqlKh = "SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, CAST (null as image) as Rodzaj, K.kh_Id, K.kh_symbol as Symbol, K.kh_Rodzaj, CAST (K.kh_Osoba as int) as kh_Typ, K.kh_Zablokowany, " & _
                System.Environment.NewLine
        sqlKh &= " ISNULL (A.adr_Nazwa,'') as Nazwa, ISNULL (A.adr_NazwaPelna,'') as NazwaP, ISNULL (A.adr_Adres,'') as Adres, ISNULL (A.adr_Miejscowosc,'') as Miasto, ISNULL (A.adr_NIP,'') as NIP, ISNULL (K.kh_IdGrupa,0) as kh_IdGrupa, ISNULL (G.grk_Nazwa,'') as Grupa, ISNULL (K.kh_Uwagi,'') as Uwagi, " & _
                 System.Environment.NewLine
        sqlKh &= "ISNULL (flg_Numer,-1) as flg_Numer , ISNULL (flg_Text,'') as flg_Text, CAST (null as image) as FLW, ISNULL (flw_Komentarz,'') as flg_Komentarz " & _
                 System.Environment.NewLine
        ' LEFT JOINs keep counterparties that lack an address of type 1, group or flag; the ISNULL
        ' calls above turn their text to '' and their flag number to -1.
        sqlKh &= "FROM dbo.kh__Kontrahent K LEFT JOIN dbo.adr__Ewid A ON (K.kh_id=A.adr_IdObiektu AND A.adr_TypAdresu=1) " & _
                 System.Environment.NewLine
        sqlKh &= "LEFT JOIN dbo.pw_Dane P ON (P.pwd_IdObiektu=K.kh_id AND P.pwd_TypObiektu=-12) LEFT JOIN dbo.sl_GrupaKh G ON G.grk_Id=K.kh_IdGrupa " & _
                 System.Environment.NewLine
        ' Flags are taken from flag group 18, the same group ZaladujFlagi loads into the menu.
        sqlKh &= "LEFT JOIN fl_Wartosc FW ON (K.kh_Id=FW.flw_IdObiektu AND FW.flw_IdGrupyFlag=18) LEFT JOIN fl__Flagi F ON FW.flw_IdFlagi=F.flg_Id " & _
                 System.Environment.NewLine
        ' << SQL Główny

        ' >> SQL Union (Dowolny,Brak)
        If OpcjaBrak = True Or OpcjaDowolny = True Then
            If OpcjaBrak = True Then
                ' UNION ALL matches columns by position, so this list must keep the same order and
                ' count as sqlKh; the row has kh_Id 0, kh_Rodzaj -1 and kh_Typ -1.
                sqlKhUnion &= "UNION ALL SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, CAST (null as image) as Rodzaj, CAST (0 as int) as kh_Id, '(brak)' as Symbol, CAST (-1 as int) as kh_Rodzaj, " & _
                              System.Environment.NewLine
                sqlKhUnion &= " CAST (-1 as int) as kh_Typ, CAST (0 as bit) as kh_Zablokowany, '' as Nazwa, '' as NazwaP, '' as Adres, '' as Miasto, '' as NIP, 0 as kh_IdGrupa, '' as Grupa, '' as Uwagi, " & _
                             System.Environment.NewLine
                sqlKhUnion &= "CAST (-1 as int) as flg_Numer , '' as flg_Text, CAST (null as image) as FLW, '' as flg_Komentarz " & _
                             System.Environment.NewLine
            End If
            '
            If OpcjaDowolny = True Then
                ' Quotes in the caller's name are doubled for the literal and the name is put in
                ' parentheses: "dowolny" shows as "(dowolny)"; the row has kh_Id -1 and kh_Rodzaj
                ' -2, which the tick logic tests.
                sqlKhUnion &= "UNION ALL SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, CAST (null as image) as Rodzaj, CAST (-1 as int) as kh_Id, '(" & Replace(OpcjaNazwaDowolny, "'", "''") & ")' as Symbol, CAST (-2 as int) as kh_Rodzaj, " & _
                              System.Environment.NewLine
                sqlKhUnion &= " CAST (-2 as int) as kh_Typ, CAST (0 as bit) as kh_Zablokowany, '' as Nazwa, '' as NazwaP, '' as Adres, '' as Miasto, '' as NIP, 0 as kh_IdGrupa, '' as Grupa, '' as Uwagi, " & _
                             System.Environment.NewLine
                sqlKhUnion &= "CAST (-1 as int) as flg_Numer , '' as flg_Text, CAST (null as image) as FLW, '' as flg_Komentarz " & _
                             System.Environment.NewLine
            End If
            ' UstawDGV later turns this into ORDER BY CASE WHEN kh_Rodzaj<0 THEN kh_Rodzaj ELSE 0
            ' END, Nazwa, so the -2 row comes first, the -1 row second, then real rows by name.
            sqlKhOrder = "ORDER BY Nazwa"
        Else
            sqlKhOrder = "ORDER BY A.adr_Nazwa"
        End If

        ' From here on lk_Odswiez_LinkClicked and the grid handlers act, but only when every step
        ' above succeeded.
        PrgInit = WynikOK

        ' Wypełnianie Dokumentów 
        If WynikOK = True Then
            ' uzupełnienie listy dokumentów
            lk_Odswiez_LinkClicked(Nothing, Nothing)
        End If
        '
        ' Zaznaczenie kontrahentów (zaczytanych z zewnątrz)
        If ZaznaczWybranychKh IsNot Nothing Then
            ' Zaznacza pola w pojedyńczej kolumnie wsadowej
            For Each itemIdKh In ZaznaczWybranychKh
                ' Szukanie Id Kontrahenta w tabeli Kontrahentów
                For Each item As DataGridViewRow In dgv_dok.Rows
                    ' Each passed id ticks at most the first row with that kh_id; ids not present
                    ' in the loaded rows are ignored, and rows with a null kh_id are skipped.
                    If Not IsDBNull(item.Cells("kh_id").Value) Then
                        If item.Cells("kh_id").Value = itemIdKh Then
                            ' Jak znajdzie item - ustawia w kolumnie "zaznacz" na true
                            item.Cells("Zaznacz").Value = True
                            ' Leaves only the row loop; the next passed id is then searched from
                            ' the first row again.
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Repaints grid column 0, where Zaznacz sits as the first query column, so the ticks
            ' set above show at once.
            For i = 0 To dgv_dok.Rows.Count - 1
                dgv_dok.UpdateCellValue(0, i)
            Next
        End If

        '
        InitKhList = WynikOK
        ' Restores the cursor set at the start, also when init failed.
        LWinForm.Cursor = Cursors.Default
        Application.DoEvents()
    End Function
    '
    Private Function ZaladujFlagi(Optional ByVal PoprzedniaFlaga As Integer = -100, Optional ByVal BezInit As Boolean = False) As Boolean
        Dim WynikOK As Boolean = True

        '
        ' Ładowanie słownika flag
        If WynikOK = True Then
            ' Flags of group 18, ordered by text so the menu lists them alphabetically.
            WynikOK = sql_Select(Form1.Myconn.SqlConn, True, DtFlagi, "SELECT flg_id, flg_IdGrupy, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=18 ORDER BY flg_IdGrupy, flg_Text", "Błąd odczytu flag", Nothing, 1500, Nothing)
        End If
        '
        If BezInit = False Then
            If WynikOK = True Then
                ' The menu gets "(dowolna)" and "(brak)" entries; BezInit True skips this and adds
                ' flags to the menu as it already is.
                WynikOK = cmbM_Flaga.Init(lk_Flaga, True, "(dowolna)", True, "(brak)", False)
            End If
        End If
        '
        If WynikOK = True Then
            For Each itemRow As DataRow In DtFlagi.Rows
                If WynikOK = True Then
                    ' Menu id is flg_id and the icon is FlagaImage(flg_Numer Mod 100); a failed
                    ' add stops the remaining ones, as each is guarded by WynikOK.
                    WynikOK = cmbM_Flaga.Dodaj(CStr(itemRow("flg_Text")), CInt(itemRow("flg_id")), False, FlagaImage(CInt(itemRow("flg_Numer") Mod 100)), "")
                End If
            Next
        End If
        '
        If WynikOK = True Then
            ' A value above -2 is a previous choice to restore, falling back to "(dowolna)" when
            ' it cannot be selected; -100, the default, goes straight to "(dowolna)".
            If PoprzedniaFlaga > -2 Then
                WynikOK = cmbM_Flaga.WybierzOpcjeID(PoprzedniaFlaga)
                '
                If WynikOK = False Then
                    WynikOK = cmbM_Flaga.WybierzDowolny()
                End If
            Else
                If WynikOK = True Then
                    WynikOK = cmbM_Flaga.WybierzDowolny()
                End If
            End If
        End If
        '
        If WynikOK = True Then
            cmbM_Flaga.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        End If
        '
        Return WynikOK
    End Function
    '
    Private Sub fm_GTDokList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form grows to at least 80 percent of the working area and is centred; on a 1920x1040
        ' area the minimum is 1536x832 and the position is (192, 104).
        Dim ScreenArea As Rectangle = Screen.GetWorkingArea(Me.Location)
        Dim MinSzer As Integer
        Dim MinWys As Integer

        MinSzer = Int(ScreenArea.Width * 0.8)
        MinWys = Int(ScreenArea.Height * 0.8)
        '
        Me.Size = New Size(If(Me.Size.Width < MinSzer, MinSzer, Me.Size.Width), If(Me.Size.Height < MinWys, MinWys, Me.Size.Height))
        Me.Location = New Point(CInt(Int((ScreenArea.Width - Me.Size.Width) / 2)), CInt(Int((ScreenArea.Height - Me.Size.Height) / 2)))
    End Sub
    '

    '
#Region " Menu --> Do Formularza "
    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Applied once the form is on screen.
        MeTopMost(Me)
    End Sub
#End Region

#Region " Button FromStrip "
    Private Sub bt_Ok_Click(sender As Object, e As EventArgs) Handles bt_Ok.Click
        ' The list is rebuilt from scratch on each press.
        ZaznaczoneKh.Clear()

        If KhMultiWybor Then
            ' Wybór multi-kontraktowników
            dgv_dok.BindingContext(DtKh).EndCurrentEdit() ' Mono's grid leaves its current row in edit, where Select does not see a tick
            ' DataTable.Select ignores DefaultView.RowFilter, so ticked rows hidden by the F8
            ' search are returned too.
            Dim wyniki() As DataRow = DtKh.Select("Zaznacz=1")

            For Each item As DataRow In wyniki
                Dim khResults As New StrKhResult

                khResults.KhId = CInt(item("kh_id"))
                ' IIf yields 0 or 1, which becomes False or True on the Boolean field.
                khResults.KhOsoba = IIf(item("kh_Typ") = 0, 0, 1)
                khResults.KhRodzaj = CInt(item("kh_Rodzaj"))
                khResults.khIdGrupy = IIf(IsDBNull(item("kh_IdGrupa")), 0, item("kh_IdGrupa"))
                khResults.khNazwa = IIf(IsDBNull(item("Nazwa")), "", item("Nazwa"))
                khResults.khNazwaPelna = IIf(IsDBNull(item("NazwaP")), "", item("NazwaP"))
                khResults.khNIP = IIf(IsDBNull(item("NIP")), "", item("NIP"))
                khResults.khSymbol = IIf(IsDBNull(item("Symbol")), "", item("Symbol"))

                ZaznaczoneKh.Add(khResults)
            Next
        Else
            ' Wybór single-kontraktownika
            If dgv_dok.SelectedRows.Count > 0 Then
                If Not IsDBNull(dgv_dok.SelectedRows(0).Cells("kh_id").Value) Then
                    Dim item As DataGridViewRow = dgv_dok.SelectedRows(0)
                    Dim khResults As New StrKhResult

                    khResults.KhId = CInt(item.Cells("kh_id").Value)
                    khResults.KhOsoba = IIf(item.Cells("kh_Typ").Value = 0, 0, 1)
                    khResults.KhRodzaj = CInt(item.Cells("kh_Rodzaj").Value)
                    khResults.khIdGrupy = IIf(IsDBNull(item.Cells("kh_IdGrupa").Value), 0, item.Cells("kh_IdGrupa").Value)
                    khResults.khNazwa = IIf(IsDBNull(item.Cells("Nazwa").Value), "", item.Cells("Nazwa").Value.ToString)
                    khResults.khNazwaPelna = IIf(IsDBNull(item.Cells("NazwaP").Value), "", item.Cells("NazwaP").Value.ToString)
                    khResults.khNIP = IIf(IsDBNull(item.Cells("NIP").Value), "", item.Cells("NIP").Value.ToString)
                    khResults.khSymbol = IIf(IsDBNull(item.Cells("Symbol").Value), "", item.Cells("Symbol").Value.ToString)

                    ZaznaczoneKh.Add(khResults)
                End If
            End If
        End If

        ' Set only after the list is filled; Close then ends ShowDialog in GTKhListInit.
        WynikOK = True
        Me.Close()
    End Sub
    '
    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        ' Clearing here means a cancelled dialog never leaves earlier picks in the list.
        ZaznaczoneKh.Clear()

        WynikOK = False
        Me.Close()
    End Sub
    '
#End Region

#Region " Klawiatura i Scroll Dokumentów "
    '
    Private Sub fm_WyborPozycjiDodanie_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' F8 toggles the search panel; while it is open CancelButton is removed so Escape in tx_F8
        ' closes the panel rather than the dialog, and bt_F8_Zamknij_Click puts it back.
        If e.KeyCode = Keys.F8 Then
            If PanelF8.Visible = True Then
                bt_F8_Zamknij_Click(Nothing, Nothing)
            Else
                PanelF8.Visible = True
                tx_F8.Focus()
                tx_F8.SelectAll()
                CancelButton = Nothing
            End If
        End If
        '
        If e.KeyCode = Keys.F5 Then
            ' Same reload as the Odswiez link, and just as inert while PrgInit is False.
            lk_Odswiez_LinkClicked(Nothing, Nothing)
        End If
        '
    End Sub
    '
    Private Sub lk_Odswiez_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Odswiez.LinkClicked
        ' All filter menus and F5 land here; the gate stops reloads during init and during
        ' UstawDGV itself.
        If PrgInit = True Then
            UstawDGV()
        End If
    End Sub
    '
    Private Sub bt_F8_Czysc_Click(sender As Object, e As EventArgs) Handles bt_F8_Czysc.Click
        ' Clearing the filter shows all loaded rows again; the panel stays open.
        tx_F8.Text = ""
        DtKh.DefaultView.RowFilter = ""
    End Sub
    '
    Private Sub tx_F8_KeyDown(sender As Object, e As KeyEventArgs) Handles tx_F8.KeyDown
        ' Enter applies the search and Escape closes the panel; SuppressKeyPress keeps the key
        ' from going on to the text box.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            bt_F8_OK_Click(Nothing, Nothing)
        End If
        '
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            bt_F8_Zamknij_Click(Nothing, Nothing)
        End If
        '
    End Sub
    Private Sub bt_F8_OK_Click(sender As Object, e As EventArgs) Handles bt_F8_OK.Click
        ' Filters only the grid view of DtKh, matching the trimmed text anywhere in Symbol, Nazwa,
        ' Adres or Miasto; typing kow yields Symbol Like '%kow%' OR Nazwa LIKE '%kow%' and so on.
        ' Ticks on rows it hides are kept and still returned by OK.
        DtKh.DefaultView.RowFilter = "Symbol Like '%" & str2sql(tx_F8.Text.Trim) & _
                                     "%' OR Nazwa LIKE '%" & str2sql(tx_F8.Text.Trim) & _
                                     "%' OR Adres LIKE '%" & str2sql(tx_F8.Text.Trim) & _
                                     "%' OR Miasto LIKE '%" & str2sql(tx_F8.Text.Trim) & "%'"

    End Sub
    '
    Private Sub dgv_dok_DblClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseDoubleClick
        ' RowIndex and ColumnIndex of -1 mean a header was hit; multi mode toggles the ticks of
        ' the selected rows, single mode confirms at once.
        If PrgInit And e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            If Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Symbol").Value) Then
                If KhMultiWybor Then
                    WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
                Else
                    bt_Ok_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub
    '
    Private Sub dgv_dok_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseClick
        ' Only clicks in grid column 0, the Zaznacz checkbox column, toggle ticks, and only in
        ' multi mode.
        If KhMultiWybor Then
            If PrgInit And e.RowIndex >= 0 And e.ColumnIndex = 0 Then
                If Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Symbol").Value) Then
                    WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub
    Private Sub dgv_dok_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles dgv_dok.MouseClick
        ' Any mouse click on the grid abandons the typed search prefix.
        lb_Tekst.Text = ""
        lb_Tekst.Visible = False
        SzukajTekst = ""
    End Sub
    '
    Public Shared Function GetAsciiCharacter(ByVal uVirtKey As Integer) As Char
        ' The full 256-byte key state lets ToAscii apply Shift and Caps Lock; a return of 1 means
        ' one character was produced, any other result gives vbNullChar.
        Dim lpKeyState(255) As Byte
        Dim vRetVal As Integer

        '
        ' get the current states of the SHIFT, CTRL, and ALT keys
        GetKeyboardState(lpKeyState)
        Dim lpChar(1) As Byte
        ' pass the virtual key and keyboard state to ToAscii()
        vRetVal = ToAscii(uVirtKey, 0, lpKeyState, lpChar, 0)
        ' if the virtual key code could be translated, return it
        If vRetVal = 1 Then
            Return Convert.ToChar(lpChar(0))
        End If
        '
        ' this virtual key code could not be translated
        Return vbNullChar
    End Function
    '
    <System.Runtime.InteropServices.DllImport("USER32.DLL", EntryPoint:="ToAscii", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function ToAscii(ByVal uVirtKey As Integer, ByVal uScanCode As Integer, ByVal lpbKeyState() As Byte, ByVal lpChar() As Byte, ByVal uFlags As Integer) As Integer
    End Function
    '
    <System.Runtime.InteropServices.DllImport("USER32.DLL", EntryPoint:="GetKeyboardState", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetKeyboardState(ByVal pbKeyState() As Byte) As Integer
    End Function
    '
    ' --------------------------------------------------------Siembowa obsługa klawiszy litera----------------------------------------------------------
    Public Shared Sub ObsluzKlawiszKeyDown(ByRef e As KeyEventArgs, ByRef SzukajTekst As String)
        ' Accepts letters, digits, space, backspace, the OEM punctuation ranges and the bare Shift
        ' and Alt keys; any other key, such as an arrow, clears the search text instead.
        If (e.KeyCode >= Keys.A And e.KeyCode <= Keys.Z) Or (e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9) Or e.KeyCode = Keys.Space Or e.KeyCode = Keys.Back Or (e.KeyCode >= Keys.OemSemicolon And e.KeyCode <= Keys.Oemtilde) _
           Or e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.Menu Or (e.KeyCode >= Keys.OemOpenBrackets AndAlso e.KeyCode <= Keys.Oemquotes) Then
            ' Jak naciśnięto dowolny znak to traktuje jako szukanie
            Select Case e.KeyCode
                Case Keys.Back
                    ' Backspace drops the last character and leaves an empty text empty.
                    If SzukajTekst.Length > 0 Then
                        SzukajTekst = Microsoft.VisualBasic.Left(SzukajTekst, SzukajTekst.Length - 1)
                    End If
                    '
                Case Keys.A
                    ' Alt with A, C, E, L, N, O, S, Z or X appends the Polish letter, so Alt+S
                    ' gives "Ś" and Alt+X gives "Ź"; without Alt the plain capital is appended.
                    If e.Alt Then
                        SzukajTekst &= "Ą"
                    Else
                        SzukajTekst &= "A"
                    End If
                    '
                Case Keys.C
                    If e.Alt Then
                        SzukajTekst &= "Ć"
                    Else
                        SzukajTekst &= "C"
                    End If
                    '
                Case Keys.E
                    If e.Alt Then
                        SzukajTekst &= "Ę"
                    Else
                        SzukajTekst &= "E"
                    End If
                    '
                Case Keys.L
                    If e.Alt Then
                        SzukajTekst &= "Ł"
                    Else
                        SzukajTekst &= "L"
                    End If
                    '
                Case Keys.N
                    If e.Alt Then
                        SzukajTekst &= "Ń"
                    Else
                        SzukajTekst &= "N"
                    End If
                    '
                Case Keys.O
                    If e.Alt Then
                        SzukajTekst &= "Ó"
                    Else
                        SzukajTekst &= "O"
                    End If
                    '
                Case Keys.S
                    If e.Alt Then
                        SzukajTekst &= "Ś"
                    Else
                        SzukajTekst &= "S"
                    End If
                    '
                Case Keys.Z
                    If e.Alt Then
                        SzukajTekst &= "Ż"
                    Else
                        SzukajTekst &= "Z"
                    End If
                    '
                Case Keys.X
                    If e.Alt Then
                        SzukajTekst &= "Ź"
                    Else
                        SzukajTekst &= "X"
                    End If
                    '
                Case Keys.ShiftKey
                ' Shift or Alt pressed alone adds nothing but counts as handled, so the text
                ' survives while a modifier is held before a letter.
                Case Keys.Menu
                Case Else
                    ' Remaining accepted keys are translated with the current key state and
                    ' upper-cased, so Shift+5 yields whatever character that layout puts on it.
                    SzukajTekst &= GetAsciiCharacter(e.KeyCode).ToString.ToUpper
            End Select
            '
            e.Handled = True
        Else
            ' Leaves e.Handled untouched, so the grid still processes the key normally.
            SzukajTekst = ""
        End If
    End Sub
    '
    Private Sub dgv_dok_KeyDown(sender As Object, e As KeyEventArgs) Handles dgv_dok.KeyDown
        Dim SzukajKolumna As String = ""
        Dim Obsluzony As Boolean = False

        If PrgInit Then

            If KhMultiWybor Then
                ' Space toggles ticks only while no search text is pending; after typing "AB" a
                ' Space extends the search to "AB " instead.
                If e.KeyCode = Keys.Space AndAlso String.IsNullOrEmpty(SzukajTekst) Then
                    WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
                    Obsluzony = True
                End If
            Else
                ' In single mode Enter confirms the current selection.
                If e.KeyCode = Keys.Enter Then
                    bt_Ok_Click(Nothing, Nothing)
                    Obsluzony = True
                End If
            End If
            '
            If e.KeyCode = Keys.Home Then
                If dgv_dok.Rows.Count > 0 Then
                    dgv_dok.CurrentCell = dgv_dok.Rows(0).Cells("Symbol")
                    Obsluzony = True
                End If
            End If
            '
            If e.KeyCode = Keys.End Then
                If dgv_dok.Rows.Count > 0 Then
                    dgv_dok.CurrentCell = dgv_dok.Rows(dgv_dok.Rows.Count - 1).Cells("Symbol")
                    Obsluzony = True
                End If
            End If
            '
            ' Jak coś zostało akceptowalne to zakończ procedure
            If Obsluzony Then
                ' Navigation and selection keys end any search in progress and restart the idle
                ' timer.
                e.Handled = True

                SzukajTekst = ""
                KeyTime = Date.Now

                Exit Sub
            End If
            '
            If (Date.Now - KeyTime).TotalSeconds > 10 Then SzukajTekst = ""
            ObsluzKlawiszKeyDown(e, SzukajTekst)
            KeyTime = Date.Now
            '
            If String.IsNullOrEmpty(SzukajTekst) = True Then
                lb_Tekst.Text = ""
                lb_Tekst.Visible = False
                Exit Sub
            End If
            '
            If dgv_dok.SortedColumn IsNot Nothing Then
                SzukajKolumna = dgv_dok.SortedColumn.Name
                '
                If SzukajKolumna.ToUpper = "NAZWA" Or SzukajKolumna.ToUpper = "ADRES" Or SzukajKolumna.ToUpper = "MIASTO" Or SzukajKolumna.ToUpper = "NIP" Or SzukajKolumna.ToUpper = "SYMBOL" Then
                Else
                    SzukajKolumna = ""
                End If
            Else
                SzukajKolumna = "Symbol"
            End If
            '
            If Not String.IsNullOrEmpty(SzukajKolumna) Then
                lb_Tekst.Text = "Szukaj (" & SzukajKolumna & "): " & SzukajTekst
                lb_Tekst.Visible = True
                ' Upper-cased after display so the comparison below is case-insensitive against
                ' upper-cased cell text.
                SzukajTekst = SzukajTekst.ToUpper
            Else
                lb_Tekst.Text = ""
                lb_Tekst.Visible = False
                Exit Sub
            End If
            '
            '
            For i As Integer = 0 To dgv_dok.Rows.Count - 1
                If Microsoft.VisualBasic.Left(dgv_dok.Rows(i).Cells(SzukajKolumna).Value.ToString.ToUpper, SzukajTekst.Length) = SzukajTekst Then
                    dgv_dok.CurrentCell = dgv_dok.Rows(i).Cells(SzukajKolumna)
                    Exit For
                End If
            Next
            '
        End If
        '
    End Sub
    '
    Private Sub bt_F8_Zamknij_Click(sender As Object, e As EventArgs) Handles bt_F8_Zamknij.Click
        '
        DtKh.DefaultView.RowFilter = ""
        ' Hiding the panel also drops the filter above, so all loaded rows return and focus goes
        ' back to the grid.
        PanelF8.Visible = False
        dgv_dok.Focus()
        '
        CancelButton = bt_Anuluj
    End Sub
    '
#End Region  ' Klawiatura i Scroll Dokumentów

    Private Sub lk_Zaznacz_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczKh.LinkClicked
        ' The menu opens right under the link; sender must be a LinkLabel, as only lk_ZaznaczKh
        ' raises this.
        Dim LK As LinkLabel = CType(sender, LinkLabel)
        ' Show menu just below button
        CMnu_Zaznacz.Show(LK, 0, LK.Height)
    End Sub

    Private Sub ZaznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZaznaczWszystkieToolStripMenuItem.Click
        ' Ticks every row that passes the current F8 filter, pseudo rows included, without the
        ' dowolny check in WybierzZaznaczoneToolStripMenuItem_Click.
        dgv_dok_UstawAll(False, True)
    End Sub
    '
    Private Sub OdznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdznaczWszystkieToolStripMenuItem.Click
        ' Unticks every row that passes the current F8 filter.
        dgv_dok_UstawAll(False, False)
    End Sub
    '
    Private Sub OdwróćZaznacznieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdwrocZaznacznieToolStripMenuItem.Click
        ' Inverts the tick of every row that passes the current F8 filter.
        dgv_dok_UstawAll(True, True)
    End Sub
    '
    Private Sub WybierzZaznaczoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WybierzZaznaczoneToolStripMenuItem.Click
        ' With a dowolny row present, picking that row alone clears all ticks and then toggles it,
        ' so it ends up the only ticked row; any other pick toggles the selected rows and then
        ' drops the dowolny tick if a different row is ticked.
        If LBDowolny Then
            If dgv_dok.SelectedRows.Count = 1 Then
                ' -2 marks the row built from OpcjaNazwaDowolny; the "(brak)" row has -1 and is
                ' treated like a real counterparty.
                If dgv_dok.SelectedRows(0).Cells("kh_rodzaj").Value = -2 Then
                    dgv_dok_UstawAll(False, False)
                    dgv_dok_UstawWybrane(True, True)
                Else
                    dgv_dok_UstawWybrane(True, True)
                    OdznaczDowolny()
                End If
            Else
                dgv_dok_UstawWybrane(True, True)
                OdznaczDowolny()
            End If
        Else
            dgv_dok_UstawWybrane(True, True)
        End If
    End Sub
    '
    Private Sub OdznaczDowolny()
        ' Scans every DtKh row, ignoring the F8 filter; the dowolny tick is cleared only when some
        ' other row, "(brak)" included, is ticked as well.
        Dim Dowolny As Boolean = False
        Dim KhFizyczny As Boolean = False

        If LBDowolny Then
            For i As Integer = 0 To DtKh.Rows.Count - 1
                If CBool(DtKh.Rows(i)("Zaznacz")) AndAlso DtKh.Rows(i)("kh_rodzaj") > -2 Then
                    KhFizyczny = True
                End If
                '
                If (DtKh.Rows(i)("kh_rodzaj") = -2) AndAlso CBool(DtKh.Rows(i)("Zaznacz")) Then
                    Dowolny = True
                End If
            Next
            '
            If Dowolny Then  ' Jak jest co najmniej jeden kontrahent zaznaczony kasuje dowolny
                If KhFizyczny Then
                    For i As Integer = 0 To DtKh.Rows.Count - 1
                        If DtKh.Rows(i)("kh_rodzaj") = -2 Then
                            DtKh.Rows(i)("Zaznacz") = False
                            ' The union adds only one row with kh_rodzaj -2, so the scan can stop
                            ' at the first.
                            Exit Sub
                        End If
                    Next
                End If
            End If
            '
        End If
    End Sub
    '
    ' -------------------------------------------------------Obsługa Grida/Ustawiania zaznaczeń
    '
    '
    Private Sub dgv_dok_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting
        ' Placeholder image columns get their picture here on each paint; DtKh itself keeps nulls
        ' in them.
        Dim T As String = ""
        Dim ImageP As Integer
        '
        ' Jeżeli widocznaKolumna kol Flagi
        If e.ColumnIndex = dgv_dok.Columns("FLW").Index Then
            Dim rkh As DataGridViewRow = dgv_dok.Rows(e.RowIndex)
            e.Value = FlagaImage(0) ' blank: .NET paints a null image cell empty, Mono's grid cannot paint it
            '
            If Not IsDBNull(rkh.Cells("flg_Numer").Value) AndAlso rkh.Cells("flg_Numer").Value > 0 Then
                e.Value = FlagaImage(dgv_dok.Rows(e.RowIndex).Cells("flg_Numer").Value Mod 100)
                '
                T = rkh.Cells("flg_Text").Value.ToString.Trim
                '
                If Not IsDBNull(rkh.Cells("flg_Komentarz").Value) AndAlso Not String.IsNullOrEmpty(rkh.Cells("flg_Komentarz").Value) Then
                    T = rkh.Cells("flg_Komentarz").Value.ToString.Trim
                End If
            End If
            rkh.Cells(e.ColumnIndex).ToolTipText = T
        End If
        '
        ' Jeżeli widocznaKolumna kol Statusu
        If KhStatusWidoczny AndAlso e.ColumnIndex = dgv_dok.Columns("Status").Index Then
            Dim rkh As DataGridViewRow = dgv_dok.Rows(e.RowIndex)
            '
            If Not IsDBNull(rkh.Cells("kh_Zablokowany").Value) AndAlso CBool(rkh.Cells("kh_Zablokowany").Value) Then
                T = "Zablokowany"
                ImageP = 2
            Else
                T = ""
                ImageP = 0
            End If
            '
            e.Value = khStatusImage(ImageP)
            dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = T
        End If
        '
        ' Jeżeli widocznaKolumna kol Typu
        If KhTypRodzajWidoczne AndAlso e.ColumnIndex = dgv_dok.Columns("Typ").Index Then
            Dim rkh As DataGridViewRow = dgv_dok.Rows(e.RowIndex)
            '
            T = ""
            ImageP = 0
            '
            ' kh_Typ: 0 - Firma, 1-Osoba
            If Not IsDBNull(rkh.Cells("kh_Typ").Value) AndAlso rkh.Cells("kh_Typ").Value >= 0 AndAlso rkh.Cells("kh_Typ").Value < 2 Then
                ImageP = CInt(rkh.Cells("kh_Typ").Value)
            End If
            '
            e.Value = khTypImage(ImageP)
            dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = T
        End If
        '
        ' Jeżeli widocznaKolumna kol Rodzaju
        If KhTypRodzajWidoczne AndAlso e.ColumnIndex = dgv_dok.Columns("Rodzaj").Index Then
            Dim rkh As DataGridViewRow = dgv_dok.Rows(e.RowIndex)
            '
            ImageP = 0
            '
            ' kh_Rodzaj: 0 - Dostawcy/Odbiorcy, 1 - Dostawcy, 2 - Odbiorcy
            If Not IsDBNull(rkh.Cells("kh_Rodzaj").Value) AndAlso rkh.Cells("kh_Rodzaj").Value >= 0 AndAlso rkh.Cells("kh_Typ").Value < 3 Then
                ImageP = CInt(rkh.Cells("kh_Rodzaj").Value)
                '
                Select Case ImageP
                    Case 0
                        T = "Rodzaj: Dostawcy/Odbiorcy"
                    Case 1
                        T = "Rodzaj: Dostawcy"
                    Case 2
                        T = "Rodzaj: Odbiorcy"
                End Select
                '
            End If
            '
            e.Value = khRodzajImage(ImageP)
            dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = T
        End If
    End Sub
    '
    Private Sub UstawDGV()
        '
        Dim SQLWhere As String = ""
        Dim SQLExec As String = ""
        ' -1 means no row to restore after the reload; only ids above 0 are restored, so pseudo
        ' rows never are.
        Dim AktyWid As Integer = -1

        If PrgInit Then
            ' Rows with kh_Jednorazowy set are always left out; with KhAktywni True and
            ' KhPotencjalni False this yields WHERE K.kh_Jednorazowy=0 AND K.kh_Zablokowany=0 AND
            ' K.kh_Potencjalny=0.
            SQLWhere = "WHERE K.kh_Jednorazowy=0 " & IIf(KhAktywni = True, " AND K.kh_Zablokowany=0", "") & IIf(KhPotencjalni = True, "", " AND K.kh_Potencjalny=0")
            '
            ' Rodzaj
            If cmbM_RodzajKh.WybranaOpcjaDowolny = False Then
                Select Case cmbM_RodzajKh.WybraneId
                    Case 1 ' Dostawcy/Odbiorcy
                        SQLWhere &= " AND (K.kh_Rodzaj=0)"
                    Case 2 ' Wszyscy Dostawcy
                        SQLWhere &= " AND (K.kh_Rodzaj=0 OR K.kh_Rodzaj=1)"
                    Case 3 ' Wszyscy Odbiorcy
                        SQLWhere &= " AND (K.kh_Rodzaj=0 OR K.kh_Rodzaj=2)"
                    Case 4 ' Tylko Dostawcy
                        SQLWhere &= " AND (K.kh_Rodzaj=1)"
                    Case 5 ' Tylko Odbiorcy
                        SQLWhere &= " AND (K.kh_Rodzaj=2)"
                End Select
                '
            Else
                ' With the menu on "(dowolny)" the caller's limit still applies: KhDostepnyRodzaj
                ' 1 adds (K.kh_Rodzaj=0 OR K.kh_Rodzaj=1).
                If KhDostepnyRodzaj > 0 Then
                    SQLWhere &= " AND (K.kh_Rodzaj=0 OR K.kh_Rodzaj=" & KhDostepnyRodzaj.ToString & ")"
                End If
            End If
            '
            ' Typ
            If cmbM_TypKh.WybranaOpcjaDowolny = False Then
                SQLWhere &= " AND K.kh_Osoba=" & IIf(cmbM_TypKh.WybraneId = 1, "0", "1")
            End If
            '
            ' Status
            If cmbM_StatusKh.WybranaOpcjaDowolny = False Then
                ' Combines with the KhAktywni condition above, so choosing "Nieaktywny" while only
                ' active rows are loaded asks for kh_Zablokowany=0 and =1 together and returns no
                ' counterparties.
                SQLWhere &= " AND K.kh_Zablokowany=" & IIf(cmbM_StatusKh.WybraneId = 1, "0", "1")
            End If
            '
            ' Flaga
            If cmbM_Flaga.WybranaOpcjaDowolny = False Then
                ' "(brak)" asks for rows without a flag, since ISNULL turns a missing number into
                ' 0; otherwise the selected flg_id is mapped back to its flg_Numer through
                ' DtFlagi.
                SQLWhere &= " AND ISNULL (flg_Numer,0)="
                If cmbM_Flaga.WybranaOpcjaBrak Then
                    SQLWhere &= "0"
                Else
                    For Each row As DataRow In DtFlagi.Rows
                        If row("flg_id") = cmbM_Flaga.WybraneId Then
                            SQLWhere &= row("flg_Numer").ToString
                            Exit For
                        End If
                    Next
                End If
            End If

            'Grupa Kh
            If opc_GrupaKh.ZaznaczoneID.Length > 0 AndAlso opc_GrupaKh.IsDowolneChecked = False Then
                ' ISNULL maps counterparties without a group to 0, so 0 in the checked ids selects
                ' them.
                SQLWhere &= " AND ISNULL (K.kh_IdGrupa,0) IN (" & opc_GrupaKh.ZaznaczoneIdSQLStr & ")"
                '
            End If
            '
            ' Cechy Kh
            If opc_CechaKh.ZaznaczoneID.Length > 0 AndAlso opc_CechaKh.IsDowolneChecked = False Then
                SQLWhere &= " AND K.kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & opc_CechaKh.ZaznaczoneIdSQLStr & "))"
            End If
            '
            ' SQL options
            If Not String.IsNullOrEmpty(SQLWhereOpt.Trim) Then
                SQLWhere &= " AND " & SQLWhereOpt
            End If
            '
            PrgInit = False '' Blokuje w czasie wczytywania inicjuji grida
            '
            ' Zapamiętuje dokument przed zmianą zawiercia
            If dgv_dok.CurrentCellAddress.X >= 0 Then
                If dgv_dok.CurrentCellAddress.Y >= 0 AndAlso dgv_dok.CurrentRow IsNot Nothing Then
                    If dgv_dok.SelectedRows.Count > 0 AndAlso Not IsDBNull(dgv_dok.CurrentRow.Cells("kh_id").Value) Then
                        AktyWid = CInt(dgv_dok.CurrentRow.Cells("kh_id").Value)
                    End If
                End If
            End If
            '
            dgv_dok.DataSource = Nothing
            dgv_dok.Columns.Clear() ' on Mono the image columns added below stay after DataSource = Nothing
            DtKh.DefaultView.RowFilter = "" ' a filter left bound to the columns cleared below fails the load; it is set again below
            DtKh.Clear()
            DtKh.Rows.Clear()
            DtKh.Columns.Clear()
            '
            Cursor = Cursors.WaitCursor
            '
            Application.DoEvents()

            ' Without pseudo rows the query runs as built; with them it is wrapped as derived
            ' table FM and the order gains the CASE prefix that puts kh_Rodzaj -2 and -1 first.
            If String.IsNullOrEmpty(sqlKhUnion) Then
                SQLExec = sqlKh & Environment.NewLine & SQLWhere & Environment.NewLine & sqlKhOrder
            Else
                SQLExec = "SELECT * FROM (" & Environment.NewLine & sqlKh & Environment.NewLine & SQLWhere & Environment.NewLine & sqlKhUnion & ") as FM " & Environment.NewLine & sqlKhOrder.Replace("ORDER BY", "ORDER BY CASE WHEN kh_Rodzaj<0 THEN kh_Rodzaj ELSE 0 END,")
            End If

            ' Wypełnianie danymi
            If sql_Select(Form1.Myconn.SqlConn, True, DtKh, SQLExec, "Błąd przygotowania tabeli kontrahentów", Nothing, 1500, Nothing) Then
                ' Buduje właściwości GRID
                dgv_dok.DataSource = DtKh   'Ilosc dokumentów
                ' .NET makes an image column for each Byte() placeholder column (Status, Typ, Rodzaj, FLW); Mono's grid makes none.
                For Each Kolumna As DataColumn In DtKh.Columns
                    ' Each missing placeholder column is inserted at its DataColumn ordinal as an
                    ' image column, which keeps Zaznacz at grid index 0.
                    If dgv_dok.Columns(Kolumna.ColumnName) Is Nothing Then dgv_dok.Columns.Insert(Kolumna.Ordinal, New DataGridViewImageColumn With {.Name = Kolumna.ColumnName, .DataPropertyName = Kolumna.ColumnName})
                Next
                ' Counts every loaded row, pseudo rows included, and ignores the F8 filter.
                lb_IloscKh.Text = "Ilość kontrahentów: " & DtKh.Rows.Count.ToString("### ### ### ### ##0")
                '
                '
                For Each tmpColumn As DataColumn In DtKh.Columns
                    ' Every column starts hidden and read-only; the blocks below show the wanted
                    ' ones, with i giving each its display position.
                    dgv_dok.Columns(tmpColumn.ColumnName).Visible = False
                    dgv_dok.Columns(tmpColumn.ColumnName).ReadOnly = True
                Next
                '
                Application.DoEvents()
                ' Fixed icon and tick columns use AutoSizeMode None with a pixel width; text
                ' columns share the rest by FillWeight, so with the five always shown (weights
                ' total 530) Adres gets 150/530, about 28 percent.
                dgv_dok.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                '
                Dim i As Integer = 0
                '
                ' Kolumny kontrahentów
                If KhMultiWybor Then
                    dgv_dok.Columns("Zaznacz").Visible = True
                    dgv_dok.Columns("Zaznacz").HeaderText = "Wybierz"
                    dgv_dok.Columns("Zaznacz").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dgv_dok.Columns("Zaznacz").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    dgv_dok.Columns("Zaznacz").Resizable = DataGridViewTriState.NotSet
                    dgv_dok.Columns("Zaznacz").Width = 60
                    ' The only editable column, so ticks can be set in the grid itself.
                    dgv_dok.Columns("Zaznacz").ReadOnly = False
                    dgv_dok.Columns("Zaznacz").DisplayIndex = i
                    i += 1
                End If
                '
                ' Status kontrahenta
                If KhStatusWidoczny Then
                    dgv_dok.Columns("Status").Visible = True
                    dgv_dok.Columns("Status").HeaderText = "S"
                    dgv_dok.Columns("Status").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dgv_dok.Columns("Status").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    dgv_dok.Columns("Status").DefaultCellStyle.NullValue = Nothing
                    dgv_dok.Columns("Status").Resizable = DataGridViewTriState.NotSet
                    dgv_dok.Columns("Status").Width = 30
                    dgv_dok.Columns("Status").DisplayIndex = i
                    i += 1
                End If
                ' Typ kontrahenta
                If KhTypRodzajWidoczne Then
                    dgv_dok.Columns("Typ").Visible = True
                    dgv_dok.Columns("Typ").HeaderText = "Typ"
                    dgv_dok.Columns("Typ").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dgv_dok.Columns("Typ").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    dgv_dok.Columns("Typ").DefaultCellStyle.NullValue = Nothing
                    dgv_dok.Columns("Typ").Resizable = DataGridViewTriState.NotSet
                    dgv_dok.Columns("Typ").Width = 30
                    dgv_dok.Columns("Typ").DisplayIndex = i
                    i += 1
                End If
                '
                ' Rodzaj kontrahenta
                If KhTypRodzajWidoczne Then
                    dgv_dok.Columns("Rodzaj").Visible = True
                    dgv_dok.Columns("Rodzaj").HeaderText = "Rodzaj"
                    dgv_dok.Columns("Rodzaj").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dgv_dok.Columns("Rodzaj").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    dgv_dok.Columns("Rodzaj").DefaultCellStyle.NullValue = Nothing
                    dgv_dok.Columns("Rodzaj").Resizable = DataGridViewTriState.NotSet
                    dgv_dok.Columns("Rodzaj").Width = 40
                    dgv_dok.Columns("Rodzaj").DisplayIndex = i
                    i += 1
                End If
                ' Symbol kontrahenta
                dgv_dok.Columns("Symbol").Visible = True
                dgv_dok.Columns("Symbol").HeaderText = "Symbol"
                dgv_dok.Columns("Symbol").FillWeight = 80
                dgv_dok.Columns("Symbol").DisplayIndex = i
                i += 1
                '
                ' Nazwa firmy
                dgv_dok.Columns("Nazwa").Visible = True
                dgv_dok.Columns("Nazwa").HeaderText = "Nazwa"
                dgv_dok.Columns("Nazwa").FillWeight = 120
                dgv_dok.Columns("Nazwa").DisplayIndex = i
                i += 1
                '
                ' Adres
                dgv_dok.Columns("Adres").Visible = True
                dgv_dok.Columns("Adres").HeaderText = "Adres"
                dgv_dok.Columns("Adres").FillWeight = 150
                dgv_dok.Columns("Adres").DisplayIndex = i
                i += 1
                '
                ' Miasto
                dgv_dok.Columns("Miasto").Visible = True
                dgv_dok.Columns("Miasto").HeaderText = "Miasto"
                dgv_dok.Columns("Miasto").FillWeight = 100
                dgv_dok.Columns("Miasto").DisplayIndex = i
                i += 1
                '
                ' NIP
                dgv_dok.Columns("NIP").Visible = True
                dgv_dok.Columns("NIP").HeaderText = "NIP"
                dgv_dok.Columns("NIP").FillWeight = 80
                dgv_dok.Columns("NIP").DisplayIndex = i
                i += 1
                '
                If KhGrupaWidoczna Then
                    ' Grupa
                    dgv_dok.Columns("Grupa").Visible = True
                    dgv_dok.Columns("Grupa").HeaderText = "Grupa"
                    dgv_dok.Columns("Grupa").FillWeight = 70
                    dgv_dok.Columns("Grupa").DisplayIndex = i
                    i += 1
                End If
                '
                If KhUwagiWidoczne Then
                    ' Uwagi
                    dgv_dok.Columns("Uwagi").Visible = True
                    dgv_dok.Columns("Uwagi").HeaderText = "Uwagi"
                    dgv_dok.Columns("Uwagi").FillWeight = 70
                    dgv_dok.Columns("Uwagi").DisplayIndex = i
                    i += 1
                End If
                '
                ' flagi kontrahentów
                If KhFlagiWidoczne Then
                    dgv_dok.Columns("FLW").Visible = True
                    dgv_dok.Columns("FLW").HeaderText = "FW"
                    dgv_dok.Columns("FLW").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    dgv_dok.Columns("FLW").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    dgv_dok.Columns("FLW").DefaultCellStyle.NullValue = Nothing
                    dgv_dok.Columns("FLW").Resizable = DataGridViewTriState.NotSet
                    dgv_dok.Columns("FLW").Width = 30
                    dgv_dok.Columns("FLW").DisplayIndex = i
                End If
                '
                ' Odblokoj przestwienie i przeliczanie grida
                PrgInit = True
                If PanelF8.Visible Then
                    bt_F8_OK_Click(Nothing, Nothing)
                End If
                '
                If AktyWid > 0 Then
                    For Each row As DataGridViewRow In dgv_dok.Rows
                        ' Puts the cursor back on the counterparty that was current before the
                        ' reload, if it is still loaded.
                        If row.Cells("kh_id").Value = AktyWid Then
                            dgv_dok.CurrentCell = row.Cells("Symbol")
                            Exit For
                        End If
                    Next
                End If
                '
                dgv_dok.Focus()
            End If
            '
            Cursor = Cursors.Default
            Application.DoEvents()
        End If
        '
    End Sub
    '
    ' ----------------------------------------------------------------Ustawia zaznaczenia wszystkich dokumentów użytkownika
    Private Sub dgv_dok_UstawAll(ByVal Odwroc As Boolean, ByVal Wartosc As Boolean)
        '
        Dim Zaznaczona As Boolean
        ' Select uses the view's RowFilter, so only rows matching the F8 search change; with no
        ' filter every row does.
        Dim row() As DataRow = DtKh.Select(DtKh.DefaultView.RowFilter)
        '
        For Each itemRow As DataRow In row
            If Odwroc Then
                ' A null tick counts as unticked before inverting; without Odwroc every row simply
                ' takes Wartosc.
                If IsDBNull(itemRow("Zaznacz")) Then    ' checkbox is null
                    Zaznaczona = False
                Else
                    Zaznaczona = CBool(itemRow("Zaznacz"))
                End If

                ' inverts value if necessary
                ' if odwroc is negative, value is set from argument
                Zaznaczona = Not Zaznaczona
            Else
                Zaznaczona = Wartosc
            End If

            itemRow("Zaznacz") = Zaznaczona

        Next
        '
        ' Uaktualniam pozycje grida
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            ' Repaints the Zaznacz column, as the values were changed in DtKh rather than through
            ' the grid.
            dgv_dok.UpdateCellValue(0, i)
        Next
    End Sub
    '
    Private Sub dgv_dok_UstawWybrane(ByVal Odwroc As Boolean, ByVal Wartosc As Boolean)
        Dim Zaznaczona As Boolean
        '
        For Each row As DataGridViewRow In dgv_dok.SelectedRows
            ' Acts on the grid's selected rows and skips any whose kh_id is null; writes go
            ' through the cells into DtKh.
            If row.Selected AndAlso Not IsDBNull(row.Cells("kh_id").Value) Then
                If Odwroc Then
                    If IsDBNull(row.Cells("Zaznacz").Value) Then
                        Zaznaczona = False
                    Else
                        Zaznaczona = CBool(row.Cells("Zaznacz").Value)
                    End If

                    Zaznaczona = Not Zaznaczona
                Else
                    Zaznaczona = Wartosc
                End If

                row.Cells("Zaznacz").Value = Zaznaczona
            End If
        Next
        '
        ' Uaktualniam pozycje grida
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            ' Repaints column 0 for every row after the changes.
            dgv_dok.UpdateCellValue(0, i)
        Next
    End Sub
    '
#Region " Wczytywanie Flagi kontrahenta (widocznegow Grid) "
    '
    Friend Function LoadImagesFlagaStatus() As Boolean
        ' A missing resource only reports an error and leaves its images unset; False is returned
        ' only when an exception is thrown.
        Dim BMPF As Bitmap
        Dim R As Rectangle
        Dim WynikOK As Boolean = True

        Try
            ' Loads Bitmaps
            BMPF = BitmapFromResource("Check_16x16.png")
            If BMPF IsNot Nothing Then
                bt_Ok.Image = BMPF
            End If
            '
            BMPF = BitmapFromResource("Delete_16x16.png")
            If BMPF IsNot Nothing Then
                bt_Anuluj.Image = BMPF
            End If
            '
            ' Flagi
            BMPF = BitmapFromResource("flagi.bmp")
            If BMPF IsNot Nothing Then
                ' Magenta pixels of the sheet become transparent before the tiles are cut.
                BMPF.MakeTransparent(Color.Magenta)
                '
                FlagaImage(0) = New Bitmap(20, 15)
                '
                With Graphics.FromImage(FlagaImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 20, 15)
                    .Dispose()
                End With
                '
                For i As Integer = 1 To 100
                    FlagaImage(i) = New Bitmap(20, 15)
                    '
                    With Graphics.FromImage(FlagaImage(i))
                        ' Tile i starts at x = i*20, so flag 1 comes from x 20 to 39 and flag 100
                        ' from x 2000 to 2019.
                        R = New Rectangle(i * 20, 0, 20, 15)
                        '
                        .DrawImage(BMPF, 0, 0, R, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                '
                blad("Błąd ładowania obrazków flagi.bmp", Nothing, Nothing, Nothing)
            End If
            '
            ' Statusy
            BMPF = BitmapFromResource("sgt_dokStatus.bmp")

            If BMPF IsNot Nothing Then
                BMPF.MakeTransparent(Color.Magenta)
                '
                khStatusImage(0) = New Bitmap(15, 15)
                '
                With Graphics.FromImage(khStatusImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                '
                For i As Integer = 0 To khStatusImage.Length - 1
                    ' Entry i is the 15-pixel tile at x = i*15; with 11 entries the sheet is read
                    ' up to x 164.
                    khStatusImage(i) = New Bitmap(15, 15)
                    '
                    With Graphics.FromImage(khStatusImage(i))
                        R = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(BMPF, 0, 0, R, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków sgt_dokStatus.bmp", Nothing, Nothing, Nothing)
            End If
            '
            '
            ' Typy kontrahentów
            BMPF = BitmapFromResource("sgt_khTyp.bmp")

            If BMPF IsNot Nothing Then
                BMPF.MakeTransparent(Color.Magenta)
                '
                khTypImage(0) = New Bitmap(15, 15)
                '
                With Graphics.FromImage(khTypImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                '
                For i As Integer = 0 To khTypImage.Length - 1
                    ' Three 15-pixel tiles, x 0, 15 and 30, for khTypImage 0 to 2.
                    khTypImage(i) = New Bitmap(15, 15)
                    '
                    With Graphics.FromImage(khTypImage(i))
                        R = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(BMPF, 0, 0, R, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków sgt_khTyp.bmp", Nothing, Nothing, Nothing)
            End If
            '
            ' Rodzaje kontrahentów
            BMPF = BitmapFromResource("sgt_khRodzaj.bmp")

            If BMPF IsNot Nothing Then
                BMPF.MakeTransparent(Color.Magenta)
                '
                khRodzajImage(0) = New Bitmap(15, 15)
                '
                With Graphics.FromImage(khRodzajImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                '
                For i As Integer = 0 To khRodzajImage.Length - 1
                    ' Four 15-pixel tiles, x 0 to 59, for khRodzajImage 0 to 3.
                    khRodzajImage(i) = New Bitmap(15, 15)
                    '
                    With Graphics.FromImage(khRodzajImage(i))
                        R = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(BMPF, 0, 0, R, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków sgt_khRodzaj.bmp", Nothing, Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Any exception aborts the remaining sheets and makes InitKhList stop its setup.
            blad("Błąd ładowania obrazków statusów/flag", ex, Nothing, Nothing)
            WynikOK = False
        End Try

        Return WynikOK
        '
    End Function
    '
    '
#End Region

#Region " Wczytywanie plików bibliotecznych "
    '
    Private Function BitmapFromResource(ByVal nazwa As String) As Bitmap
        '
        Dim LBMPF1 As System.IO.Stream
        '
        ' pobranie obrazka typu BITMAP z pliku (resources)
        nazwa = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & nazwa

        ' Resource names carry the assembly name as prefix, so "flagi.bmp" is looked up as that
        ' name plus ".flagi.bmp"; a missing resource or a read error both yield Nothing.
        BitmapFromResource = Nothing
        '
        Try
            LBMPF1 = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(nazwa)
            '
            If LBMPF1 IsNot Nothing Then
                '
                BitmapFromResource = CType(Image.FromStream(LBMPF1), Bitmap)
                '
            End If
        Catch ex As Exception
            BitmapFromResource = Nothing
        End Try
        '
    End Function
    '
#End Region  '  Wczytywanie plików bibliotecznych
    '
End Class
