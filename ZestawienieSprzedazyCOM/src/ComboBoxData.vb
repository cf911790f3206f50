' Wraps a WinForms ComboBox so that each shown text carries an integer ID. The constructor binds
' the box through a BindingSource to a private two-column table, and the Add overloads append rows
' to that table. The selection members translate between list positions and IDs. Because the box
' lists the table rows in insertion order, SelectedId and SetSelectedID both rely on a row index
' equalling the combo index.
Imports System.Data
Imports System.Windows.Forms

Public Class ComboBoxData
    Private ReadOnly LDT As DataTable
    Private ReadOnly Lcmb As ComboBox

    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return Lcmb.SelectedIndex
        End Get
    End Property

    Public ReadOnly Property SelectedId() As Integer
        Get
            If Lcmb.SelectedIndex > -1 Then
                ' Reads the ID by position, because the bound list shows the table rows in the
                ' order they were added.
                Return LDT.Rows(Lcmb.SelectedIndex).Item("ID")
            Else
                ' Returned when nothing is selected, so this number must not be used as a real ID
                ' in the list.
                Return -1999999999
            End If
        End Get
    End Property

    Public Sub New(ByRef WinFormComboBox As ComboBox)
        Lcmb = WinFormComboBox            ' powiązany winformowy control comboobox
        Lcmb.Items.Clear()                  ' czyszczenie przywędrowanego combobox
        LDT = New DataTable
        LDT.Columns.Add("ID", Type.GetType("System.Int32"))
        LDT.Columns.Add("Value", Type.GetType("System.String"))
        ' Once DataSource is set, entries must go through Add, because WinForms does not allow
        ' changes to Lcmb.Items on a bound box.
        Lcmb.DataSource = New BindingSource(LDT, Nothing)
        Lcmb.DisplayMember = "Value"
        Lcmb.ValueMember = "ID"
    End Sub


    Public Sub Add(ByVal Data As String, ByVal Id As Integer)
        Dim LROW As DataRow = LDT.NewRow()
        LROW("ID") = Id
        LROW("Value") = Data
        LDT.Rows.Add(LROW)
    End Sub


    Public Sub Add(ComboBoxDataTable As DataTable, IdFiled As String, DataFiled As String, Optional Filtr As String = "")
        Dim LROW As DataRow
        If ComboBoxDataTable Is Nothing Then Exit Sub
        ' A blank or whitespace filter copies every row. Otherwise DataTable.Select applies the
        ' filter as a row-filter expression, and only the matching rows are copied.
        If String.IsNullOrEmpty(Filtr.Trim) Then
            For Each oRow As DataRow In ComboBoxDataTable.Rows
                LROW = LDT.NewRow()
                LROW("ID") = oRow(IdFiled)
                LROW("Value") = oRow(DataFiled)
                LDT.Rows.Add(LROW)
            Next
        Else
            For Each oRow As DataRow In ComboBoxDataTable.Select(Filtr)
                LROW = LDT.NewRow()
                LROW("ID") = oRow(IdFiled)
                LROW("Value") = oRow(DataFiled)
                LDT.Rows.Add(LROW)
            Next
        End If
    End Sub

    Public Sub Clear()
        LDT.Rows.Clear()
        ' Resets the index after emptying the table, so that no stale selection remains.
        Lcmb.SelectedIndex = -1
    End Sub

    Public Sub Unselected()
        Lcmb.SelectedIndex = -1
    End Sub

    Public Sub SetSelectedID(Id As Integer)
        Dim LSelId As Integer = -1
        'zaznaczenie id danego
        For i As Integer = 0 To LDT.Rows.Count - 1
            ' The first matching row wins, so for IDs 5, 7, 7 and Id 7 the selected index is 1. If
            ' nothing matches, LSelId stays -1 and the box ends with no selection.
            If LDT.Rows(i).Item("ID") = Id Then
                LSelId = i
                Exit For
            End If
        Next
        Lcmb.SelectedIndex = LSelId
    End Sub
End Class
