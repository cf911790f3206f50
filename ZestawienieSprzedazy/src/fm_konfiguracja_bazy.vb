Imports System.Data.SqlClient

''' <summary>
''' Wybór serwera SQL i bazy podmiotu. Uruchomiony przez wtyczkę COM dostaje dane połączenia w pierwszym
''' argumencie programu (&lt;hex&gt;TzG3) i nie pokazuje okna; w przeciwnym razie jest oknem dialogowym.
''' </summary>
Public Class fm_konfiguracja_bazy
    Inherits Form

    Public Enum RodzajUzyciaEnum
        GETITprogram
    End Enum

    Public Enum RodzajBazLoginEnum
        GtLogin
    End Enum

    Public Enum ZapiszWybranaBazeEnum
        NieZapisujWybranejBazy
    End Enum

    ''' <summary>
    ''' Set only in Init, from ParametryCOM's result: True means the plug-in argument was decoded,
    ''' the server answered, the subject was read and the user row was found.
    ''' </summary>
    Public com_dll As Boolean = False
    ''' <summary>
    ''' Stays -1 unless ParametryCOM reaches its end, where all four com_ fields are filled together
    ''' after every check has passed.
    ''' </summary>
    Public com_GTUserID As Integer = -1
    Public com_GTUserNazwiskoImie As String = ""
    Public com_GTUserPasswd As String = ""
    Public com_GTMagId As Integer = 0
    ''' <summary>
    ''' True after a successful plug-in start, or after OK connected and read the subject. Cancel
    ''' sets it False, and a failed OK also leaves it False.
    ''' </summary>
    Public fmResult As Boolean = False
    ''' <summary>
    ''' CzytajPodmiot writes SQLWybranyPodmiot and SQLWersjaBazy as soon as each query succeeds.
    ''' After a failed attempt they may hold values from a partial read.
    ''' </summary>
    Public SQLWybranyPodmiot As String = ""
    ''' <summary>
    ''' Index in lst_bazy in dialog mode; ParametryCOM sets it to 0 because no list item is chosen
    ''' then.
    ''' </summary>
    Public SQLIntWybranyPodmiot As Integer = 0
    Public SQLWybranaBaza As String = ""
    Public SQLServerLogin As String = ""
    Public SQLServerHaslo As String = ""
    Public SQLServerWinAuth As Boolean = False
    Public SQLServerNazwa As String = ""
    ''' <summary>
    ''' Parsed with Val in CzytajPodmiot, so "4310" gives 4310.
    ''' </summary>
    Public SQLWersjaBazy As Integer = 0

    ''' <summary>
    ''' ConnString reads server, authentication, login and password straight from these controls.
    ''' ParametryCOM therefore copies the decoded values into them before connecting.
    ''' </summary>
    Private txt_serwer As New TextBox With {.Location = New Point(130, 12), .Width = 250}
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to these controls.
    ''' </summary>
    Private WithEvents ch_winauth As New CheckBox With {.Location = New Point(130, 38), .Width = 250, .Text = "Autentykacja Windows"}
    Private txt_login As New TextBox With {.Location = New Point(130, 64), .Width = 250}
    Private txt_haslo As New TextBox With {.Location = New Point(130, 90), .Width = 250, .PasswordChar = "*"c}
    Private WithEvents bt_polacz As New Button With {.Location = New Point(130, 116), .Width = 250, .Text = "Połącz i pokaż bazy danych"}
    Private lst_bazy As New ListBox With {.Location = New Point(12, 170), .Size = New Size(368, 160)}
    Private WithEvents bt_ok As New Button With {.Location = New Point(224, 340), .Width = 75, .Text = "OK"}
    Private WithEvents bt_anuluj As New Button With {.Location = New Point(305, 340), .Width = 75, .Text = "Anuluj"}

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(392, 375)
        Me.Text = "Wybór bazy danych"
        Me.Controls.Add(New Label With {.Location = New Point(12, 15), .AutoSize = True, .Text = "Serwer SQL:"})
        Me.Controls.Add(New Label With {.Location = New Point(12, 67), .AutoSize = True, .Text = "Login:"})
        Me.Controls.Add(New Label With {.Location = New Point(12, 93), .AutoSize = True, .Text = "Hasło:"})
        Me.Controls.Add(New Label With {.Location = New Point(12, 150), .AutoSize = True, .Text = "Baza danych podmiotu:"})
        Me.Controls.AddRange(New Control() {txt_serwer, ch_winauth, txt_login, txt_haslo, bt_polacz, lst_bazy, bt_ok, bt_anuluj})
        ' Enter runs bt_ok_Click and Esc runs bt_anuluj_Click.
        Me.AcceptButton = bt_ok
        Me.CancelButton = bt_anuluj
    End Sub

    ''' <summary>
    ''' Odczytuje parametry przekazane przez wtyczkę COM. Gdy są poprawne i baza odpowiada, ustawia com_dll i
    ''' fmResult na True; bez nich (albo z błędnymi) zostaje okno dialogowe. False oznacza koniec programu.
    ''' </summary>
    Public Function Init(Owner As Form, RodzajUzycia As RodzajUzyciaEnum, RegProj As String, RegProjXml As String,
                         RodzajLogin As RodzajBazLoginEnum, Serwer As String, Login As String, Haslo As String,
                         WinAuth As Boolean, ZapiszBaze As ZapiszWybranaBazeEnum) As Boolean
        ' The caller's values fill the controls first; ParametryCOM overwrites them when the
        ' plug-in argument is present.
        Me.Text = RegProj & " - wybór bazy danych"
        txt_serwer.Text = Serwer
        txt_login.Text = Login
        txt_haslo.Text = Haslo
        ch_winauth.Checked = WinAuth

        ' Element 0 is the program path, so the plug-in data is in element 1.
        Dim args() As String = Environment.GetCommandLineArgs()
        ' Wykonaj sends the hex text and the suffix as one quoted argument. Argument parsing
        ' removes the quotes, so EndsWith sees the suffix.
        If args.Length > 1 AndAlso args(1).EndsWith("TzG3") Then
            ' Drops the last four characters, the suffix, and passes only the hex text.
            com_dll = ParametryCOM(args(1).Substring(0, args(1).Length - 4))
            ' Without the suffix both flags stay False, and the window is used as a dialog.
            fmResult = com_dll
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sloty: 0 magazyn, 1 uz_Id, 2 identyfikator, 3 hasło użytkownika, 4 WinAuth "1"/"0", 5 baza, 6 serwer,
    ''' 7 login SQL, 8 PassCode(hasło SQL).
    ''' </summary>
    Private Function ParametryCOM(HexParam As String) As Boolean
        Dim tab() As String
        Dim MagId, UserId As Integer
        Try
            ' Any exception thrown while decoding returns False, leaving the dialog with the
            ' caller's values. Wykonaj puts Chr(254) after each of nine values, so Split yields
            ' ten items, the last one empty.
            tab = Hex2Str(HexParam, 2).Split(Chr(254))
        Catch ex As Exception
            Return False
        End Try
        ' The length check guards the indexing up to tab(8). Slots 0 and 1 must parse as integers:
        ' "5" passes, while "" returns False.
        If tab.Length < 9 OrElse Not Integer.TryParse(tab(0), MagId) OrElse Not Integer.TryParse(tab(1), UserId) Then Return False

        ' Only the exact text "1" selects Windows authentication; "0" or anything else selects a
        ' SQL login.
        SQLServerWinAuth = (tab(4) = "1")
        SQLWybranaBaza = tab(5)
        SQLServerNazwa = tab(6)
        SQLServerLogin = tab(7)
        ' Wykonaj encodes slot 8 with PassCode; the result of PassDeCode is used as the SQL
        ' password.
        SQLServerHaslo = PassDeCode(tab(8))
        ' Gdy się nie uda, okno dialogowe startuje z tymi danymi.
        txt_serwer.Text = SQLServerNazwa
        ch_winauth.Checked = SQLServerWinAuth
        txt_login.Text = SQLServerLogin
        txt_haslo.Text = SQLServerHaslo

        Dim dt As New DataTable
        ' ConnString reads the controls filled just above, so those assignments must come first.
        Using conn As New SqlConnection(ConnString(SQLWybranaBaza))
            ' OrElse runs CzytajPodmiot only when the connection opened. Returning inside Using
            ' still disposes the connection.
            If Not Polacz(conn) OrElse Not CzytajPodmiot(conn) Then Return False
            If Not sql_Select(conn, True, dt, "SELECT uz_Imie, uz_Nazwisko FROM dbo.pd_Uzytkownik WHERE uz_Id=@id",
                              "Błąd odczytania użytkownika", Nothing, 30, New SqlParameter() {New SqlParameter("@id", UserId)}) Then Return False
        End Using
        ' Zero rows means the user number from slot 1 is not in this database.
        If dt.Rows.Count = 0 Then
            blad("Brak użytkownika o numerze " & UserId.ToString & " w bazie " & SQLWybranaBaza, Nothing, Nothing, Nothing)
            Return False
        End If

        com_GTMagId = MagId
        com_GTUserID = UserId
        com_GTUserPasswd = tab(3)
        ' Surname comes first. Trim removes the joining space when a part is empty: "Nowak" with
        ' an empty first name gives "Nowak".
        com_GTUserNazwiskoImie = (dt.Rows(0)("uz_Nazwisko").ToString & " " & dt.Rows(0)("uz_Imie").ToString).Trim
        SQLIntWybranyPodmiot = 0
        Return True
    End Function

    ''' <summary>
    ''' The builder assembles the keys; with Windows authentication no user or password is added.
    ''' The connect timeout is 15 seconds.
    ''' </summary>
    Private Function ConnString(Baza As String) As String
        Dim csb As New SqlConnectionStringBuilder With {.DataSource = txt_serwer.Text.Trim, .InitialCatalog = Baza,
                                                        .IntegratedSecurity = ch_winauth.Checked, .ConnectTimeout = 15}
        If Not ch_winauth.Checked Then
            csb.UserID = txt_login.Text.Trim
            ' Unlike the login, the password is not trimmed, so surrounding spaces are kept.
            csb.Password = txt_haslo.Text
        End If
        Return csb.ConnectionString
    End Function

    ''' <summary>
    ''' Reports the failure itself; the caller only sees False and disposes the connection.
    ''' </summary>
    Private Function Polacz(conn As SqlConnection) As Boolean
        Try
            conn.Open()
            Return True
        Catch ex As Exception
            blad("Nie udało się połączyć z serwerem SQL " & txt_serwer.Text.Trim, ex, Nothing, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>Nazwa podmiotu i wersja bazy z otwartego połączenia.</summary>
    Private Function CzytajPodmiot(conn As SqlConnection) As Boolean
        ' Two queries in order, subject name then version. Each returns False on a query error or
        ' an empty result.
        Dim dt As New DataTable
        If Not sql_Select(conn, True, dt, "SELECT TOP 1 pd_Nazwa FROM dbo.pd_Podmiot", "Błąd odczytania nazwy podmiotu", Nothing, 30, Nothing) Then Return False
        If dt.Rows.Count = 0 Then
            blad("Brak danych podmiotu w bazie " & conn.Database, Nothing, Nothing, Nothing)
            Return False
        End If
        SQLWybranyPodmiot = dt.Rows(0)(0).ToString
        dt = New DataTable
        If Not sql_Select(conn, True, dt, "SELECT TOP 1 wer_Numer FROM dbo.ins_Wersja", "Błąd odczytania wersji bazy danych", Nothing, 30, Nothing) Then Return False
        If dt.Rows.Count = 0 Then
            blad("Brak numeru wersji w bazie " & conn.Database, Nothing, Nothing, Nothing)
            Return False
        End If
        ' Val reads the leading number of the text and CInt converts it to Integer.
        SQLWersjaBazy = CInt(Val(dt.Rows(0)(0).ToString))
        Return True
    End Function

    ''' <summary>
    ''' Mirrors ConnString, which ignores login and password under Windows authentication.
    ''' </summary>
    Private Sub ch_winauth_CheckedChanged(sender As Object, e As EventArgs) Handles ch_winauth.CheckedChanged
        txt_login.Enabled = Not ch_winauth.Checked
        txt_haslo.Enabled = Not ch_winauth.Checked
    End Sub

    ''' <summary>
    ''' Lists databases through master. The list is cleared first, so a failed connection leaves it
    ''' empty.
    ''' </summary>
    Private Sub bt_polacz_Click(sender As Object, e As EventArgs) Handles bt_polacz.Click
        Dim dt As New DataTable
        lst_bazy.Items.Clear()
        Me.Cursor = Cursors.WaitCursor
        Using conn As New SqlConnection(ConnString("master"))
            If Polacz(conn) AndAlso sql_Select(conn, True, dt, "SELECT name FROM sys.databases ORDER BY name", "Błąd odczytania listy baz danych", Nothing, 30, Nothing) Then
                For Each r As DataRow In dt.Rows
                    lst_bazy.Items.Add(r("name").ToString)
                Next
            End If
        End Using
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub bt_ok_Click(sender As Object, e As EventArgs) Handles bt_ok.Click
        ' SelectedIndex is -1 when no database is selected.
        If lst_bazy.SelectedIndex < 0 Then
            blad("Nie wybrano bazy danych podmiotu", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        ' Connects to the selected database with the current control values and checks it by
        ' reading the subject.
        Using conn As New SqlConnection(ConnString(lst_bazy.SelectedItem.ToString))
            fmResult = Polacz(conn) AndAlso CzytajPodmiot(conn)
        End Using
        Me.Cursor = Cursors.Default
        ' On failure the dialog stays open for another try, and the connection fields below stay
        ' unchanged.
        If Not fmResult Then Exit Sub

        SQLIntWybranyPodmiot = lst_bazy.SelectedIndex
        SQLWybranaBaza = lst_bazy.SelectedItem.ToString
        SQLServerNazwa = txt_serwer.Text.Trim
        SQLServerWinAuth = ch_winauth.Checked
        ' Under Windows authentication the login and password are stored empty even if text was
        ' typed.
        SQLServerLogin = If(ch_winauth.Checked, "", txt_login.Text.Trim)
        SQLServerHaslo = If(ch_winauth.Checked, "", txt_haslo.Text)
        ' Setting DialogResult ends ShowDialog; Close also covers a window opened with Show.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        fmResult = False
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
