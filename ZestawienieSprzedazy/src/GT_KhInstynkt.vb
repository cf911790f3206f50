Imports System.Data.SqlClient
Imports System.Data

Public Class GT_KhInstynkt

    ''' <summary>
    ''' Only the numeric values matter here. Init passes the chosen member's number as dkp_Typ when
    ''' it reads the lookup settings from dbo.dok_Parametr.
    ''' </summary>
    Public Enum GTTypDok
        FS = 2
        FZ = 1
        PZ = 10
        PA = 21
        PW = 12
        KP = 17
        KW = 18
        RZ = 3
        RS = 4
        KFZ = 5
        KFS = 6
        MM = 9
        TS = 51
        RW = 13
        FWN = 56
        FWO = 57
        WZ = 11
        ZW = 14
        ZD = 15
        ZK = 16
    End Enum

    ''' <summary>
    ''' Set True while a key action opens an external window or raises its event, and reset
    ''' afterwards, also when that action throws. While it is True, Zakoncz refuses to unhook unless
    ''' it is forced.
    ''' </summary>
    Public Property ZajetaSfera As Boolean = False
    ''' <summary>
    ''' Chooses InsERT windows over the PoF2..PoInsert events, but only together with LSferaInited;
    ''' both are set by InitSfera.
    ''' </summary>
    Public Property UzywajSfery As Boolean = False
    ''' <summary>
    ''' Pixel width of the suggestion ListBox. Its height comes from the row count and
    ''' ilosc_pozycji_instynkt in Instynkt.
    ''' </summary>
    Public Property rozmiar_instynkt_szerokosc As Integer = 500
    Public Property ilosc_pozycji_instynkt As Integer = 10

    ''' <summary>
    ''' Set after Enter loads a different customer than the one already shown, so that InstynktEnter
    ''' keeps focus in the box instead of clearing the list. Cleared by a repeated Enter and by
    ''' Leave.
    ''' </summary>
    Dim zostan As Boolean = False
    ''' <summary>
    ''' Sorted copy of the last search result. Its row order matches the ListBox items, so
    ''' ZatwierdzWyborFirmyPoEnter can use SelectedIndex as a row index into it.
    ''' </summary>
    Dim LDtI As New DataTable

    ''' <summary>
    ''' Pre-fill values used only by the add option (4) of SferaWykonaj. An empty string, or a
    ''' PanstwoIdNowegoKontrahenta of 0 or below, leaves that field of the new customer as the
    ''' InsERT object created it.
    ''' </summary>
    Public NazwaNowegoKontrahenta As String = ""
    Public NazwaPNowegoKontrahenta As String = ""
    Public SymbolNowegoKontrahenta As String = ""
    Public AdresNowegoKontrahenta As String = ""
    Public KodPNowegoKontrahenta As String = ""
    Public MiastoNowegoKontrahenta As String = ""
    Public PanstwoIdNowegoKontrahenta As Integer = -1
    Public NIPNowegoKontrahenta As String = ""

    ''' <summary>
    ''' Created by Init, added to the form's top-level control, and disposed by Zakoncz.
    ''' </summary>
    Private Lsb_symbol_ins As ListBox = Nothing
    Protected Lsb_Nazwa As TextBox = Nothing
    Protected Lsb_Symbol As Label = Nothing

    Private LMyConn As SqlClient.SqlConnection = Nothing
    Private Ltip As ToolTip = Nothing
    ''' <summary>
    ''' Option code shared with okh_wyswietl on the worker thread: 0 preview, 1 edit, 2 informator,
    ''' 3 list. Adding (4) is switched to 1 before the thread starts.
    ''' </summary>
    Private LKhParCoWyswietlic As Integer = -1

    ''' <summary>
    ''' Kept as fields because okh_wyswietl reads them on the worker thread that SferaWykonaj
    ''' starts. SferaWykonaj sets them up and releases them.
    ''' </summary>
    Private LoKh As InsERT.Kontrahent = Nothing
    Private LoKhl As InsERT.KontrahenciLista = Nothing

    Private Linsx_count As Integer = 20
    Private Linsx_sort As Boolean = True
    Private Linsx_and As Boolean = False
    Private Linsx_rodzaj As Integer = -2

    ''' <summary>
    ''' -1 means no customer has been loaded. wpisz_dane_kh sets it.
    ''' </summary>
    Private LkhIdWybr As Integer = -1
    Private LkhSymbol As String = ""
    Private Linited As Boolean = False
    Private LoSGT As InsERT.Subiekt = Nothing
    Private LoRGT As InsERT.Rewizor = Nothing
    Private LoGeGT As InsERT.Gestor = Nothing
    Private LoNav As InsERT.Navireo = Nothing
    ''' <summary>
    ''' Set by any InitSfera overload and not reset anywhere in this class.
    ''' </summary>
    Private LSferaInited As Boolean = False

    ''' <summary>
    ''' -1 until wpisz_dane_kh finds a row with a non-null kh_id. It goes back to -1 when a later
    ''' lookup finds nothing.
    ''' </summary>
    Public ReadOnly Property KhId_Wybranego As Integer
        Get
            Return LkhIdWybr
        End Get
    End Property
    Public ReadOnly Property Zainicjowany As Boolean
        Get
            Return Linited
        End Get
    End Property

    Public Sub New()
        Linited = False
        LkhIdWybr = -1
    End Sub

    ''' <summary>
    ''' Removes the five handlers that Init added and disposes the ListBox, returning True only in
    ''' that case. It returns False with nothing changed when Init never ran, or when ZajetaSfera is
    ''' set and WymusZamkniecie is False; in the second case a balloon tip asks the user to close
    ''' the customer window. Linited is left as it is.
    ''' </summary>
    Public Function Zakoncz(Optional WymusZamkniecie As Boolean = False) As Boolean
        Dim Odp As Boolean = False

        If Linited Then
            If Not ZajetaSfera Or WymusZamkniecie Then
                RemoveHandler Lsb_Nazwa.KeyPress, AddressOf InstynktKeyPress
                RemoveHandler Lsb_Nazwa.KeyDown, AddressOf InstynktKeyDown
                RemoveHandler Lsb_Nazwa.Leave, AddressOf InstynktLeave
                RemoveHandler Lsb_Nazwa.Enter, AddressOf InstynktEnter
                RemoveHandler Lsb_symbol_ins.MouseClick, AddressOf InstynktClick
                Lsb_symbol_ins.Dispose()

                Odp = True
            Else
                Wspolne_RALSAZA.TipShowUni(Lsb_Nazwa, Ltip, "Zamknij okno podglądu kontrahentów", True, 1.5D)
            End If
        End If

        Return Odp
    End Function

    ''' <summary>
    ''' Each overload stores one InsERT application object and turns on the window path; a null
    ''' argument changes nothing. Several overloads can be called. The Sfera helpers below read the
    ''' fields in the order Subiekt, Rewizor, Gestor, Navireo, so for returned values the last
    ''' registered object in that order wins.
    ''' </summary>
    Public Sub InitSfera(ByVal oSGT As InsERT.Subiekt)
        If oSGT IsNot Nothing Then

            LoSGT = oSGT
            UzywajSfery = True
            LSferaInited = True
        End If
    End Sub
    Public Sub InitSfera(ByVal oNav As InsERT.Navireo)
        If oNav IsNot Nothing Then

            LoNav = oNav
            UzywajSfery = True
            LSferaInited = True
        End If
    End Sub

    Public Sub InitSfera(ByVal oRGT As InsERT.Rewizor)
        If oRGT IsNot Nothing Then

            LoRGT = oRGT
            UzywajSfery = True
            LSferaInited = True
        End If
    End Sub
    Public Sub InitSfera(ByVal oGeGT As InsERT.Gestor)
        If oGeGT IsNot Nothing Then

            LoGeGT = oGeGT
            UzywajSfery = True
            LSferaInited = True
        End If
    End Sub

    ''' <summary>
    ''' Raised when Enter confirms the customer that is already displayed, i.e. on a second Enter.
    ''' </summary>
    Public Event PoWybraniuKhEnter(ByVal oKhSymbol As String, ByVal oKhId As Integer)

    ''' <summary>
    ''' Raised whenever a newly loaded customer is written into the box, after Enter, F2, F4 or
    ''' Insert.
    ''' </summary>
    Public Event PoWstepnymWybraniuKhEnter(ByVal oKhSymbol As String, ByVal oKhId As Integer)

    ''' <summary>
    ''' ByRef lets the host's handler return a symbol. Used when no InsERT object is active: PoF2
    ''' and PoInsert start from an empty string, PoF4 from the current symbol. A non-empty result is
    ''' then loaded through wpisz_dane_kh.
    ''' </summary>
    Public Event PoF2(ByRef oKhSymbol As String)

    Public Event PoF3(ByVal oKhSymbol As String)

    Public Event PoF4(ByRef oKhSymbol As String)

    Public Event PoCtrlI(ByVal oKhSymbol As String)

    Public Event PoInsert(ByRef oKhSymbol As String)

    ''' <summary>
    ''' Must be called before anything else. It clears the box and the label, builds the hidden
    ''' suggestion ListBox, hooks the handlers and loads the search settings. The TextBox must
    ''' already sit on a form, because the list is added to its TopLevelControl.
    ''' </summary>
    Public Sub Init(ByVal NazwaKh_TextBox As TextBox, ByVal SymbolKh_Label As Label, ByVal SqlConn As SqlConnection, ByVal GT_TypDokumentu As GTTypDok, Optional ByVal InstynktSzerokosc As Integer = 500, Optional ByVal InstynktIloscPoz As Integer = 10)
        Dim Parametry As New DataTable
        Dim GT_TypDokNr As Integer = GT_TypDokumentu
        Me.rozmiar_instynkt_szerokosc = InstynktSzerokosc
        Me.ilosc_pozycji_instynkt = InstynktIloscPoz

        LMyConn = SqlConn

        Lsb_Nazwa = NazwaKh_TextBox
        Lsb_Symbol = SymbolKh_Label
        Lsb_symbol_ins = New ListBox()
        With Lsb_symbol_ins
            .Name = "sb_symbol_ins"
            .Visible = False
        End With
        Lsb_symbol_ins.Items.Clear()
        Lsb_symbol_ins.MultiColumn = False
        Lsb_symbol_ins.Sorted = False
        Lsb_symbol_ins.ScrollAlwaysVisible = False

        Lsb_Nazwa.Text = ""
        Lsb_Symbol.Text = ""
        LkhSymbol = ""
        Lsb_symbol_ins.Visible = False
        Lsb_symbol_ins.BorderStyle = BorderStyle.Fixed3D
        Lsb_symbol_ins.Enabled = True
        Lsb_symbol_ins.FormattingEnabled = True
        Lsb_symbol_ins.SelectionMode = SelectionMode.One

        Ltip = New ToolTip
        Ltip.IsBalloon = True
        Ltip.UseAnimation = True
        Ltip.UseFading = True

        ' The list goes on the top-level control rather than the TextBox's parent, so it can
        ' overlap sibling containers. Instynkt positions it using coordinates from
        ' ControlXYRelativeTopMost.
        NazwaKh_TextBox.TopLevelControl.Controls.Add(Lsb_symbol_ins)

        ' Each handler is removed before it is added, so running Init again on the same TextBox
        ' keeps every handler attached once.
        RemoveHandler Lsb_Nazwa.KeyPress, AddressOf InstynktKeyPress
        AddHandler Lsb_Nazwa.KeyPress, AddressOf InstynktKeyPress
        RemoveHandler Lsb_Nazwa.KeyDown, AddressOf InstynktKeyDown
        AddHandler Lsb_Nazwa.KeyDown, AddressOf InstynktKeyDown

        RemoveHandler Lsb_Nazwa.Leave, AddressOf InstynktLeave
        AddHandler Lsb_Nazwa.Leave, AddressOf InstynktLeave

        RemoveHandler Lsb_Nazwa.Enter, AddressOf InstynktEnter
        AddHandler Lsb_Nazwa.Enter, AddressOf InstynktEnter

        RemoveHandler Lsb_symbol_ins.MouseClick, AddressOf InstynktClick
        AddHandler Lsb_symbol_ins.MouseClick, AddressOf InstynktClick

        ' Reads the settings row for the document type with dkp_Podtyp 0; for example, FS sends
        ' dkp_Typ=2. Only non-null columns of the first row overwrite the defaults. If the query
        ' fails or returns no rows, the defaults stay.
        If Wspolne_RALSAZA.sql_Select(LMyConn, True, Parametry, "SELECT dkp_InsxKhSortuj, dkp_InsxKhWarunekAnd, dkp_InsxLiczbaPozKh, dkp_InsxKhRodzaj FROM dbo.dok_Parametr WHERE dkp_Typ=" & GT_TypDokNr.ToString & " AND dkp_Podtyp=0", "Błąd odczytu parametrów instynktu", Nothing, 1500, Nothing) Then
            If Parametry.Rows.Count >= 1 Then
                If Not IsDBNull(Parametry.Rows(0).Item("dkp_InsxKhSortuj")) Then _
               Linsx_sort = CType(Parametry.Rows(0).Item("dkp_InsxKhSortuj"), Boolean)
                If Not IsDBNull(Parametry.Rows(0).Item("dkp_InsxKhWarunekAnd")) Then _
                Linsx_and = CType(Parametry.Rows(0).Item("dkp_InsxKhWarunekAnd"), Boolean)
                If Not IsDBNull(Parametry.Rows(0).Item("dkp_InsxLiczbaPozKh")) Then _
               Linsx_count = CType(Parametry.Rows(0).Item("dkp_InsxLiczbaPozKh"), Integer)
                If Not IsDBNull(Parametry.Rows(0).Item("dkp_InsxKhRodzaj")) Then _
               Linsx_rodzaj = CType(Parametry.Rows(0).Item("dkp_InsxKhRodzaj"), Integer)
            End If
        End If

        ' Until this point every handler and wpisz_dane_kh do nothing, because they all check
        ' Linited.
        Linited = True

    End Sub

    ''' <summary>
    ''' Runs the search for the predicted text. A non-empty result fills LDtI and the ListBox and
    ''' shows it under the box. Empty text or zero rows hide the list and clear it. If the query
    ''' itself fails, the list is left as it was.
    ''' </summary>
    Private Sub Instynkt(ByVal InstVal As String)

        Dim dr As New DataTable
        Dim intx As Integer

        If Linited Then

            If InstVal.Length > 0 Then

                ' The text is trimmed and quoted by str2sqlQuot before it goes into the EXEC
                ' string. The other arguments are numbers from the settings.
                If Wspolne_RALSAZA.sql_Select(LMyConn, True, dr, "EXEC dbo.spxKhEwid_Select @search = " + Wspolne_RALSAZA.str2sqlQuot(InstVal.Trim, False) +
                          " , @count = " + Me.Linsx_count.ToString +
                          " , @warand=" + If(Linsx_and, "1", "0") +
                          " , @rodzaj = " + Linsx_rodzaj.ToString +
                          ",  @khOsoba = -1",
                          "Błąd odczytu danych instynktu", Nothing, 1500, Nothing) Then

                    If dr.Rows.Count > 0 Then

                        ' Sorting is done on the client through DefaultView. ToTable then fixes
                        ' that order into LDtI, so its rows line up with the ListBox indexes
                        ' filled below.
                        If Me.Linsx_sort Then
                            dr.DefaultView.Sort = "adr_Nazwa"
                        Else
                            dr.DefaultView.Sort = "Rank"
                        End If

                        LDtI.Clear()
                        LDtI.Rows.Clear()
                        LDtI.Columns.Clear()

                        LDtI = dr.DefaultView.ToTable

                        Lsb_symbol_ins.Visible = True
                        Dim LCnt As Point = Wspolne_RALSAZA.ControlXYRelativeTopMost(Lsb_Nazwa)
                        Lsb_symbol_ins.Location = New Point(LCnt.X, LCnt.Y + Lsb_Nazwa.Size.Height)
                        ' Height is the visible row count, capped at ilosc_pozycji_instynkt, plus
                        ' one extra item height. Example with ItemHeight 13: 25 rows and a limit
                        ' of 10 give 10*13+13 = 143 px; 3 rows give 3*13+13 = 52 px.
                        Lsb_symbol_ins.Size = New Size(rozmiar_instynkt_szerokosc,
                                                       (If(LDtI.Rows.Count > ilosc_pozycji_instynkt,
                                                           ilosc_pozycji_instynkt,
                                                           LDtI.Rows.Count) * Lsb_symbol_ins.ItemHeight) +
                                                       Lsb_symbol_ins.ItemHeight)
                        Lsb_symbol_ins.BringToFront()

                        Lsb_symbol_ins.Items.Clear()
                        For intx = 0 To LDtI.Rows.Count - 1
                            Lsb_symbol_ins.Items.Add(LDtI.Rows(intx).Item("kh_Descr"))
                        Next
                        ' The first row is preselected, so Enter without using the arrows takes
                        ' the top suggestion.
                        Lsb_symbol_ins.SelectedIndex = 0
                    Else
                        LDtI.Rows.Clear()
                        Lsb_symbol_ins.Items.Clear()
                        Lsb_symbol_ins.Visible = False
                    End If
                End If
            Else
                LDtI.Rows.Clear()
                Lsb_symbol_ins.Items.Clear()
                Lsb_symbol_ins.Visible = False
            End If
            ' Only the query table is disposed here. LDtI is a separate table made by ToTable.
            dr.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' KeyPress fires before the TextBox changes its Text, so this predicts the text after the key
    ''' and searches for that. And binds tighter than Or, so the test reads: characters 32 to 254
    ''' other than the apostrophe (39), or backspace (8).
    ''' </summary>
    Public Sub InstynktKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Linited Then
            Dim ascii As Integer
            ascii = Asc(e.KeyChar)
            If ascii >= 32 And ascii < 255 And ascii <> 39 Or ascii = 8 Then
                Dim Wartosc As String = Lsb_Nazwa.Text.Trim

                ' For backspace, a selection is removed from the text, and Replace drops every
                ' occurrence of it. Without a selection, the last character of the trimmed text is
                ' dropped. Example: "Kowal" becomes "Kowa".
                If ascii = 8 Then
                    If Wartosc.Length > 0 Then
                        If Lsb_Nazwa.SelectedText.Length > 0 Then
                            Wartosc = Lsb_Nazwa.Text.Replace(Lsb_Nazwa.SelectedText, "")
                        Else
                            Wartosc = Left(Lsb_Nazwa.Text.Trim, Lsb_Nazwa.Text.Trim.Length - 1)
                        End If
                    Else
                        Wartosc = ""
                    End If
                Else
                    ' Any other allowed character is appended to the end of the untrimmed text,
                    ' wherever the caret is.
                    Wartosc = Lsb_Nazwa.Text + e.KeyChar.ToString
                End If

                ' The symbol label is hidden while typing, since the text no longer belongs to the
                ' shown customer.
                If Lsb_Symbol IsNot Nothing Then _
                    Lsb_Symbol.Visible = False

                Instynkt(Wartosc)
            End If

            ' Character 9 comes from Ctrl+I (or Tab when it reaches KeyPress). While the list is
            ' open it only shows a tip. Otherwise the informator opens only if LkhSymbol still
            ' matches an active customer in the database.
            If ascii = 9 Then
                If Lsb_symbol_ins.Visible = True Then
                    Wspolne_RALSAZA.TipShowUni(Lsb_Nazwa, Ltip, "Nie ma wybranego kontrahenta", True, 1.5D)
                    Exit Sub
                End If
                If ZaladujFirmeSymbol(LkhSymbol) IsNot Nothing Then _
                    Wykonaj_Po_Ctrl_I()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Walks down nested ContainerControls through ActiveControl until it reaches a control that is
    ''' not a container, and returns that innermost focused control. A non-container argument is
    ''' returned unchanged.
    ''' </summary>
    Public Function FindFocussedControl(ByVal ctr As Control) As Control
        Dim container As ContainerControl
        container = TryCast(ctr, ContainerControl)
        Do While container IsNot Nothing
            ctr = container.ActiveControl
            container = TryCast(ctr, ContainerControl)
        Loop
        Return ctr
    End Function

    ''' <summary>
    ''' When focus moved into the suggestion list itself, found by the Name "sb_symbol_ins" set in
    ''' Init, the list is kept so that a click on an item can confirm it. Any other focus target
    ''' closes the list.
    ''' </summary>
    Public Sub InstynktLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Linited Then
            If String.Compare(FindFocussedControl(Lsb_Nazwa.TopLevelControl).Name, "sb_symbol_ins") <> 0 Then
                zostan = False
                Lsb_symbol_ins.Visible = False
                Lsb_symbol_ins.Items.Clear()
                LDtI.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When zostan was set by a preliminary Enter, focus stays in the box and the list data is left
    ''' alone. Otherwise leftovers from an earlier search are cleared.
    ''' </summary>
    Public Sub InstynktEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If Linited Then
            If zostan Then
                Lsb_Nazwa.Focus()
            Else
                Lsb_symbol_ins.Visible = False
                LDtI.Clear()
                Lsb_symbol_ins.Items.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A mouse click on the list confirms the selected item, exactly like Enter.
    ''' </summary>
    Public Sub InstynktClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ZatwierdzWyborFirmyPoEnter()
    End Sub

    Private Sub Wykonaj_Po_Enter()
        RaiseEvent PoWybraniuKhEnter(LkhSymbol, LkhIdWybr)
    End Sub

    Private Sub Wykonaj_Po_Enter_Wstepne()
        RaiseEvent PoWstepnymWybraniuKhEnter(LkhSymbol, LkhIdWybr)
    End Sub

    ''' <summary>
    ''' Opens the InsERT customer list (option 3) or raises PoF2. It returns the chosen symbol, or
    ''' "" when nothing comes back or an error is reported.
    ''' </summary>
    Private Function Wykonaj_Po_F2() As String
        Dim odpowiedz As String = ""

        Try
            ZajetaSfera = True
            If UzywajSfery And LSferaInited Then
                odpowiedz = SferaWykonaj(3)
            Else
                odpowiedz = ""
                RaiseEvent PoF2(odpowiedz)
            End If
            ZajetaSfera = False
        Catch ex As Exception
            ZajetaSfera = False
            Wspolne_RALSAZA.blad("Bład wyboru kontrahenta", Nothing, Nothing, Nothing)
            odpowiedz = ""
        End Try

        Return odpowiedz

    End Function

    ''' <summary>
    ''' True shows, activates and focuses the InsERT window; False hides it and brings the host form
    ''' back on top. Only Navireo, Subiekt and Gestor are checked, in that order. DoEvents after
    ''' each step lets pending window messages be handled.
    ''' </summary>
    Private Sub UstawSferaSubiekt(ByVal AktywnyInsertGT As Boolean)

        If AktywnyInsertGT = True Then
            If LoNav IsNot Nothing Then

                LoNav.Okno.Widoczne = True
                Application.DoEvents()
                LoNav.Okno.Aktywuj()
                Application.DoEvents()
                AppActivate(LoNav.IdentyfikatorProcesu)
                Application.DoEvents()

            ElseIf LoSGT IsNot Nothing Then

                LoSGT.Okno.Widoczne = True
                Application.DoEvents()
                LoSGT.Okno.Aktywuj()
                Application.DoEvents()
                AppActivate(LoSGT.IdentyfikatorProcesu)
                Application.DoEvents()

            ElseIf LoGeGT IsNot Nothing Then

                LoGeGT.Okno.Widoczne = True
                Application.DoEvents()
                LoGeGT.Okno.Aktywuj()
                Application.DoEvents()
                AppActivate(LoGeGT.IdentyfikatorProcesu)
                Application.DoEvents()

            End If
            Application.DoEvents()
        Else
            If LoNav IsNot Nothing Then

                LoNav.Okno.Widoczne = False

            ElseIf LoSGT IsNot Nothing Then

                LoSGT.Okno.Widoczne = False

            ElseIf LoGeGT IsNot Nothing Then

                LoGeGT.Okno.Widoczne = False

            End If

            Try
                If Lsb_Nazwa IsNot Nothing _
                        AndAlso Lsb_Nazwa.TopLevelControl IsNot Nothing Then
                    Dim frm As Form = TryCast(Lsb_Nazwa.TopLevelControl, Form)
                    If frm IsNot Nothing Then
                        Wspolne_RALSAZA.MeTopMost(frm)
                        Application.DoEvents()
                    End If
                End If
            Catch ex3 As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Central routine for window options 0 to 4. It saves the InsERT window visibility, shows and
    ''' activates the window, and prepares the customer or list object. okh_wyswietl then runs on a
    ''' background thread while this thread polls with DoEvents. Afterwards the host form is brought
    ''' forward, the result is read, the COM object is released and the saved visibility is
    ''' restored. It returns the current symbol for preview, the object's symbol for edit and add,
    ''' the selected symbol for the list, and "" for the informator.
    ''' </summary>
    Private Function SferaWykonaj(ByVal WyborOpcji As Integer) As String

        Dim frm As Form = Nothing
        Dim oKhThrd As Threading.Thread
        Dim oid As Integer
        Dim KhOldSferaStatus As Boolean
        Dim KhSwyborId As Integer = -1
        Dim odpowiedz As String = ""


        If LSferaInited Then


            ' The list (3) and adding (4) need no chosen customer. The other options run only when
            ' the current LkhSymbol exists in Sfera; otherwise no window opens and an empty string
            ' is returned.
            If WyborOpcji >= 3 OrElse KhManager().Istnieje(LkhSymbol) Then


                'Kontrahent tylko do oblsugi wyboru lub Faktur
                '0 - podglad
                '1 - edycja
                '2 - informator
                '3 - wybor listy
                '4 - dodanie


                Try
                    ' Errors while raising the InsERT window are swallowed, so the dialog still
                    ' opens.
                    KhOldSferaStatus = Me.SferaStatusOkna

                    Me.SferaStatusOknaUstaw(True)
                    Application.DoEvents()
                    Me.SferaOknoAktywuj()
                    Application.DoEvents()
                    oid = Me.SferaProcesId
                    ' SferaProcesId returns -99999 when no object is registered, which is why the
                    ' id is checked to be positive.
                    If oid > 0 Then
                        AppActivate(oid)
                    End If
                    Application.DoEvents()
                Catch ex As Exception
                End Try

                LKhParCoWyswietlic = WyborOpcji


                Select Case WyborOpcji
                    Case 0
                        LoKh = KhManager().WczytajKontrahenta(LkhSymbol)
                    Case 1
                        LoKh = KhManager().WczytajKontrahenta(LkhSymbol)
                    Case 2
                        LoKh = KhManager().WczytajKontrahenta(LkhSymbol)
                    Case 3
                        LoKhl = KhManager().Wybierz()
                        LoKhl.FiltrRodzaj = InsERT.FiltrKontrahentRodzajEnum.gtaFiltrKontrahentRodzajDowolny
                        LoKhl.FiltrGrupa = InsERT.FiltrElementEnum.gtaFiltrElementDowolny
                        LoKhl.FiltrCecha = InsERT.FiltrElementEnum.gtaFiltrElementDowolny
                        LoKhl.MultiSelekcja = False
                    ' The new customer is pre-filled, and each value is cut with Left to its
                    ' limit: Nazwa 50, Symbol 20, NIP 20, full name 255, street 60, postal code 8,
                    ' city 40. The full name falls back to the short name. Example: a 70-character
                    ' name gives Nazwa its first 50 characters and the full name all 70.
                    Case 4     'dodanie
                        LoKh = KhManager.DodajKontrahenta()
                        If Not String.IsNullOrEmpty(NazwaNowegoKontrahenta) Then _
                            LoKh.Nazwa = Left(NazwaNowegoKontrahenta, 50)
                        If Not String.IsNullOrEmpty(SymbolNowegoKontrahenta) Then _
                            LoKh.Symbol = Left(SymbolNowegoKontrahenta, 20)
                        If Not String.IsNullOrEmpty(NIPNowegoKontrahenta) Then _
                            LoKh.NIP = Left(NIPNowegoKontrahenta, 20)
                        If Not String.IsNullOrEmpty(NazwaPNowegoKontrahenta) Then
                            LoKh.NazwaPelna.Podstawowy = Left(NazwaPNowegoKontrahenta, 255)
                        ElseIf Not String.IsNullOrEmpty(NazwaNowegoKontrahenta) Then
                            LoKh.NazwaPelna.Podstawowy = Left(NazwaNowegoKontrahenta, 255)
                        End If
                        If Not String.IsNullOrEmpty(AdresNowegoKontrahenta) Then _
                            LoKh.Ulica = Left(AdresNowegoKontrahenta, 60)
                        If Not String.IsNullOrEmpty(KodPNowegoKontrahenta) Then _
                            LoKh.KodPocztowy = Left(KodPNowegoKontrahenta, 8)
                        If Not String.IsNullOrEmpty(MiastoNowegoKontrahenta) Then _
                            LoKh.Miejscowosc = Left(MiastoNowegoKontrahenta, 40)
                        If PanstwoIdNowegoKontrahenta > 0 Then _
                            LoKh.Panstwo = PanstwoIdNowegoKontrahenta

                        ' Switched to 1 so the worker opens the new record in edit mode and its
                        ' result is read like an edit.
                        LKhParCoWyswietlic = 1
                End Select

                oKhThrd = New Threading.Thread(AddressOf okh_wyswietl)
                oKhThrd.IsBackground = True
                oKhThrd.Start()
                ' The loop polls every 100 ms and ends when the worker stops. That includes a
                ' worker that hit an exception, because okh_wyswietl catches it.
                While oKhThrd.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(100)
                    Application.DoEvents()
                End While

                If Lsb_Nazwa IsNot Nothing _
                    AndAlso Lsb_Nazwa.TopLevelControl IsNot Nothing Then
                    Try
                        frm = TryCast(Lsb_Nazwa.TopLevelControl, Form)
                        If frm IsNot Nothing Then
                            Wspolne_RALSAZA.MeTopMost(frm)

                            Lsb_Nazwa.Focus()
                            Application.DoEvents()
                        End If
                    Catch ex3 As Exception
                    End Try
                End If

                Select Case LKhParCoWyswietlic
                    Case 0
                        odpowiedz = LkhSymbol
                        LoKh.Zamknij()
                        Runtime.InteropServices.Marshal.ReleaseComObject(LoKh)
                        LoKh = Nothing
                    Case 1
                        ' The edited symbol is returned only when both the identifier and the
                        ' symbol are non-null.
                        If Not IsDBNull(LoKh.Identyfikator) AndAlso _
                            Not IsDBNull(LoKh.Symbol) Then
                            odpowiedz = LoKh.Symbol
                        End If
                        LoKh.Zamknij()
                        Runtime.InteropServices.Marshal.ReleaseComObject(LoKh)
                        LoKh = Nothing
                    Case 2
                        LoKh.Zamknij()
                        Runtime.InteropServices.Marshal.ReleaseComObject(LoKh)
                        LoKh = Nothing
                    Case 3
                        ' With MultiSelekcja False, at most one customer is selected, and the loop
                        ' leaves LoKh on it. When nothing is selected, KhSwyborId stays -1,
                        ' AndAlso skips the LoKh checks, and "" is returned.
                        For Each LoKh In LoKhl.ZaznaczeniKontrahenci
                            KhSwyborId = CType(LoKh.Identyfikator, Integer)
                        Next
                        If KhSwyborId >= 0 AndAlso _
                            Not IsDBNull(LoKh.Symbol) AndAlso _
                            Not IsDBNull(LoKh.Identyfikator) Then
                            odpowiedz = LoKh.Symbol
                            LoKh.Zamknij()
                            Runtime.InteropServices.Marshal.ReleaseComObject(LoKh)
                            LoKh = Nothing
                        End If
                End Select

                ' Restores the InsERT window visibility captured before the dialog opened.
                Me.SferaStatusOknaUstaw(KhOldSferaStatus)
                Application.DoEvents()

                If frm IsNot Nothing Then
                    Wspolne_RALSAZA.MeTopMost(frm)
                End If

            End If

        End If

        Return odpowiedz

    End Function

    ''' <summary>
    ''' Opens the preview (option 0) of LkhSymbol or raises PoF3. With no symbol it only shows a tip
    ''' on the symbol label.
    ''' </summary>
    Private Sub Wykonaj_Po_F3()
        Try
            If Not String.IsNullOrEmpty(LkhSymbol) Then
                ZajetaSfera = True
                If UzywajSfery And LSferaInited Then
                    SferaWykonaj(0)
                Else
                    RaiseEvent PoF3(LkhSymbol)
                End If
                ZajetaSfera = False
            Else
                Wspolne_RALSAZA.TipShowUni(Lsb_Symbol, Ltip, "Nie ma firmy o takim kodzie", True, 1.5D)
                Application.DoEvents()
            End If
        Catch ex As Exception
            ZajetaSfera = False
            Wspolne_RALSAZA.blad("Bład wywołania informatora kontrahenta", Nothing, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the edit window (option 1) or raises PoF4 with the current symbol, which the handler
    ''' may replace. It returns the symbol for the caller to load, or "" on an error or when there
    ''' is no symbol.
    ''' </summary>
    Private Function Wykonaj_Po_F4() As String
        Dim odpowiedz As String = ""

        Try
            If Not String.IsNullOrEmpty(LkhSymbol) Then
                ZajetaSfera = True
                If UzywajSfery And LSferaInited Then
                    odpowiedz = SferaWykonaj(1)
                Else
                    odpowiedz = LkhSymbol
                    RaiseEvent PoF4(odpowiedz)
                End If
                ZajetaSfera = False
            Else
                Wspolne_RALSAZA.TipShowUni(Lsb_Symbol, Ltip, "Nie ma firmy o takim kodzie", True, 1.5D)
                Application.DoEvents()
            End If
        Catch ex As Exception
            ZajetaSfera = False
            Wspolne_RALSAZA.blad("Bład edycji kontrahenta", Nothing, Nothing, Nothing)
            odpowiedz = ""
        End Try

        Return odpowiedz
    End Function

    ''' <summary>
    ''' Runs on the worker thread started by SferaWykonaj and calls the display method for
    ''' LKhParCoWyswietlic. It returns when that call returns. Exceptions are reported and
    ''' swallowed, so the thread always ends and the polling loop can finish.
    ''' </summary>
    Public Sub okh_wyswietl()

        Try
            Select Case LKhParCoWyswietlic
                Case 0
                    LoKh.Wyswietl(True)
                Case 1
                    LoKh.Wyswietl(False)
                Case 2
                    LoKh.WyswietlInformatorOKontrahencie()
                Case 3
                    LoKhl.Wyswietl()
            End Select
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd: ", ex, Nothing, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the informator (option 2) for LkhSymbol or raises PoCtrlI. Only a tip is shown when
    ''' there is no symbol.
    ''' </summary>
    Private Sub Wykonaj_Po_Ctrl_I()
        Try
            If Not String.IsNullOrEmpty(LkhSymbol) Then
                ZajetaSfera = True
                If UzywajSfery And LSferaInited Then
                    SferaWykonaj(2)
                Else
                    RaiseEvent PoCtrlI(LkhSymbol)
                End If
                ZajetaSfera = False
            Else
                Wspolne_RALSAZA.TipShowUni(Lsb_Symbol, Ltip, "Nie ma firmy o takim kodzie", True, 1.5D)
                Application.DoEvents()
            End If
        Catch ex As Exception
            ZajetaSfera = False
            Wspolne_RALSAZA.blad("Bład wywołania informatora kontrahenta", Nothing, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new customer pre-filled from the NowegoKontrahenta fields (option 4), or raises
    ''' PoInsert with an empty string. It returns the new symbol to load.
    ''' </summary>
    Private Function Wykonaj_Po_Insert() As String
        Dim odpowiedz As String = ""

        Try
            ZajetaSfera = True
            If UzywajSfery And LSferaInited Then
                odpowiedz = SferaWykonaj(4)
            Else
                RaiseEvent PoInsert(odpowiedz)
            End If
            ZajetaSfera = False
        Catch ex As Exception
            ZajetaSfera = False
            Wspolne_RALSAZA.blad("Bład edycji kontrahenta", Nothing, Nothing, Nothing)
            odpowiedz = ""
        End Try

        Return odpowiedz

    End Function

    ''' <summary>
    ''' Like the three helpers after it, this checks every registered object in the same order, so
    ''' the value from the last non-null field wins. It returns False when InitSfera was never
    ''' called.
    ''' </summary>
    Private Function SferaStatusOkna() As Boolean
        Dim Wynik As Boolean = False

        If LSferaInited Then
            If LoSGT IsNot Nothing Then Wynik = LoSGT.Okno.Widoczne
            If LoRGT IsNot Nothing Then Wynik = LoRGT.Okno.Widoczne
            If LoGeGT IsNot Nothing Then Wynik = LoGeGT.Okno.Widoczne
            If LoNav IsNot Nothing Then Wynik = LoNav.Okno.Widoczne
        End If
        Return Wynik
    End Function

    Private Sub SferaOknoAktywuj()
        If LSferaInited Then
            If LoSGT IsNot Nothing Then LoSGT.Okno.Aktywuj()
            If LoRGT IsNot Nothing Then LoRGT.Okno.Aktywuj()
            If LoGeGT IsNot Nothing Then LoGeGT.Okno.Aktywuj()
            If LoNav IsNot Nothing Then LoNav.Okno.Aktywuj()
        End If
    End Sub

    ''' <summary>
    ''' Returns -99999 when no object is registered.
    ''' </summary>
    Private Function SferaProcesId() As Integer
        Dim wynik As Integer = -99999
        If LSferaInited Then
            If LoSGT IsNot Nothing Then wynik = LoSGT.IdentyfikatorProcesu
            If LoRGT IsNot Nothing Then wynik = LoRGT.IdentyfikatorProcesu
            If LoGeGT IsNot Nothing Then wynik = LoGeGT.IdentyfikatorProcesu
            If LoNav IsNot Nothing Then wynik = LoNav.IdentyfikatorProcesu
        End If
        Return wynik
    End Function

    Private Sub SferaStatusOknaUstaw(ByVal OknoWidoczne As Boolean)
        If LSferaInited Then
            If LoSGT IsNot Nothing Then LoSGT.Okno.Widoczne = OknoWidoczne
            If LoRGT IsNot Nothing Then LoRGT.Okno.Widoczne = OknoWidoczne
            If LoGeGT IsNot Nothing Then LoGeGT.Okno.Widoczne = OknoWidoczne
            If LoNav IsNot Nothing Then LoNav.Okno.Widoczne = OknoWidoczne
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no object is registered. SferaWykonaj calls it only after checking
    ''' LSferaInited.
    ''' </summary>
    Private Function KhManager() As InsERT.KontrahenciManager
        Dim Wynik As InsERT.KontrahenciManager = Nothing

        If LSferaInited Then
            If LoSGT IsNot Nothing Then Wynik = LoSGT.KontrahenciManager
            If LoRGT IsNot Nothing Then Wynik = LoRGT.KontrahenciManager
            If LoGeGT IsNot Nothing Then Wynik = LoGeGT.KontrahenciManager
            If LoNav IsNot Nothing Then Wynik = LoNav.KontrahenciManager
        End If
        Return Wynik
    End Function

    ''' <summary>
    ''' Dispatches keys in the name box. F3 and F4 refuse while the list is open, since no choice
    ''' has been confirmed, and they also check that LkhSymbol still exists in the database. F2 and
    ''' Insert close the list first and end the handler. Enter confirms, Escape clears, and Up and
    ''' Down move the selection.
    ''' </summary>
    Public Sub InstynktKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If Linited Then
            If e.KeyData = (Keys.F3) Then


                If Lsb_symbol_ins.Visible = True Then
                    Wspolne_RALSAZA.TipShowUni(Lsb_Nazwa, Ltip, "Nie ma wybranego kontrahenta", True, 1.5D)
                    Exit Sub
                End If
                If ZaladujFirmeSymbol(LkhSymbol) IsNot Nothing Then _
                    Wykonaj_Po_F3()
            End If

            If e.KeyData = (Keys.F4) Then

                If Lsb_symbol_ins.Visible = True Then
                    Wspolne_RALSAZA.TipShowUni(Lsb_Nazwa, Ltip, "Nie ma wybranego kontrahenta", True, 1.5D)
                    Exit Sub
                End If
                If ZaladujFirmeSymbol(LkhSymbol) IsNot Nothing Then
                    Dim Wprowadz_Symbol = Wykonaj_Po_F4()
                    If Not String.IsNullOrEmpty(Wprowadz_Symbol) Then
                        ' A non-empty returned symbol is loaded, and only a successful load raises
                        ' the preliminary event.
                        If wpisz_dane_kh(Wprowadz_Symbol) Then _
                            Wykonaj_Po_Enter_Wstepne()
                    End If
                End If

            End If

            If e.KeyData = (Keys.F2) Then


                Lsb_symbol_ins.Visible = False
                Lsb_symbol_ins.Items.Clear()

                Dim Wprowadz_Symbol = Wykonaj_Po_F2()
                If Not String.IsNullOrEmpty(Wprowadz_Symbol) Then
                    If wpisz_dane_kh(Wprowadz_Symbol) Then _
                        Wykonaj_Po_Enter_Wstepne()
                End If


                Exit Sub
            End If

            If e.KeyData = (Keys.Insert) Then


                Lsb_symbol_ins.Visible = False
                Lsb_symbol_ins.Items.Clear()

                Dim Wprowadz_Symbol = Wykonaj_Po_Insert()
                If Not String.IsNullOrEmpty(Wprowadz_Symbol) Then
                    If wpisz_dane_kh(Wprowadz_Symbol) Then _
                        Wykonaj_Po_Enter_Wstepne()
                End If


                Exit Sub
            End If

            If e.KeyData = (Keys.Enter) Then
                ZatwierdzWyborFirmyPoEnter()
            End If

            ' Escape clears the symbol and hides the list, but LkhIdWybr and the box text keep
            ' their values.
            If e.KeyData = Keys.Escape Then
                LkhSymbol = ""
                If Lsb_Symbol IsNot Nothing Then
                    Lsb_Symbol.Text = ""
                    Lsb_Symbol.Visible = False
                End If
                Lsb_symbol_ins.Visible = False
                LDtI.Clear()
            End If

            If e.KeyData = (Keys.Up) Then

                If Lsb_symbol_ins.Visible Then
                    If Lsb_symbol_ins.SelectedIndex > 0 Then
                        Lsb_symbol_ins.SelectedIndex -= 1
                    End If
                    ' SuppressKeyPress stops the arrow from moving the caret and keeps it out of
                    ' KeyPress, so no new search runs.
                    e.SuppressKeyPress = True
                End If

            End If

            If e.KeyData = (Keys.Down) Then

                If Lsb_symbol_ins.Visible Then
                    If Lsb_symbol_ins.SelectedIndex < Lsb_symbol_ins.Items.Count - 1 Then
                        Lsb_symbol_ins.SelectedIndex += 1
                    End If
                    e.SuppressKeyPress = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Two-step confirmation. With the list open, the symbol of the selected LDtI row is used;
    ''' otherwise LkhSymbol is used again. If the box text and symbol are unchanged after loading,
    ''' it is a repeat Enter and raises the final event. Otherwise the preliminary event is raised
    ''' and zostan is set. Example: typing "kow" and pressing Enter loads KOW1 and replaces the text
    ''' with its adr_nazwa, so PoWstepnym is raised; a second Enter with the list hidden finds the
    ''' same text and symbol and raises PoWybraniuKhEnter.
    ''' </summary>
    Public Sub ZatwierdzWyborFirmyPoEnter()
        If Linited Then
            Dim Wartosc As String
            Dim KhNazwaOld1 As String = Lsb_Nazwa.Text
            Dim KhSymbOld1 As String = LkhSymbol

            If Lsb_symbol_ins.Visible Then
                ' SelectedIndex is a valid row here because Instynkt selects index 0 whenever it
                ' shows the list.
                Wartosc = LDtI.Rows(Lsb_symbol_ins.SelectedIndex).Item("kh_symbol").ToString
            Else
                Wartosc = LkhSymbol
            End If

            If wpisz_dane_kh(Wartosc) Then
                Lsb_symbol_ins.Visible = False
                Lsb_symbol_ins.Items.Clear()
                LDtI.Clear()
                If KhNazwaOld1 = Lsb_Nazwa.Text And KhSymbOld1 = Wartosc Then
                    Wykonaj_Po_Enter()
                    zostan = False
                Else
                    Wykonaj_Po_Enter_Wstepne()
                    zostan = True
                    Lsb_Nazwa.Focus()
                End If
                Application.DoEvents()
            Else
                ' A failed load has already cleared the box and the label in wpisz_dane_kh. The
                ' tip names the symbol that was not found.
                Application.DoEvents()
                Wspolne_RALSAZA.TipShowUni(Lsb_Nazwa, Ltip, "Nie ma kontrahenta o takim kodzie: " & Wartosc, True, 1.5D)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up a customer by exact symbol, leaving out blocked and one-time customers. The LEFT
    ''' JOIN keeps customers that have no address row of type 1, and their adr_nazwa is then null.
    ''' It returns the first row, or Nothing when the query fails or finds nothing. Duplicate
    ''' symbols are reported, but the first row is still used.
    ''' </summary>
    Private Function ZaladujFirmeSymbol(ByVal KhSymbol As String) As DataRow
        Dim DtKH As New DataTable
        Dim Wynik As DataRow = Nothing

        If Wspolne_RALSAZA.sql_Select(LMyConn, True, DtKH, "Select kh_id, kh_symbol, adr_nazwa, kh_rodzaj " &
                        "FROM dbo.kh__kontrahent K " &
                        "LEFT JOIN dbo.adr__ewid A " &
                        "ON (K.kh_id=A.adr_IdObiektu AND A.adr_TypAdresu=1)" &
                      "WHERE K.kh_zablokowany=0 " &
                        "AND K.kh_Jednorazowy=0 " &
                        "AND K.kh_Symbol=" & Wspolne_RALSAZA.str2sqlQuot(KhSymbol, False), "Błąd odczytu danych kontrahentów", Nothing, 1500, Nothing) Then
            If DtKH.Rows.Count > 0 Then
                Wynik = DtKH.Rows(0)
                If DtKH.Rows.Count > 1 Then
                    Wspolne_RALSAZA.blad("Błąd w bazie danych Subiekta. Jest więcej firm o tym samym symbolu: " & KhSymbol & " Zostanie użyta jedna z nich.", Nothing, Nothing, Nothing)
                End If
            End If
        End If

        Return Wynik
    End Function

    ''' <summary>
    ''' Loads a symbol and writes the name text, the symbol label, LkhIdWybr and LkhSymbol. It
    ''' returns True only when kh_id, adr_nazwa and kh_symbol are all non-null. When nothing is
    ''' found, the text and the label are cleared and the id goes back to -1, but LkhSymbol keeps
    ''' its old value. A row with a null adr_nazwa still sets LkhIdWybr, but it blanks the text and
    ''' returns False without storing the symbol.
    ''' </summary>
    Public Function wpisz_dane_kh(ByVal SzukanySymbolKh As String) As Boolean


        Dim Wynik As Boolean = True


        If Not Linited Then
            LkhIdWybr = -1
            Wynik = False
            Exit Function
        End If
        Dim R_kh As DataRow = ZaladujFirmeSymbol(SzukanySymbolKh)


        If R_kh IsNot Nothing Then

            If Wynik = True AndAlso Not IsDBNull(R_kh.Item("kh_id")) AndAlso Not R_kh.Item("kh_id") Is Nothing Then
                LkhIdWybr = CType(R_kh.Item("kh_id"), Integer)
            Else
                Wynik = False
            End If

            If Not IsDBNull(R_kh.Item("adr_nazwa")) AndAlso Not R_kh.Item("adr_nazwa") Is Nothing Then
                Lsb_Nazwa.Text = CType(R_kh.Item("adr_nazwa"), String)
            Else
                Lsb_Nazwa.Text = ""
                Wynik = False
            End If

            If Wynik = True AndAlso Not IsDBNull(R_kh.Item("kh_symbol")) AndAlso Not R_kh.Item("kh_symbol") Is Nothing Then
                ' The symbol is stored as it was searched, not as read from the kh_symbol column.
                LkhSymbol = SzukanySymbolKh
                If Lsb_Symbol IsNot Nothing Then
                    Lsb_Symbol.Text = LkhSymbol
                    Lsb_Symbol.Visible = True
                End If
            Else
                If Lsb_Symbol IsNot Nothing Then _
                        Lsb_Symbol.Text = ""
                Wynik = False
            End If
        Else
            Lsb_Nazwa.Text = ""
            If Lsb_Symbol IsNot Nothing Then _
                Lsb_Symbol.Text = ""
            Wynik = False
            LkhIdWybr = -1
        End If

        Return Wynik
    End Function


End Class
