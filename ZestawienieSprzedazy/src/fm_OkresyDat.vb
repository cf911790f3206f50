''' <summary>
''' Lets the user build a list of date ranges in a grid and hand it back to the caller. A caller may
''' set Okresy before showing the form; on load, those ranges are copied into an in-memory DataTable
''' that is bound to the grid. Adding, editing and deleting all work on that table. Ranges come from
''' picker dialogs or are computed as whole months or years. OK rebuilds Okresy from the table and
''' clears Anulowano, while Cancel only sets Anulowano and leaves Okresy untouched.
''' </summary>
Public Class fm_OkresyDat
    Public Okresy As List(Of strPrzedzialDat) = Nothing
    Public Anulowano As Boolean = False
    Private DTOkresy As New DataTable
    ''' <summary>
    ''' Next row ID. It only grows, so IDs stay unique after deletions, and the hidden ID column is
    ''' what links grid selections back to table rows.
    ''' </summary>
    Private i As Int32 = 1

    Private Sub fm_OkresyDat_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Empties the table so the schema below is added to a blank table, because adding a column
        ' whose name already exists would throw.
        DTOkresy.Rows.Clear()
        DTOkresy.Columns.Clear()
        DTOkresy.Clear()
        DTOkresy.Columns.Add("ID", Type.GetType("System.Int32"))
        DTOkresy.Columns.Add("DTOD", Type.GetType("System.DateTime"))
        DTOkresy.Columns.Add("DTDO", Type.GetType("System.DateTime"))
        ' Preset ranges are loaded before binding, so the grid shows them immediately.
        If Not Okresy Is Nothing Then OkresyDodaj()
        ' Binding auto-generates grid columns named after the table columns, which the following
        ' lines look up by name.
        dgv.DataSource = DTOkresy
        dgv.Columns("ID").Visible = False
        dgv.Columns("DTOD").HeaderText = "Data Od"
        dgv.Columns("DTOD").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv.Columns("DTOD").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv.Columns("DTDO").HeaderText = "Data Do"
        dgv.Columns("DTDO").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgv.Columns("DTDO").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub
    Sub OkresyDodaj()
        Dim DRNew As DataRow

        If Not Okresy Is Nothing Then
            ' Replaces existing rows but keeps i counting, so an ID is not handed out twice.
            DTOkresy.Rows.Clear()
            For Each Okres As strPrzedzialDat In Okresy
                DRNew = DTOkresy.NewRow
                DRNew("ID") = i
                DRNew("DTOD") = Okres.DataOd
                DRNew("DTDO") = Okres.DataDo
                DTOkresy.Rows.Add(DRNew)
                i += 1
            Next
        End If
    End Sub

    Private Sub bt_OK_Click(sender As Object, e As EventArgs) Handles bt_OK.Click
        Okresy = New List(Of strPrzedzialDat)
        ' ToTable copies the rows in the view's current order, so a sort the user applied in the
        ' grid carries over into Okresy.
        For Each DR As DataRow In DTOkresy.DefaultView.ToTable.Rows
            Okresy.Add(New strPrzedzialDat(CDate(DR("DTOD")), CDate(DR("DTDO"))))
        Next
        Anulowano = False
        Me.Close()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        Anulowano = True
        Me.Close()
    End Sub

    Private Sub bt_dodaj_Click(sender As Object, e As EventArgs) Handles bt_dodaj.Click
        Dim Bt As Button = CType(sender, Button)
        ' Drops the add menu down directly under the button by offsetting it by the button's
        ' height.
        LMnu.Show(Bt, 0, Bt.Height)
    End Sub

    Private Sub bt_usun_Click(sender As Object, e As EventArgs) Handles bt_usun.Click
        If dgv.SelectedRows.Count > 0 Then
            Dim ID As Integer
            For Each DGVR As DataGridViewRow In dgv.SelectedRows
                ' Rows are matched by ID rather than by position, because grid order can differ
                ' from table order after sorting.
                ID = CInt(DGVR.Cells("ID").Value)
                For Each DR As DataRow In DTOkresy.Rows
                    If DR("ID") = ID Then
                        DTOkresy.Rows.Remove(DR)
                        ' Leaves the inner loop right after Remove, since IDs are unique and the
                        ' collection has just changed.
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub bt_popraw_Click(sender As Object, e As EventArgs) Handles bt_popraw.Click
        Dim FFP As New fm_FormFiltrDowolnyOkres
        If dgv.SelectedRows.Count > 0 Then
            Dim ID As Integer
            For Each DGVR As DataGridViewRow In dgv.SelectedRows
                ID = CInt(DGVR.Cells("ID").Value)
                For Each DR As DataRow In DTOkresy.Rows
                    If DR("ID") = ID Then
                        FFP.DataOd = CDate(DR("DTOD"))
                        FFP.DataDo = CDate(DR("DTDO"))
                        ' The editor opens prefilled with the row's dates, and the row is
                        ' overwritten only when the dialog reports CzyOK.
                        FFP.InitForm(False)
                        FFP.ShowDialog()
                        If FFP.CzyOK Then
                            DR("DTOD") = FFP.DataOd
                            DR("DTDO") = FFP.DataDo
                        End If
                        FFP.Close()
                        FFP.Dispose()
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub MNU_Okres_Click(sender As Object, e As EventArgs) Handles MNU_Okres.Click
        Dim FFP As New fm_FormFiltrDowolnyOkres
        FFP.InitForm(False)
        FFP.ShowDialog()
        If FFP.CzyOK Then
            Dim DRNew As DataRow = DTOkresy.NewRow
            ' The row takes the current ID, then i advances for the next row.
            DRNew("ID") = i
            DRNew("DTOD") = FFP.DataOd
            DRNew("DTDO") = FFP.DataDo
            DTOkresy.Rows.Add(DRNew)
            i += 1
        End If
        FFP.Close()
        FFP.Dispose()
    End Sub
    Private Sub MNU_Rok_Click(sender As Object, e As EventArgs) Handles MNU_Rok.Click
        DodajMcRok()
    End Sub
    ''' <summary>
    ''' Miesiac chooses month mode or year mode, and the picker is initialised in the same mode.
    ''' </summary>
    Private Sub DodajMcRok(Optional Miesiac As Boolean = False)
        Dim DOP As New fm_FormFiltrDowolnyMiesiacRok
        DOP.WybranyMiesiac = Date.Today
        DOP.InitForm(Miesiac)
        DOP.ShowDialog()
        If DOP.CzyOK Then
            Dim DRNew As DataRow = DTOkresy.NewRow
            DRNew("ID") = i
            If Miesiac Then
                ' Spans the first to the last day of the chosen month: a day in February of a leap
                ' year gives 1 to 29 February, because day one of the next month minus one day
                ' lands on the 29th.
                Dim DT As DateTime = New DateTime(DOP.WybranyMiesiac.Year, DOP.WybranyMiesiac.Month, 1)
                DRNew("DTOD") = DT
                DRNew("DTDO") = DT.AddMonths(1).AddDays(-1)
            Else
                ' Year mode uses only the chosen year and ignores its month.
                DRNew("DTOD") = New DateTime(DOP.WybranyMiesiac.Year, 1, 1)
                DRNew("DTDO") = New DateTime(DOP.WybranyMiesiac.Year, 12, 31)
            End If
            DTOkresy.Rows.Add(DRNew)
            i += 1
        End If
        DOP.Close()
        DOP.Dispose()
    End Sub
    Private Sub MNU_MC_Click(sender As Object, e As EventArgs) Handles MNU_MC.Click
        DodajMcRok(True)
    End Sub

    Private Sub MNU_BRok_Click(sender As Object, e As EventArgs) Handles MNU_BRok.Click

        Dim DRNew As DataRow = DTOkresy.NewRow
        DRNew("ID") = i
        ' Takes the year from the system clock and adds the whole current year without showing a
        ' dialog.
        DRNew("DTOD") = New DateTime(DateTime.Now.Year, 1, 1)
        DRNew("DTDO") = New DateTime(DateTime.Now.Year, 12, 31)
        DTOkresy.Rows.Add(DRNew)
        i += 1
    End Sub

End Class
