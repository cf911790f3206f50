Imports System.Data.SqlClient

Public Class ComboMenuBox

	''' <summary>
	''' LinkLabel z zestawu kontrolek
	''' </summary>
	Private Llnk As LinkLabel = Nothing
	''' <summary>
	''' Menu z zestawu kontrolek
	''' </summary>
	Private LMnu As ContextMenuStrip = Nothing

	''' <summary>
	''' Wybrane ID z lewego menu
	''' </summary>
	Private LWybranyId As Integer = -2
	''' <summary>
	''' Wybrana nazwa z lewego menu
	''' </summary>
	Private LWybranaNazwa As String = ""
	''' <summary>
	''' TRUE kiedy jeszcze nie wybrano ŻADNEJ opcji
	''' </summary>
	Private LCzekaNaWybor As Boolean = True
	''' <summary>
	''' Jeżeli Niktórz opcji jest wybrany to TRUE
	''' </summary>
	Private LOpcjaDowolny As Boolean = False
	''' <summary>
	''' Nazwa opcji dowolny, które można zmienć
	''' </summary>
	Private LOpcjaDowolnyNazwa As String = "(dowolny)"
	''' <summary>
	''' Jeżeli wybrano "BRAK" to TRUE
	''' </summary>
	Private LOpcjaBrak As Boolean = False
	''' <summary>
	''' Nazwa opcji BRAK, które można zmienć
	''' </summary>
	Private LOpcjaBrakNazwa As String = "(brak)"

	''' <summary>
	''' True - Menu ma opcje DOWOLNY (można mieć wiele wybrani w sobie lub nie mieć wybrane nic)
	''' </summary>
	Private LCzyJestOpcjaDowolny As Boolean = False
	''' <summary>
	''' True - Menu ma opcje BRAK (w jakimś polu w DB są tylko dwie wartości: ustawiony jakies ID (a więc nazwa) i BRAK - stąd można mieć tylko 1 wybrana nazwę)
	''' </summary>
	Private LCzyJestOpcjaBrak As Boolean = False

	Private LInited As Boolean = False

	''' <summary>
	''' Caption captured at Init; CzyscWybor restores it when nothing is selected.
	''' </summary>
	Private LPierwotnyTekstLinka As String = ""

	Private MnuDowolny As ToolStripMenuItem = Nothing
	Private MnuBrak As ToolStripMenuItem = Nothing
	Private ToolStripSeparator1 As ToolStripSeparator = Nothing

	''' <summary>
	''' Jeżeli data inited to True jak nie to false
	''' </summary>
	Public ReadOnly Property Zainicjowany As Boolean
		Get
			Return LInited
		End Get
	End Property

	''' <summary>
	''' Zwraca true/false jeżeli nikt z opcji nie jest wybrany
	''' </summary>
	Public ReadOnly Property CzekaNaWybor As Boolean
		Get
			Return LCzekaNaWybor
		End Get
	End Property

	''' <summary>
	''' Wybrana listboxem menu ID
	''' </summary>
	Public ReadOnly Property WybraneId As Integer
		Get
			Return LWybranyId
		End Get
	End Property

	''' <summary>
	''' Wybrana listboxem menu nazwa
	''' </summary>
	Public ReadOnly Property WybranaNazwa As String
		Get
			Return LWybranaNazwa
		End Get
	End Property

	''' <summary>
	''' Zwraca True jeżeli jest wybrany DOWOLNY
	''' </summary>
	Public ReadOnly Property WybranaOpcjaDowolny As Boolean
		Get
			Return LOpcjaDowolny
		End Get
	End Property

	''' <summary>
	''' Zwraca True jeżeli jest wybrany BRAK
	''' </summary>
	Public ReadOnly Property WybranaOpcjaBrak As Boolean
		Get
			Return LOpcjaBrak
		End Get
	End Property

	''' <summary>
	''' Zwraca string jako listę ID (z przecinkami) takimi jakie są listboxie, np: "4, 3, 912, 8545". Można użyć w zdaniu IN(...) jako część SQLa do grupowania
	''' </summary>
	Public ReadOnly Property WszystkieIdSQLStr As String
		Get
			WszystkieIdSQLStr = ""

			If LInited = False Then Exit Property

			' Ids are listed in the order they were added. DOWOLNY and BRAK are never included.
			' Example: items 4, 3, 912 give "4, 3, 912". The result is empty before Init or when
			' there are no items.
			For Lp As Integer = 0 To LPoz.Count - 1
				WszystkieIdSQLStr +=
					IIf(WszystkieIdSQLStr.Length = 0, "", ", ") +
					LPoz(Lp).Id.ToString()
			Next
		End Get
	End Property

	''' <summary>
	''' Zwraca tablicę wszystkich ID z menu
	''' </summary>
	Public ReadOnly Property WszystkieID As Integer()
		Get
			WszystkieID = {}

			If LInited = False Then Exit Property

			' The result is empty before Init.
			For Lp As Integer = 0 To LPoz.Count - 1
				Array.Resize(WszystkieID, Lp + 1)
				WszystkieID(Lp) = LPoz(Lp).Id
			Next
		End Get
	End Property

	''' <summary>
	''' Zwraca wszystkie ID rozdzielone znakiem Chr(253), można użyć .Split(Chr(253)) do wyciągnięcia ich w liście
	''' </summary>
	Public ReadOnly Property WszystkieIdStrToSplit As String
		Get
			WszystkieIdStrToSplit = ""

			' No LInited check here; before Init LPoz is empty, so the result is "".
			For Lp As Integer = 0 To LPoz.Count - 1
				WszystkieIdStrToSplit +=
					IIf(WszystkieIdStrToSplit.Length = 0, "", Chr(253)) +
					LPoz(Lp).Id.ToString()
			Next
		End Get
	End Property

	Public Property Visible As Boolean
		Get
			' Llnk is set only by Init, so this property needs Init to have run first.
			Visible = Llnk.Visible
		End Get
		Set
			Llnk.Visible = Value
		End Set
	End Property

	''' <summary>
	''' Zdarzenie wywoływane gdy player wybiera inną pozycję z menu
	''' </summary>
	Public Event PoZmianieWyboru()

	''' <summary>
	''' Uruchamianie procedury po kliknięciu jakiejś pozycji
	''' </summary>
	Private ProcToRunAfterClick As EventHandler = Nothing

	''' <summary>
	''' Dodaje procedurę którą trzeba odpalić zaraz po wybraniu jakiejś pozycji
	''' </summary>
	Public Sub DodajUruchomienieProceduryPoZmianieWyboru(AddressOfProcedure As EventHandler)
		' Only one procedure is kept; a new call replaces the previous one. It is invoked with
		' this object as sender and Nothing as arguments.
		ProcToRunAfterClick = AddressOfProcedure
	End Sub

	''' <summary>
	''' LPoz and LDodane hold the same Ids in the same order and are cleared together.
	''' </summary>
	Private ReadOnly LPoz As New List(Of SMenuIitem)
	Private ReadOnly LDodane As New List(Of Integer)
	Private LCzcionkaLinku As Single = -1
	Private Structure SMenuIitem
		Dim Id As Integer

#Disable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Nazwa
		Dim Nazwa As String
#Enable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Nazwa

#Disable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Skrot
		Dim Skrot As String
#Enable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Skrot

		Dim MnuPoz As ToolStripMenuItem
	End Structure

	Public Class cMenuItemPoz
		''' <summary>
		''' Lists passed to Dodaj skip items with this default Id or any lower value.
		''' </summary>
		Public Id As Integer = -1999999999

