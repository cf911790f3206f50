' Configuration form that loads saved settings from Form1.konf into four user pickers, a
' product-attribute combo, a colouring checkbox and two column checklists, then writes them back
' on save. On show, each picker and the combo are filled from the database and the stored
' selections are marked. Saving validates the inputs, copies the selections into Form1.konf and
' updates the field lists Form1.TwPola and Form1.KhPola. It then persists the configuration.
' myconn must be assigned before the form is shown.
Imports System.Data.SqlClient
Public Class fm_konfiguracja
    Private ReadOnly usrKst As New Wybor_Opcji
    Private ReadOnly usrOpk As New Wybor_Opcji
    Private ReadOnly usrSt As New Wybor_Opcji
    Private ReadOnly usrWd As New Wybor_Opcji
    Private ReadOnly cmbM_TwCecha As New ComboMenuBox
    Friend myconn As SqlConnection

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        Close()
    End Sub

    Private Sub bt_zapisz_Click(sender As Object, e As EventArgs) Handles bt_zapisz.Click
        ' The checks run in order, and the first one that fails shows its tooltip and stops the
        ' save, so Form1.konf stays unchanged until every check passes. The checklists must hold
        ' at least three and four items respectively, or GetItemChecked throws.
        If Not chl_tw.GetItemChecked(0) AndAlso Not chl_tw.GetItemChecked(1) AndAlso Not chl_tw.GetItemChecked(2) Then
            Wspolne_RALSAZA.TipShowUni(ch_Kolorowanie, ToolTip1, "Wybierz przynajmniej jedno pole Symbol/Nazwa/Opis", True, 1.5D)
        ElseIf Not chl_kh.GetItemChecked(0) AndAlso Not chl_kh.GetItemChecked(1) AndAlso Not chl_kh.GetItemChecked(2) AndAlso Not chl_kh.GetItemChecked(3) Then
            Wspolne_RALSAZA.TipShowUni(gr_kontrahenci, ToolTip1, "Wybierz przynajmniej jedno pole Symbol/Nazwa/Adres/NIP", False, 1.5D)
        ElseIf usrWd.ZaznaczoneIdStrToSplit.Length > 254 Then
            Wspolne_RALSAZA.TipShowUni(lk_UsersWystawcaDok, ToolTip1, "Wybierz mniej użytkowników", True, 1.5D)
        ElseIf usrKst.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_UsersKoszt, ToolTip1, "Wybierz użytkowników", True, 1.5D)
        ElseIf usrOpk.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_UsersOpiekun, ToolTip1, "Wybierz użytkowników", True, 1.5D)
        ElseIf usrWd.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_UsersWystawcaDok, ToolTip1, "Wybierz użytkowników", True, 1.5D)
        ElseIf usrSt.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_StartProgramu, ToolTip1, "Wybierz użytkowników", True, 1.5D)
        Else
            Form1.konf.VInt1 = cmbM_TwCecha.WybraneId
            Form1.konf.VStr6 = usrSt.ZaznaczoneIdStrToSplit
            Form1.konf.VStr7 = usrWd.ZaznaczoneIdStrToSplit
            Form1.konf.VStrL8 = usrKst.ZaznaczoneIdStrToSplit
            Form1.konf.VStrL9 = usrOpk.ZaznaczoneIdStrToSplit
            Form1.konf.VBool1 = ch_Kolorowanie.Checked
            ' The column signs must be updated before ZapiszKonfiguracjeLstr10 runs, because it
            ' reads TypPola > 0 to decide which IDs to store.
            ZapiszWidoczneKolumny(Form1.TwPola, chl_tw)
            ZapiszWidoczneKolumny(Form1.KhPola, chl_kh)
            ZapiszKonfiguracjeLstr10()
            Form1.konf.WriteConfig(Nothing, Nothing)
            Close()
        End If
    End Sub

    Private Sub fm_konfiguracja_shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' AndAlso short-circuits, so if any Init, ZaznaczID or Dodaj returns False, the remaining
        ' controls are left uninitialised. In that case the colouring flag and both checklists are
        ' not loaded either.
        If usrSt.Init(lk_StartProgramu,
           "Wybierz użytkowników",
           myconn,
           "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_Nazwisko+' '+uz_Imie)) as uz_nazwa FROM dbo.pd_Uzytkownik WHERE uz_Status=1",
           True, True, "dowolny", False, ToolTip1, Nothing, False) AndAlso usrSt.ZaznaczID(Form1.konf.VStr6) AndAlso
           usrWd.Init(lk_UsersWystawcaDok,
           "Wybierz użytkowników",
           myconn,
           "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_Nazwisko+' '+uz_Imie)) as uz_nazwa FROM dbo.pd_Uzytkownik WHERE uz_Status=1",
           True, True, "dowolny", False, ToolTip1, Nothing, False) AndAlso usrWd.ZaznaczID(Form1.konf.VStr7) AndAlso
           usrKst.Init(lk_UsersKoszt,
           "Wybierz użytkowników",
           myconn,
           "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_Nazwisko+' '+uz_Imie)) as uz_nazwa FROM dbo.pd_Uzytkownik WHERE uz_Status=1",
           True, True, "dowolny", False, ToolTip1, Nothing, False) AndAlso usrKst.ZaznaczID(Form1.konf.VStrL8) AndAlso
           usrOpk.Init(lk_UsersOpiekun,
           "Wybierz użytkowników",
           myconn,
           "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_Nazwisko+' '+uz_Imie)) as uz_nazwa FROM dbo.pd_Uzytkownik WHERE uz_Status=1",
           True, True, "dowolny", False, ToolTip1, Nothing, False) AndAlso usrOpk.ZaznaczID(Form1.konf.VStrL9) AndAlso
           cmbM_TwCecha.Init(lk_twZyskCecha, False, "", True, "(brak obsługi)", False) AndAlso
           cmbM_TwCecha.Dodaj(Form1.Myconn.SqlConn, "SELECT TOP 1000000 ctw_Id, ctw_Nazwa FROM dbo.sl_CechaTw ORDER BY ctw_Nazwa", "ctw_id", "ctw_Nazwa", 0, Nothing, "") Then
            ' A stored value of zero or less means no attribute is saved, and the combo keeps
            ' whatever Init selected.
            If Form1.konf.VInt1 > 0 Then cmbM_TwCecha.WybierzOpcjeID(Form1.konf.VInt1)
            ch_Kolorowanie.Checked = Form1.konf.VBool1
            WypelnijChl(Form1.TwPola, chl_tw)
            WypelnijChl(Form1.KhPola, chl_kh)
        End If
    End Sub

    ''' <summary>
    ''' Builds VStrL10 as the comma-joined visible customer field IDs, then Chr(253), then the
    ''' visible product field IDs. For example, with KhPola IDs 3, 5 and 7 having TypPola 2, -1 and
    ''' 1, and TwPola ID 1 having TypPola 1, the result is "3,7" &amp; Chr(253) &amp; "1". Either
    ''' side can be empty.
    ''' </summary>
    Friend Shared Sub ZapiszKonfiguracjeLstr10()
        Dim stTw As String = ""
        Dim stKh As String = ""
        For Each POLE As Wspolne_RALSAZA.PolaWlasne In Form1.TwPola
            If POLE.TypPola > 0 Then
                stTw += (If(String.IsNullOrEmpty(stTw), "", ",")) & POLE.IDPola.ToString
            End If
        Next
        For Each POLE As Wspolne_RALSAZA.PolaWlasne In Form1.KhPola
            If POLE.TypPola > 0 Then
                stKh += (If(String.IsNullOrEmpty(stKh), "", ",")) & POLE.IDPola.ToString
            End If
        Next
        Form1.konf.VStrL10 = stKh & Chr(253) & stTw
    End Sub

    ''' <summary>
    ''' Item positions match list positions, and ZapiszWidoczneKolumny relies on that when it maps
    ''' each check state back to Kolumny by index.
    ''' </summary>
    Friend Shared Sub WypelnijChl(Kolumny As List(Of Wspolne_RALSAZA.PolaWlasne), CHL As CheckedListBox)
        CHL.Items.Clear()
        For Each KOLUMNA As Wspolne_RALSAZA.PolaWlasne In Kolumny
            CHL.Items.Add(KOLUMNA.NazwaPola, KOLUMNA.TypPola > 0)
        Next
    End Sub

    ''' <summary>
    ''' Visibility is stored in the sign of TypPola, and its magnitude is kept. A checked -2 becomes
    ''' 2, and an unchecked 3 becomes -3. A TypPola of 0 stays 0, so that field never counts as
    ''' visible.
    ''' </summary>
    Friend Shared Sub ZapiszWidoczneKolumny(ByRef Kolumny As List(Of Wspolne_RALSAZA.PolaWlasne), CHL As CheckedListBox)
        For IND As Integer = 0 To CHL.Items.Count - 1
            Kolumny(IND).TypPola = Math.Abs(Kolumny(IND).TypPola) * If(CHL.GetItemChecked(IND), 1, -1)
        Next
    End Sub
End Class
