' Lists saved report templates from dbo.ralsaza_konfiguracja in a grid and lets the user open or
' delete them. The opened template's konf_konfId is left in IDKonfiguracji for the caller to read
' after the form closes. It starts at -1 and the exit button resets it to -1. Load fills the grid
' first and only then sets PrgInit, which the double-click handler checks. Deleting runs one
' confirmed DELETE per selected row and then reloads the list.
Imports System.Data.SqlClient
Imports ZestawienieSprzedazy.JR.Utils.GUI.Forms

Public Class fm_OtworzSzablonZestawienia
    Dim DTZest As New DataTable
    Public IDKonfiguracji As Integer = -1
    Dim PrgInit As Boolean = False
    'Przeladuj listę zapisanych konfigurcji zestawień
    Private Function LoadZest() As Boolean
        ' Unbind and drop all rows and columns first, so a reload does not keep columns or rows
        ' from the previous binding.
        dgv.DataSource = Nothing
        dgv.Rows.Clear()
        dgv.Columns.Clear()
        Dim OdczytOK As Boolean = sql_Select(Form1.Myconn.SqlConn, True, DTZest, "SELECT konf_id, konf_konfId, konf_str1 FROM dbo.ralsaza_konfiguracja" &
        " WHERE konf_PrgId=13 AND konf_KonfId>14 ORDER BY konf_str1", "Bład odczytu danych zapisanych zestawień", Nothing, 1500, Nothing)
        ' If the read fails, the grid stays empty and the function returns False.
        If OdczytOK = True Then
            dgv.DataSource = DTZest
            dgv.Columns("konf_str1").HeaderText = "Nazwa szablonu zestawienia"
            dgv.Columns("konf_str1").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.Columns("konf_str1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The id columns are hidden but stay in each row, because delete reads konf_id and
            ' open reads konf_konfId from them.
            dgv.Columns("konf_konfId").Visible = False
            dgv.Columns("konf_id").Visible = False
        End If
        LoadZest = OdczytOK
    End Function

    Private Sub bt_kasuj_Click(sender As Object, e As EventArgs) Handles bt_kasuj.Click
        If Me.dgv.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In Me.dgv.SelectedRows
                ' Button2 makes No the default, so pressing Enter does not delete.
                If FlexibleMessageBox.Show("<c>Czy NA PEWNO chcesz skasować zapisany stan zestawienia:<cr>" & row.Cells("konf_str1").Value & " ?", "Pytanie",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    sql_Exec(Form1.Myconn.SqlConn, True, "DELETE FROM dbo.ralsaza_konfiguracja WHERE konf_id=@konf_id", "Błąd kasowania zapisanego szablonu zestawienia",
                        Nothing, New SqlParameter() {New SqlParameter("@konf_id", row.Cells("konf_id").Value)}, 1500)
                End If
            Next
            ' Reloads even when every prompt was declined.
            LoadZest()
        End If
    End Sub

    Private Sub bt_open_Click(sender As Object, e As EventArgs) Handles bt_open.Click
        If Me.dgv.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In Me.dgv.SelectedRows
                ' Only the first selected row is used, because the loop exits right after it.
                IDKonfiguracji = row.Cells("konf_konfId").Value
                Me.Close()
                Exit For
            Next
        End If
    End Sub

    Private Sub bt_exit_Click(sender As Object, e As EventArgs) Handles bt_exit.Click
        IDKonfiguracji = -1
        Me.Close()
    End Sub

    Private Sub dgv_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv.CellMouseDoubleClick
        ' Header clicks give index -1, and PrgInit blocks double-clicks handled before loading
        ' finished.
        If PrgInit = True AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso Not IsDBNull(dgv.Rows(e.RowIndex).Cells("konf_Id").Value) Then
            IDKonfiguracji = dgv.Rows(e.RowIndex).Cells("konf_konfId").Value
            Me.Close()
        End If
    End Sub

    Private Sub fm_OtworzSzablonZestawienia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadZest()
        PrgInit = True
    End Sub
End Class
