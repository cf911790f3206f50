''' <summary>
''' Shows a picture in a window that the user moves by dragging the picture itself; on close its
''' position and width are stored through Form1.SetRegData.
''' </summary>
Public Class fm_zdjecie

    Dim LWinDrag As Boolean = False
    Dim _start_point As Point = New Point(0, 0)


    Private Sub fm_zdjecie_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picBox.MouseMove
        If LWinDrag = True Then
            Dim p As Point = PointToScreen(e.Location)
            ' Subtracting the grab offset keeps the same picture point under the cursor.
            Me.Location = New Point(p.X - Me._start_point.X, p.Y - Me._start_point.Y)
        End If
    End Sub

    Private Sub fm_zdjecie_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picBox.MouseUp
        LWinDrag = False
    End Sub

    Private Sub fm_zdjecie_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picBox.MouseDown
        LWinDrag = True
        ' Remember where inside the picture the drag started.
        _start_point = New Point(e.X, e.Y)
    End Sub

    Private Sub fm_zdjecie_Closing(sender As Object, e As EventArgs) Handles Me.FormClosing
        Form1.SetRegData("ZdjX", Me.Location.X)
        Form1.SetRegData("ZdjY", Me.Location.Y)
        ' Only the width is saved, not the height.
        Form1.SetRegData("ZdjW", Me.Width)
    End Sub
End Class
