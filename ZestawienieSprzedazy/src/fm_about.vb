''' <summary>
''' Okno "O programie": nazwa programu, wersja i nazwa licencji z Form1.
''' </summary>
Public Class fm_about

    ''' <summary>
    ''' Wypełnia okno i je pokazuje. Powitanie: okno bez ramki i przycisku; Modalnie: ShowDialog
    ''' (wraca po zamknięciu okna), inaczej Show.
    ''' </summary>
    Public Sub init(ByVal Powitanie As Boolean, ByVal Modalnie As Boolean)
        lb_program.Text = Form1.reg_proj
        lb_wersja.Text = "Wersja: " & Form1.reg_proj_Wersja
        lb_licencja.Text = "Licencja: " & Form1.licNazwa
        If Powitanie Then
            FormBorderStyle = FormBorderStyle.None
            bt_ok.Visible = False
        End If
        If Modalnie Then
            ShowDialog()
        Else
            Show()
        End If
    End Sub
End Class
