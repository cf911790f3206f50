' A dialog for picking either a month and a year, or only a year, which reports the choice back
' through its public properties. The caller sets WybranyMiesiac, then calls InitForm with the
' mode. InitForm builds the controls, so it has to run before the form is shown. After the form
' closes, the caller reads CzyOK, NazwaLink and WybranyMiesiac. Both buttons close the form, but
' only OK with a valid choice sets CzyOK to True.
Partial Public Class fm_FormFiltrDowolnyMiesiacRok

    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

    End Sub

    Public Property WybranyMiesiac As DateTime = Date.Today
    Public Property CzyOK As Boolean = False
    Public Property NazwaLink As String = ""
    ''' <summary>
    ''' InitForm stores the mode here so that bt_OK_Click knows whether to read the month combo.
    ''' </summary>
    Dim LCzyMiesiac As Boolean = False

    Public Sub InitForm(ByVal CzyMiesiac As Boolean)
        InitializeComponent()

        LCzyMiesiac = CzyMiesiac

        If CzyMiesiac Then
            Dim DTF As Globalization.DateTimeFormatInfo
            DTF = Globalization.CultureInfo.CurrentCulture.DateTimeFormat
            'przypisuję nazwę miesiąca z formatu aktualnie zainstalowanej kultury
            For i = 1 To 12
                Me.cmb_mc.Items.Add(DTF.GetMonthName(i))
            Next

            ' SelectedIndex is zero-based, so month 3 selects index 2.
            Me.cmb_mc.SelectedIndex = Me.WybranyMiesiac.Month - 1
        Else

            'ukrywam combo "miesiąc", zmieniam kontrolkę z etykietą na "Rok:"
            Me.cmb_mc.Visible = False
            Me.lk_mc.Text = "Rok:"

            Me.Text = "Dowolny rok"

            'ustawiam nowe pozycje kontrolek
            Me.num_rok.Location = New Point(Me.num_rok.Location.X - 100, Me.num_rok.Location.Y)
            ' The buttons are placed using the label's old x before the label moves 30 pixels
            ' right, so this order matters.
            Me.bt_OK.Location = New Point(Me.lk_mc.Location.X, Me.bt_OK.Location.Y)
            Me.bt_Anuluj.Location = New Point(Me.lk_mc.Location.X + Me.bt_OK.Size.Width + 15, Me.bt_Anuluj.Location.Y)
            Me.lk_mc.Location = New Point(Me.lk_mc.Location.X + 30, Me.lk_mc.Location.Y)
            Me.ClientSize = New Size(Me.ClientSize.Width - 70, Me.ClientSize.Height)

        End If

        ' Only a year inside the range that bt_OK_Click accepts is copied, and any other year
        ' leaves num_rok at its own value.
        If Me.WybranyMiesiac.Year >= 1970 AndAlso Me.WybranyMiesiac.Year <= 2099 Then
            Me.num_rok.Value = Me.WybranyMiesiac.Year
        End If

    End Sub

    Private Sub bt_Anuluj_Click(sender As System.Object, e As System.EventArgs) Handles bt_Anuluj.Click

        Me.CzyOK = False
        Me.Close()

    End Sub

    Private Sub bt_OK_Click(sender As System.Object, e As System.EventArgs) Handles bt_OK.Click

        ' In both modes the year must be from 1970 to 2099, and month mode also needs a selected
        ' month.
        If (Me.LCzyMiesiac AndAlso (Me.cmb_mc.SelectedIndex >= 0 AndAlso Me.num_rok.Value >= 1970 AndAlso Me.num_rok.Value <= 2099)) _
            OrElse (Me.LCzyMiesiac = False AndAlso (Me.num_rok.Value >= 1970 AndAlso Me.num_rok.Value <= 2099)) Then

            Me.CzyOK = True

            If Me.LCzyMiesiac Then
                Me.NazwaLink = Me.cmb_mc.Text & " " & Me.num_rok.Value.ToString
                ' Index 4 gives month 5, and the date is always the first day of that month.
                Me.WybranyMiesiac = New Date(Convert.ToInt32(Me.num_rok.Value), Me.cmb_mc.SelectedIndex + 1, 1)
            Else

                Me.NazwaLink = "Rok: " & Me.num_rok.Value.ToString
                Me.WybranyMiesiac = New Date(Convert.ToInt32(Me.num_rok.Value), 1, 1)
            End If

            Me.Close()

        Else

            ' A failed check still closes the dialog, leaving the same result as Anuluj.
            Me.CzyOK = False
            Me.NazwaLink = ""
            Me.Close()

        End If


    End Sub

End Class
