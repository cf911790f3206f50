' A stand-in for ADODB (not the real ADO): Connection and Recordset with only the members that are called.
' Queries run for real through System.Data.SqlClient; the OLE DB connection string is used without
' its Provider and Persist Security Info keys.

Public Enum CursorTypeEnum
    adOpenUnspecified = -1
End Enum

Public Enum LockTypeEnum
    adLockUnspecified = -1
End Enum

Public Class Connection
    Public Property ConnectionString As String = ""
    Friend SqlConn As SqlConnection

    ''' <summary>1 (adStateOpen) when open, 0 (adStateClosed) otherwise.</summary>
    Public ReadOnly Property State As Integer
        Get
            Return IIf(SqlConn IsNot Nothing AndAlso SqlConn.State = ConnectionState.Open, 1, 0)
        End Get
    End Property

    Public Sub Open(Optional ConnectionString As String = "")
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        Dim lKeys As New List(Of String)
        For Each lKey As String In Me.ConnectionString.Split(";"c)
            Dim lNazwa As String = lKey.Split("="c)(0).Trim
            If lNazwa = "" OrElse String.Equals(lNazwa, "Provider", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(lNazwa, "Persist Security Info", StringComparison.OrdinalIgnoreCase) Then Continue For
            lKeys.Add(lKey)
        Next
        SqlConn = New SqlConnection(String.Join(";", lKeys))
        SqlConn.Open()
    End Sub

    Public Sub Close()
        SqlConn.Close()
    End Sub
End Class

Public Class Field
    Public Property Value As Object
End Class

Public Class Fields
    Friend Wiersz As DataRow

    ''' <summary>A column name or index; the value is the one in the first row.</summary>
    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            Return New Field With {.Value = Wiersz(Index)}
        End Get
    End Property
End Class

Public Class Recordset
    Private ReadOnly LDT As New DataTable

    Public Sub Open(Source As Object, ActiveConnection As Object, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
        Using lCmd As New SqlCommand(Source, CType(ActiveConnection, Connection).SqlConn)
            Using lDA As New SqlDataAdapter(lCmd)
                lDA.Fill(LDT)
            End Using
        End Using
    End Sub

    Public ReadOnly Property RecordCount As Integer
        Get
            Return LDT.Rows.Count
        End Get
    End Property

    ''' <summary>True when there is no current row: here, when the result is empty.</summary>
    Public ReadOnly Property EOF As Boolean
        Get
            Return LDT.Rows.Count = 0
        End Get
    End Property

    Public Sub Close()
        LDT.Clear()
    End Sub

    Public ReadOnly Property Fields As Fields
        Get
            Return New Fields With {.Wiersz = LDT.Rows(0)}
        End Get
    End Property
End Class
