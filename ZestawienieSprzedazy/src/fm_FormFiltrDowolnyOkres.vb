' A dialog for choosing a date range, used in the same way as the month dialog. The caller sets
' DataOd and DataDo, then calls InitForm, then shows the form and reads CzyOK, DataOd, DataDo and
' NazwaLink.
Partial Public Class fm_FormFiltrDowolnyOkres
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

    End Sub

#Region "Wlasnosci"

    Property CzyOK As Boolean = False
    Property NazwaLink As String = ""
    Property DataOd As Date = Date.Today
    Property DataDo As Date = Date.Today

#End Region

    Public Sub InitForm(ByVal CzyMiesiac As Boolean)

        Me.InitializeComponent()

        ' Only dates from 1900 to 2099 are copied, and any other date leaves the picker's default
        ' value.
        If Me.DataOd >= New Date(1900, 1, 1) AndAlso Me.DataOd <= New Date(2099, 12, 31) Then _
            Me.dtOd.Value = Me.DataOd

        If Me.DataDo >= New Date(1900, 1, 1) AndAlso Me.DataDo <= New Date(2099, 12, 31) Then _
             Me.dtDo.Value = Me.DataDo

    End Sub

    Private Sub bt_Anuluj_Click(sender As System.Object, e As System.EventArgs) Handles bt_Anuluj.Click

        Me.CzyOK = False
        Me.Close()

    End Sub

    Private Sub bt_OK_Click(sender As System.Object, e As System.EventArgs) Handles bt_OK.Click

        ' A reversed range keeps the form open, moves focus to the start picker and plays a beep.
        If Me.dtDo.Value < Me.dtOd.Value Then

            Me.dtOd.Focus()
            System.Media.SystemSounds.Exclamation.Play()

        Else

            Me.DataOd = Me.dtOd.Value
            Me.DataDo = Me.dtDo.Value

            Me.CzyOK = True
            ' The label joins both dates, each formatted by dt2str, with " - " between them.
            Me.NazwaLink = dt2str(Me.DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(Me.DataDo, Daty2StrEnum.Dt2StrPolska)
            Me.Close()

        End If

    End Sub

End Class
