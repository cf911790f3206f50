Imports System.Data.SqlClient

''' <summary>
''' Logowanie użytkownika podmiotu (dbo.pd_Uzytkownik) przy uruchomieniu programu bez wtyczki COM. Hasło jest
''' porównywane wprost z uz_Haslo. fmResult &gt;= 0: zalogowano, -1: anulowano.
''' </summary>
Public Class GT_Login
    Inherits Form

    ''' <summary>
    ''' Stays -1 unless bt_ok_Click accepts the password and sets it to 0; bt_anuluj sets -1 again,
    ''' so a caller can test it after the dialog closes.
    ''' </summary>
    Public fmResult As Integer = -1
    ''' <summary>
    ''' These results keep their defaults until a password is accepted, and the caller reads them
    ''' only after the dialog closes.
    ''' </summary>
    Public GTUserId As Integer = -1
    Public GTNazwiskoImie As String = ""
    Public GTHaslo As String = ""
    Public GTMagazynId As Integer = 0
    Public GTKasaId As Integer = 0

    ''' <summary>
    ''' Rows keep the uz_Id order in which Init adds them to cmb_uzytkownik, so a combo index is
    ''' also a row index.
    ''' </summary>
    Private DtUzytkownicy As New DataTable
    Private cmb_uzytkownik As New ComboBox With {.Location = New Point(100, 12), .Width = 250, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private txt_haslo As New TextBox With {.Location = New Point(100, 42), .Width = 250, .PasswordChar = "*"c}
    Private WithEvents bt_ok As New Button With {.Location = New Point(194, 76), .Width = 75, .Text = "OK"}
    Private WithEvents bt_anuluj As New Button With {.Location = New Point(275, 76), .Width = 75, .Text = "Anuluj"}

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(362, 111)
        Me.Text = "Logowanie"
        Me.Controls.Add(New Label With {.Location = New Point(12, 15), .AutoSize = True, .Text = "Użytkownik:"})
        Me.Controls.Add(New Label With {.Location = New Point(12, 45), .AutoSize = True, .Text = "Hasło:"})
        Me.Controls.AddRange(New Control() {cmb_uzytkownik, txt_haslo, bt_ok, bt_anuluj})
        ' Enter runs bt_ok_Click and Esc runs bt_anuluj_Click.
        Me.AcceptButton = bt_ok
        Me.CancelButton = bt_anuluj
    End Sub

    ''' <summary>
    ''' Wczytuje aktywnych użytkowników; IdUzytkownika lub Identyfikator wybiera użytkownika na starcie.
    ''' False, gdy nie ma kogo zalogować (program kończy działanie).
    ''' </summary>
    Public Function Init(conn As SqlConnection, RegProjXml As String, WyborKasy As Boolean, IdUzytkownika As Integer, Identyfikator As String) As Boolean
        ' Init must run before the dialog is shown. Only users with uz_Status = 1 are loaded, and
        ' RegProjXml and WyborKasy are not read here.
        If Not sql_Select(conn, True, DtUzytkownicy, "SELECT uz_Id, uz_Identyfikator, uz_Imie, uz_Nazwisko, uz_Haslo FROM dbo.pd_Uzytkownik WHERE uz_Status = 1 ORDER BY uz_Id",
                          "Błąd odczytania listy użytkowników", Nothing, 30, Nothing) Then Return False
        If DtUzytkownicy.Rows.Count = 0 Then
            blad("Brak aktywnych użytkowników w bazie danych", Nothing, Nothing, Nothing)
            Return False
        End If
        For Each r As DataRow In DtUzytkownicy.Rows
            cmb_uzytkownik.Items.Add(r("uz_Identyfikator").ToString & " (" & (r("uz_Imie").ToString & " " & r("uz_Nazwisko").ToString).Trim & ")")
            ' With IdUzytkownika 3 and an Identyfikator that belongs to a later row, that later
            ' row stays selected, because every match overwrites the selection.
            If CInt(r("uz_Id")) = IdUzytkownika OrElse (Identyfikator <> "" AndAlso r("uz_Identyfikator").ToString = Identyfikator) Then
                cmb_uzytkownik.SelectedIndex = cmb_uzytkownik.Items.Count - 1
            End If
        Next
        ' With no match, the lowest uz_Id is chosen, so SelectedIndex is never -1 when bt_ok_Click
        ' reads it.
        If cmb_uzytkownik.SelectedIndex < 0 Then cmb_uzytkownik.SelectedIndex = 0
        Me.ActiveControl = txt_haslo
        Return True
    End Function

    Private Sub bt_ok_Click(sender As Object, e As EventArgs) Handles bt_ok.Click
        Dim r As DataRow = DtUzytkownicy.Rows(cmb_uzytkownik.SelectedIndex)
        ' The comparison is exact and case-sensitive. A NULL uz_Haslo reads as "", so an empty box
        ' matches it.
        If txt_haslo.Text <> r("uz_Haslo").ToString Then
            blad("Błędne hasło użytkownika", Nothing, Nothing, Nothing)
            ' On a wrong password the dialog stays open for another try, with the box emptied.
            txt_haslo.Clear()
            txt_haslo.Focus()
            Exit Sub
        End If
        GTUserId = CInt(r("uz_Id"))
        ' The surname comes first here, while the combo text shows the first name first.
        GTNazwiskoImie = (r("uz_Nazwisko").ToString & " " & r("uz_Imie").ToString).Trim
        GTHaslo = r("uz_Haslo").ToString
        ' The warehouse and cash desk are always reset to 0, because this dialog offers no choice
        ' of either.
        GTMagazynId = 0
        GTKasaId = 0
        fmResult = 0
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        fmResult = -1
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