#Disable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Nazwa
		Public Nazwa As String = ""
#Enable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Nazwa

#Disable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Skrot
		Public Skrot As String = ""
#Enable Warning IDE1006 ' Style Naming Rule Violation: Naming rule violation: These words must not contain lower case characters: Skrot

		Public Sub New(IdNazwy As Integer, sNazwa As String, Optional sSkrot As String = "")
			Id = IdNazwy
			Nazwa = sNazwa
			Skrot = sSkrot
		End Sub
	End Class

	''' <summary>
	''' Rozwijalne menu z wybranymi opcjami, opcja - nie wybierz niczego
	''' </summary>
	''' <param name="SqlConn">Połączenia z SQL</param>
	''' <param name="SqlString">String który ma zawierać kolumny PoleId i PoleNazwa, np: "select ID, Nazwa, from Slowniki"</param>
	''' <param name="PoleId">Nazwa kolumny w SQL dla pola ID, np: "ID"</param>
	''' <param name="PoleNazwa">Nazwa kolumny w SQL dla pole Nazwa, np: "Nazwa"</param>
	''' <returns></returns>
	Public Function Dodaj(SqlConn As SqlConnection, SqlString As String, PoleId As String, PoleNazwa As String,
						  Optional WybierzPozycje As Integer = -2, Optional ByVal trans As SqlTransaction = Nothing,
						  Optional ByVal PoleSkrotu As String = "") As Boolean
		Dim DT As New DataTable
		Dim LOK As Boolean

		If LInited = False Then Return False

		' When the query fails, the menu is left unchanged and False is returned.
		LOK = sql_Select(SqlConn, True, DT, SqlString, "Błąd odczytu danych z SQL do wypełnienia ComboMenuBox", trans, 1500, Nothing)

		If LOK = True Then LOK = Dodaj(DT, PoleId, PoleNazwa, WybierzPozycje, PoleSkrotu)

		Return LOK
	End Function

	''' <summary>
	''' Rozwijalne menu z wybranymi opcjami, opcja - nie wybierz niczego
	''' </summary>
	''' <param name="DataRows">Tabela w formacie DataTable z kolumnami</param>
	''' <param name="PoleId">Nazwa kolumny w SQL dla pola ID, np: "ID"</param>
	''' <param name="PoleNazwa">Nazwa kolumny w SQL dla pole Nazwa, np: "Nazwa"</param>
	''' <returns></returns>
	Public Function Dodaj(DataRows() As DataRow, PoleId As String, PoleNazwa As String,
						  Optional WybierzPozycje As Integer = -2, Optional ByVal PoleSkrotu As String = "") As Boolean
		Dim LOK As Boolean = True
		Dim ListMenu As New List(Of cMenuItemPoz)
		Dim e As Exception

		If LInited = False Then Return False

		' If any row lacks a column or has a value that cannot convert, nothing from this call is
		' added and False is returned.
		Try
			For Each r As DataRow In DataRows
				ListMenu.Add(New cMenuItemPoz(r(PoleId), r(PoleNazwa), If(String.IsNullOrEmpty(PoleSkrotu), "", r(PoleSkrotu))))
			Next
		Catch e

			LOK = False
		End Try

		If LOK = True Then LOK = Dodaj(ListMenu, WybierzPozycje)
		Return LOK
	End Function

	''' <summary>
	''' Rozwijalne menu z wybranymi opcjami, opcja - nie wybierz niczego
	''' </summary>
	''' <param name="DT">Tabela w formacie DataTable z kolumnami</param>
	''' <param name="PoleId">Nazwa kolumny w SQL dla pola ID, np: "ID"</param>
	''' <param name="PoleNazwa">Nazwa kolumny w SQL dla pole Nazwa, np: "Nazwa"</param>
	''' <returns></returns>
	Public Function Dodaj(DT As DataTable, PoleId As String, PoleNazwa As String,
						  Optional WybierzPozycje As Integer = -2, Optional ByVal PoleSkrotu As String = "") As Boolean
		Dim LOK As Boolean

		LOK = Dodaj(DT.Select, PoleId, PoleNazwa, WybierzPozycje, PoleSkrotu)

		Return LOK
	End Function

	''' <summary>
	''' Dodawanie listy obiektów w formacie List(Of String)
	''' </summary>
	''' <param name="StartoweId"></param>
	''' Odpoweidnik ID od Listy, zaczynając od tego ID...
	''' <param name="Nazwy"></param>
	''' Lista opcji
	''' <param name="WybierzPozycje"></param>
	''' Tutaj możliwe opcje (nie trzeba podawać): 1) Nie podawać nic, 2) -1 wybiera dowolny, 3) 0 - wybiera ID = 0 (ale wtedy nie może być na liście ID = 0), 4) Poadwaś dowolny ID (z listy StartoweId + IteminListZero)
	''' <returns></returns>
	Public Function Dodaj(Nazwy As List(Of String), Optional StartoweId As Integer = 1, Optional WybierzPozycje As Integer = -2) As Boolean
		Return Dodaj(Nazwy.ToArray, StartoweId, WybierzPozycje)
	End Function

	''' <summary>
	''' Dodawanie listy obiektów w formacie String*
	''' </summary>
	''' <param name="StartoweId"></param>
	''' Odpoweidnik ID od Listy, zaczynając od tego ID...
	''' <param name="Nazwa"></param>
	''' Lista opcji
	''' <param name="WybierzPozycje"></param>
	''' Tutaj możliwe opcje (nie trzeba podawać): 1) Nie podawać nic, 2) -1 wybiera dowolny, 3) 0 - wybiera ID = 0 (ale wtedy nie może być na liście ID = 0), 4) Poadwaś dowolny ID (z listy StartoweId + IteminListZero)
	''' <returns></returns>
	Public Function Dodaj(Nazwa() As String, Optional StartoweId As Integer = 1, Optional WybierzPozycje As Integer = -2) As Boolean
		Dim TabPoz As New List(Of cMenuItemPoz)

		' Starting at 1 or higher keeps generated Ids clear of 0 and -1. Example: {"A","B","C"}
		' from 1 gives Ids 1, 2, 3.
		If LInited = False OrElse StartoweId < 1 Then Return False

		For Each N As String In Nazwa
			TabPoz.Add(New cMenuItemPoz(StartoweId, N))
			StartoweId += 1
		Next

		Return Dodaj(TabPoz, WybierzPozycje)
	End Function

	''' <summary>
	''' Dodawanie listy obiektów w formacie List(Of cMenuItemPoz)
	''' </summary>
	''' <param name="lPozycjeMenu"></param>
	''' Tabela z listą pozycji menu List (Of cMenuItemPoz)
	''' <param name="WybierzPozycje"></param>
	''' Tutaj możliwe opcje (nie trzeba podawać): 1) Nie podawać nic, 2) -1 wybiera dowolny, 3) 0 - wybiera ID = 0 (ale wtedy nie może być na liście ID = 0), 4) Poadwaś dowolny ID (z listy StartoweId + IteminListZero)
	''' <returns></returns>
	Public Function Dodaj(lPozycjeMenu As List(Of cMenuItemPoz), Optional WybierzPozycje As Integer = -2) As Boolean
		Dim LOK As Boolean = True
		Dim MnuPoz As New List(Of ToolStripMenuItem)

		If LInited = False Then Return False

		' Ids reserved for the special options (0 with BRAK, -1 with DOWOLNY), Ids already added,
		' and Ids at or below -1999999999 are skipped without an error. Only the remaining items
		' are added.
		For Each p As cMenuItemPoz In lPozycjeMenu
			'Sprawdzanie czy Id nie jest BRAK (0)
			If (p.Id = 0 AndAlso LCzyJestOpcjaBrak = True) _
			Or (p.Id = -1 AndAlso LCzyJestOpcjaDowolny = True) Then
			ElseIf LDodane.Contains(p.Id) = True Then
			ElseIf p.Id <= -1999999999 Then
			Else
				Dim NowaPozycja As New SMenuIitem With {.Id = p.Id,
												 .Nazwa = p.Nazwa,
												 .Skrot = p.Skrot,
												 .MnuPoz = New ToolStripMenuItem
												}

				If LCzcionkaLinku > 0 Then NowaPozycja.MnuPoz.Font = New Drawing.Font(NowaPozycja.MnuPoz.Font.Name, LCzcionkaLinku, FontStyle.Regular)
				NowaPozycja.MnuPoz.Name = p.Nazwa
				NowaPozycja.MnuPoz.Size = New System.Drawing.Size(163, 22)
				NowaPozycja.MnuPoz.Text = p.Nazwa
				NowaPozycja.MnuPoz.Tag = p.Id

				LDodane.Add(p.Id)
				LPoz.Add(NowaPozycja)
				MnuPoz.Add(NowaPozycja.MnuPoz)
			End If
		Next

		LMnu.Items.AddRange(MnuPoz.ToArray)

		' Handlers are removed and then re-added on every item, so items from earlier calls never
		' get two Click subscriptions. Any item, old or new, whose Id equals WybierzPozycje
		' becomes the selection.
		For Each LPoz1 As SMenuIitem In LPoz
			RemoveHandler LPoz1.MnuPoz.Click, AddressOf MnuPoz_Click
			AddHandler LPoz1.MnuPoz.Click, AddressOf MnuPoz_Click
			If LPoz1.Id = WybierzPozycje Then MnuPoz_Click(LPoz1.MnuPoz, Nothing)
		Next
		' WybierzPozycje 0 or -1 cannot match any list item when that special option is on,
		' because such Ids were skipped, so the special option is selected here instead.
		If LOK = True AndAlso WybierzPozycje = 0 AndAlso LCzyJestOpcjaBrak = True Then WybierzBrak()
		If LOK = True AndAlso WybierzPozycje = -1 AndAlso LCzyJestOpcjaDowolny = True Then WybierzDowolny()

		Return LOK
	End Function

	''' <summary>
	''' Dodawanie pojedyńczej pozycji, jeżeli ma już daną nazwę to NIE doda! Jeżeli pozycja jest dodana pwinien jej ID być DUŻE NA PLUS!!!
	''' </summary>
	''' <param name="Nazwa"></param>
	''' <param name="IdNazwy"></param>
	''' <param name="WybierzNazwe"></param>
	''' <param name="IkonaNazwy"></param>
	''' <returns></returns>
	Public Function Dodaj(Nazwa As String, IdNazwy As Integer, Optional WybierzNazwe As Boolean = False,
						  Optional IkonaNazwy As Drawing.Bitmap = Nothing, Optional SkrotNazwy As String = "") As Boolean
		Dim MenuNowaPozycja As New SMenuIitem

		If LInited = False Then Return False

		' Duplicates are checked by Id only; two items may share a name. Reserved or duplicate Ids
		' return False and add nothing.
		If (IdNazwy = 0 AndAlso LCzyJestOpcjaBrak = True) _
		Or (IdNazwy = -1 AndAlso LCzyJestOpcjaDowolny = True) Then
			Return False
		ElseIf LDodane.Contains(IdNazwy) = True Then
			Return False
		End If

		MenuNowaPozycja.Id = IdNazwy
		MenuNowaPozycja.Nazwa = Nazwa
		MenuNowaPozycja.Skrot = SkrotNazwy
		MenuNowaPozycja.MnuPoz = New ToolStripMenuItem

		If LCzcionkaLinku > 0 Then MenuNowaPozycja.MnuPoz.Font = New Drawing.Font(MenuNowaPozycja.MnuPoz.Font.Name, LCzcionkaLinku, FontStyle.Regular)
		MenuNowaPozycja.MnuPoz.Name = Nazwa
		MenuNowaPozycja.MnuPoz.Size = New System.Drawing.Size(163, 22)
		MenuNowaPozycja.MnuPoz.Text = Nazwa
		MenuNowaPozycja.MnuPoz.Tag = IdNazwy
		LDodane.Add(IdNazwy)

		LMnu.Items.AddRange(New ToolStripItem() {MenuNowaPozycja.MnuPoz})
		If IkonaNazwy IsNot Nothing Then MenuNowaPozycja.MnuPoz.Image = IkonaNazwy

		RemoveHandler MenuNowaPozycja.MnuPoz.Click, AddressOf MnuPoz_Click
		AddHandler MenuNowaPozycja.MnuPoz.Click, AddressOf MnuPoz_Click

		LPoz.Add(MenuNowaPozycja)
		' The item is already in LPoz here, so MenuCheck can find its Skrot.
		If WybierzNazwe = True Then MnuPoz_Click(MenuNowaPozycja.MnuPoz, Nothing)

		Return True
	End Function

	Public Sub Czysc()
		' Only list items are removed. The DOWOLNY and BRAK entries and the separator stay in the
		' menu. A failure on one item is ignored so the rest are still removed.
		For Each LPoz1 As SMenuIitem In LPoz
			Try
				RemoveHandler LPoz1.MnuPoz.Click, AddressOf MnuPoz_Click

				LMnu.Items.Remove(LPoz1.MnuPoz)
				Application.DoEvents()
				LPoz1.MnuPoz.Dispose()
			Catch ex As Exception

			End Try
		Next

		LDodane.Clear()
		LPoz.Clear()

		' After clearing, the selection falls back to DOWOLNY if it exists, else BRAK, else
		' nothing (Id -2).
		If LCzyJestOpcjaDowolny = True Then
			WybierzDowolny()
		ElseIf LCzyJestOpcjaBrak = True Then
			WybierzBrak()
		Else
			CzyscWybor()
		End If
	End Sub

	''' <summary>
	''' Czyszczenie tekstu linku i ustawianie wybranych na nic
	''' </summary>
	Public Sub CzyscWybor()
		If Llnk IsNot Nothing Then Llnk.Text = LPierwotnyTekstLinka
		' -2 marks that no option is selected; -1 and 0 are used by DOWOLNY and BRAK.
		LWybranyId = -2
		LWybranaNazwa = ""
		LCzekaNaWybor = True
		LOpcjaDowolny = False
		LOpcjaBrak = False
		If LMnu IsNot Nothing AndAlso LMnu.Tag IsNot Nothing Then CType(LMnu.Tag, ToolStripMenuItem).Checked = False
		If LMnu IsNot Nothing Then LMnu.Tag = Nothing
	End Sub

	Private Sub DodajOpcjaDowolny()
		If LCzyJestOpcjaDowolny Then
			MnuDowolny = New ToolStripMenuItem()
			If LCzcionkaLinku > 0 Then MnuDowolny.Font = New Drawing.Font(MnuDowolny.Font.Name, LCzcionkaLinku, FontStyle.Regular)
			LMnu.Items.AddRange(New ToolStripItem() {MnuDowolny})
			MnuDowolny.Name = "MnuDowolny"
			MnuDowolny.Size = New System.Drawing.Size(163, 22)
			MnuDowolny.Text = LOpcjaDowolnyNazwa
			RemoveHandler MnuDowolny.Click, AddressOf MnuDowolny_Click
			AddHandler MnuDowolny.Click, AddressOf MnuDowolny_Click
		End If
	End Sub

	Private Sub DodajOpcjaBrak()
		If LCzyJestOpcjaBrak Then
			MnuBrak = New ToolStripMenuItem()
			If LCzcionkaLinku > 0 Then MnuBrak.Font = New Drawing.Font(MnuBrak.Font.Name, LCzcionkaLinku, FontStyle.Regular)
			LMnu.Items.AddRange(New ToolStripItem() {MnuBrak})
			MnuBrak.Name = "MnuBrak"
			MnuBrak.Size = New System.Drawing.Size(163, 22)
			MnuBrak.Text = LOpcjaBrakNazwa
			RemoveHandler MnuBrak.Click, AddressOf MnuBrak_Click
			AddHandler MnuBrak.Click, AddressOf MnuBrak_Click
		End If
	End Sub

	''' <summary>
	''' Inicjalizacja
	''' </summary>
	''' <param name="LinkLabelWinForm">Kontrolka linkbox z Windows Form</param>
	''' <param name="CzyJestOpcjaDowolny">Czy użytkownik może mieć wybraną opcje (dowolny)?</param>
	''' <param name="CzyJestOpcjaBrak">Czy użytkownik ma opcje (brak)?</param>
	''' <param name="CzcionkaLinku">Czcionka jest zgodna z czcionką LinkLabel i zostaje proporcjonalnie ustawiana tam i powstałych w tej kontrolce pozycji</param>
	Public Function Init(LinkLabelWinForm As LinkLabel, Optional CzyJestOpcjaDowolny As Boolean = False, Optional NazwaOpcjiDowolny As String = "(dowolny)",
						 Optional CzyJestOpcjaBrak As Boolean = False, Optional NazwaOpcjiBrak As String = "(brak)", Optional CzcionkaLinku As Boolean = False) As Boolean
		Dim LOK As Boolean = True

		' The link's font size is stored once and applied to every menu item created later,
		' including DOWOLNY and BRAK.
		If CzcionkaLinku = True Then LCzcionkaLinku = LinkLabelWinForm.Font.Size

		' A repeated Init starts over: the old menu with its items goes, and so do the old Ids and options.
		If LMnu IsNot Nothing Then LMnu.Dispose()
		LPoz.Clear()
		LDodane.Clear()
		LCzyJestOpcjaDowolny = False
		LCzyJestOpcjaBrak = False

		'ContextMenuStrip1
		LMnu = New System.Windows.Forms.ContextMenuStrip()
		Llnk = LinkLabelWinForm

		LPierwotnyTekstLinka = Llnk.Text

		Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline
		Llnk.ActiveLinkColor = System.Drawing.SystemColors.Highlight
		Llnk.AutoSize = True
		Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline
		Llnk.LinkColor = System.Drawing.SystemColors.WindowText
		Llnk.MinimumSize = New System.Drawing.Size(0, 20)

		LMnu.SuspendLayout()
		LMnu.Items.Clear()

		' DOWOLNY is added first, then BRAK, then the separator, so list items added later always
		' appear below them.
		If CzyJestOpcjaDowolny = True Then
			LOpcjaDowolnyNazwa = NazwaOpcjiDowolny
			LCzyJestOpcjaDowolny = True

			DodajOpcjaDowolny()
		End If

		If CzyJestOpcjaBrak = True Then
			LOpcjaBrakNazwa = NazwaOpcjiBrak
			LCzyJestOpcjaBrak = True

			DodajOpcjaBrak()
		End If

		If CzyJestOpcjaBrak = True Or CzyJestOpcjaDowolny = True Then
			ToolStripSeparator1 = New ToolStripSeparator()
			LMnu.Items.AddRange(New ToolStripItem() {ToolStripSeparator1})
			ToolStripSeparator1.Name = "ToolStripSeparator1"
			ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
		End If

		' Removing before adding keeps a repeated Init from attaching a second click handler to
		' the same link.
		RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
		AddHandler Llnk.LinkClicked, AddressOf lnk_click

		LMnu.Size = New System.Drawing.Size(164, 286)
		LMnu.ResumeLayout(False)
		' Tag is the currently checked item; Nothing means no item is checked yet.
		LMnu.Tag = Nothing

		' Init always succeeds; every Dodaj and selection method returns False until it has run.
		LInited = LOK

		Return LOK
	End Function

	''' <summary>
	''' Wybierz pozycję DOWOLNY
	''' </summary>
	Public Function WybierzDowolny() As Boolean
		Return WybierzOpcjeID(-1)
	End Function

	''' <summary>
	''' Wybierz pozycję BRAK
	''' </summary>
	Public Function WybierzBrak() As Boolean
		Return WybierzOpcjeID(0)
	End Function

	''' <summary>
	''' Wybieranie opcji po ID
	''' </summary>
	''' <param name="IdNazwy">Nazwa ID dla MnuDowolny = -1 (jeżeli jest opcja dowolny inicjalizowana), MnuBrak = 0 (jeżęli jest opcja BRAK inicjalizowana)</param>
	Public Function WybierzOpcjeID(IdNazwy As Integer) As Boolean
		Dim LOK As Boolean = True

		If LInited = False Then Return False

		If IdNazwy = -1 AndAlso LCzyJestOpcjaDowolny = True Then
			MnuDowolny_Click(MnuDowolny, Nothing)
		ElseIf IdNazwy = 0 AndAlso LCzyJestOpcjaBrak = True Then
			MnuBrak_Click(MnuBrak, Nothing)
		Else
			LOK = False
			' Returns False and leaves the selection unchanged when no item has this Id.
			For Each LPoz1 As SMenuIitem In LPoz
				If LPoz1.Id = IdNazwy Then
					MnuPoz_Click(LPoz1.MnuPoz, Nothing)
					LOK = True
					Exit For
				End If
			Next
		End If

		Return LOK
	End Function

	''' <summary>
	''' Wybieranie opcji po Nazwie (stringu)
	''' </summary>
	''' <param name="Nazwa">Nazwa opcji, np.: "Wszystkie", "Konkretna klasa"</param>
	Public Function WybierzOpcjeNazwa(Nazwa As String) As Boolean
		Dim LOK As Boolean = True

		If LInited = False OrElse String.IsNullOrEmpty(Nazwa) Then Return False

		' Special option names must match exactly, including case. List names match ignoring case
		' in the current culture, and the first match wins.
		If Nazwa.Equals(LOpcjaDowolnyNazwa) AndAlso LCzyJestOpcjaDowolny = True Then
			MnuDowolny_Click(MnuDowolny, Nothing)
		ElseIf Nazwa.Equals(LOpcjaBrakNazwa) AndAlso LCzyJestOpcjaBrak = True Then
			MnuBrak_Click(MnuBrak, Nothing)
		Else
			LOK = False
			For Each LPoz1 As SMenuIitem In LPoz
				If LPoz1.Nazwa.Equals(Nazwa, StringComparison.CurrentCultureIgnoreCase) Then
					MnuPoz_Click(LPoz1.MnuPoz, Nothing)
					LOK = True
					Exit For
				End If

			Next
		End If

		Return LOK
	End Function

	Public Sub Zakoncz()
		If LInited = False Then Exit Sub

		' The callback is cleared first, so the selection reset inside Czysc does not run it.
		' PoZmianieWyboru is still raised.
		ProcToRunAfterClick = Nothing

		' Czysc runs while LInited is still True; WybierzDowolny and WybierzBrak return without
		' selecting once it is False.
		Czysc()

		If LCzyJestOpcjaDowolny = True Then RemoveHandler MnuDowolny.Click, AddressOf MnuDowolny_Click
		If LCzyJestOpcjaBrak = True Then RemoveHandler MnuBrak.Click, AddressOf MnuBrak_Click
		RemoveHandler Llnk.LinkClicked, AddressOf lnk_click

		LInited = False
	End Sub


	Private Sub lnk_click(sender As Object, e As LinkLabelLinkClickedEventArgs)
		Dim lnk As LinkLabel = DirectCast(sender, LinkLabel)
		' The menu opens directly under the link's bottom edge.
		LMnu.Show(lnk, 0, lnk.Height)
	End Sub

	''' <summary>
	''' Otwieranie MENU
	''' </summary>
	Private Sub MenuCheck(MenuPoz As ToolStripMenuItem, text As String)
		Try
			Dim Menu As ContextMenuStrip
			Dim Id As Integer
			Dim MaxSize As Size
			Dim Nazwa As String
			Dim LacznaSzerokosc As Integer

			If MenuPoz IsNot Nothing Then
				' Menu is the menu that owns the item, not the field LMnu. Its Tag holds the one
				' checked item, so the previous check can be cleared.
				Menu = CType(MenuPoz.Owner, ContextMenuStrip)
				If Menu.Tag IsNot Nothing Then
					CType(Menu.Tag, ToolStripMenuItem).Checked = False
				End If
				MenuPoz.Checked = True
				Menu.Tag = MenuPoz

				If text IsNot Nothing AndAlso String.IsNullOrEmpty(text) = False Then
					Nazwa = text
				Else
					Nazwa = MenuPoz.Text
				End If

				' The limit comes from MaximumSize.Width when set; otherwise it is the parent's
				' width minus the link's X and a 20 px margin, e.g. 300 - 100 - 20 = 180. With no
				' parent, 999999 keeps the full caption. The limit is never below the link's
				' current width.
				MaxSize = Llnk.MaximumSize

				If MaxSize.Width > 0 Then
					LacznaSzerokosc = MaxSize.Width
				Else
					If Llnk.Parent IsNot Nothing Then
						LacznaSzerokosc = Llnk.Parent.Width - Llnk.Location.X - 20
					Else
						LacznaSzerokosc = 999999
					End If

					If LacznaSzerokosc < Llnk.Size.Width Then LacznaSzerokosc = Llnk.Size.Width
				End If

				' Clearing MaximumSize lets AutoSize measure the whole caption. The saved size is
				' restored afterwards.
				Llnk.MaximumSize = New System.Drawing.Size(0, 0)

				Llnk.Text = Nazwa & " ▼"

				' When the full caption is too wide, the item's Skrot is shown instead if it has
				' one. WybranaNazwa still holds the full name.
				If Llnk.Width > LacznaSzerokosc Then
					Id = DirectCast(MenuPoz.Tag, Integer)
					For Each P In LPoz
						If P.Id = Id AndAlso String.IsNullOrEmpty(P.Skrot) = False Then
							Nazwa = P.Skrot
						End If
					Next
				End If

				Llnk.Text = Nazwa & " ▼"
				Llnk.MaximumSize = MaxSize
			End If

			' Any exception in this block, including one from a PoZmianieWyboru handler or the
			' callback, is caught here and not passed to the caller.
			LCzekaNaWybor = False

			' The event is raised before the registered procedure runs. Both also run on
			' selections made in code, not only on clicks.
			RaiseEvent PoZmianieWyboru()

			If ProcToRunAfterClick IsNot Nothing Then ProcToRunAfterClick.Invoke(Me, Nothing)
		Catch ex As Exception
		End Try

	End Sub

	''' <summary>
	''' Obsługa klikania na opcji DOWOLNY
	''' </summary>
	Private Sub MnuDowolny_Click(sender As Object, e As EventArgs)
		LWybranyId = -1
		LWybranaNazwa = LOpcjaDowolnyNazwa
		LOpcjaDowolny = True
		LOpcjaBrak = False

		MenuCheck(MnuDowolny, Nothing)
	End Sub

	''' <summary>
	''' Obsługa klikania na opcji BRAK
	''' </summary>
	Private Sub MnuBrak_Click(sender As Object, e As EventArgs)
		LWybranyId = 0
		LWybranaNazwa = LOpcjaBrakNazwa
		LOpcjaBrak = True
		LOpcjaDowolny = False

		MenuCheck(MnuBrak, Nothing)
	End Sub

	''' <summary>
	''' Obsługa klikania na opcji wybór konkretej pozycji
	''' </summary>
	Private Sub MnuPoz_Click(sender As Object, e As EventArgs)
		Dim Item As ToolStripMenuItem

		Item = CType(sender, ToolStripMenuItem)

		LOpcjaDowolny = False
		LOpcjaBrak = False
		' Tag holds the item's Id, set when the item was created.
		LWybranyId = DirectCast(Item.Tag, Integer)
		LWybranaNazwa = Item.Text

		MenuCheck(Item, Nothing)
	End Sub

End Class
