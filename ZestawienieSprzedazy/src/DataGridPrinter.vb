' Prints or previews a DataGridView through a PrintDocument. Print either opens a preview dialog
' or prints directly; the document then raises BeginPrint once per run and PrintPage once per
' page. BeginPrint takes a snapshot of the visible columns in display order and resets the row
' cursor NrWiersza. Each PrintPage draws the title, the header row and then rows from that cursor
' until the page is full, and sets HasMorePages so that printing continues. Column widths are the
' grid's pixel widths, scaled down with their fonts so that all columns fit the margin width.
Imports System.Drawing.Printing

''' <summary>
''' Wydruk (lub podgląd wydruku) DataGridView: tytuł, nagłówki widocznych kolumn i wiersze strona
''' po stronie. Kolumny szersze niż strona są proporcjonalnie zwężane.
''' </summary>
Public Class DataGridPrinter
    Public Property Title As String = ""
    Public Property TitleForeColor As Color = Color.Black
    Public Property TitleFont As Font = New Font("Arial", 14, FontStyle.Bold)
    Public Property CenterOnPage As Boolean = False
    Public Property ProgressBar As ToolStripProgressBar = Nothing

    Private ReadOnly Grid As DataGridView
    Private WithEvents Dokument As New PrintDocument
    Private Kolumny As List(Of DataGridViewColumn)
    Private NrWiersza As Integer

    Public Sub New(ByVal grid As DataGridView)
        Me.Grid = grid
    End Sub

    ''' <summary>
    ''' akcja: CInt(PrintAction.PrintToPreview) pokazuje podgląd, inaczej drukuje na drukarce domyślnej.
    ''' </summary>
    Public Sub Print(ByVal akcja As Integer)
        Dokument.DocumentName = Title
        Try
            ' Any other value of akcja prints straight to the default printer, with no dialog.
            If akcja = CInt(PrintAction.PrintToPreview) Then
                Using pd As New PrintPreviewDialog
                    pd.Document = Dokument
                    pd.WindowState = FormWindowState.Maximized
                    pd.ShowDialog()
                End Using
            Else
                Dokument.Print()
            End If
        Catch ex As Exception
            ' Printing errors, such as a failing printer, are shown in a message box and are not
            ' rethrown.
            blad("Błąd drukowania", ex, Nothing, Nothing)
        End Try
    End Sub

    Private Sub Dokument_BeginPrint(sender As Object, e As PrintEventArgs) Handles Dokument.BeginPrint
        ' This runs again when the preview dialog's print button prints the same document.
        ' Resetting NrWiersza here makes each run start at row 0; without the reset, the second
        ' run would print only the title and headers.
        Kolumny = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(k) k.Visible).OrderBy(Function(k) k.DisplayIndex).ToList
        NrWiersza = 0
        If ProgressBar IsNot Nothing Then
            ProgressBar.Value = ProgressBar.Minimum
            ProgressBar.Visible = True
        End If
    End Sub

    Private Sub Dokument_PrintPage(sender As Object, e As PrintPageEventArgs) Handles Dokument.PrintPage
        Dim g As Graphics = e.Graphics
        ' Na drukarce rysowanie w punktach: libgdiplus (Mono) kładzie tam tekst zawsze w punktach
        ' (w podglądzie w jednostkach strony, czyli setnych cala).
        Dim j As Single = 1
        ' Inside this method, j converts page units (hundredths of an inch) to the drawing unit.
        ' For example, a margin of 100 becomes 72 points.
        If Not Dokument.PrintController.IsPreview Then
            g.PageUnit = GraphicsUnit.Point
            j = 0.72F
        End If
        Dim m As Rectangle = e.MarginBounds
        Dim obszar As New Rectangle(CInt(m.X * j), CInt(m.Y * j), CInt(m.Width * j), CInt(m.Height * j))
        Dim szerokosc As Single = Kolumny.Sum(Function(k) k.Width)
        Dim skala As Single = j
        ' In preview, j is 1; if the columns sum to 1000 and the margin width is 650, skala
        ' becomes 0.65. On a printer with columns summing to 500, the width is 500 × 0.72 = 360
        ' against a margin of 468 points, so skala stays at 0.72.
        If szerokosc * skala > obszar.Width Then skala = obszar.Width / szerokosc
        ' Tekst zwężany razem z kolumnami, żeby liczby nie były ucinane.
        Dim wSkali = Function(f As Font) If(skala < j, New Font(f.FontFamily, f.SizeInPoints * skala / j, f.Style, GraphicsUnit.Point), f)
        Dim x0 As Single = obszar.Left
        ' The offset is nonzero only when the columns are narrower than the area; once they are
        ' scaled to fit, their width equals the area width.
        If CenterOnPage Then x0 += (obszar.Width - szerokosc * skala) / 2
        Dim y As Single = obszar.Top

        ' Tytuł na każdej stronie
        ' NoClip w każdym StringFormat: bez niego libgdiplus (Mono) gubi na stronie drukarki tekst pisany w prostokącie.
        Using sf As New StringFormat With {.Alignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoClip}, pedzel As New SolidBrush(TitleForeColor)
            ' The title is measured at the area width so that it can wrap, and its measured height
            ' moves y down.
            Dim h As Single = g.MeasureString(Title, TitleFont, obszar.Width, sf).Height
            g.DrawString(Title, TitleFont, pedzel, New RectangleF(obszar.Left, y, obszar.Width, h), sf)
            y += h + 10
        End Using

        ' Nagłówki kolumn
        Dim czcionkaNagl As Font = wSkali(If(Grid.ColumnHeadersDefaultCellStyle.Font, Grid.Font))
        ' The header height allows for two lines of header text plus padding.
        Dim wysNagl As Single = czcionkaNagl.GetHeight(g) * 2 + 4
        Dim x As Single = x0
        For Each k In Kolumny
            Dim r As New RectangleF(x, y, k.Width * skala, wysNagl)
            g.FillRectangle(Brushes.LightGray, r)
            g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
            Using sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoClip}
                g.DrawString(k.HeaderText, czcionkaNagl, Brushes.Black, r, sf)
            End Using
            x += r.Width
        Next
        y += wysNagl

        ' Wiersze, dopóki mieszczą się na stronie
        While NrWiersza < Grid.Rows.Count
            Dim w As DataGridViewRow = Grid.Rows(NrWiersza)
            If w.Visible AndAlso Not w.IsNewRow Then
                Dim czcionka As Font = wSkali(If(w.InheritedStyle.Font, Grid.Font))
                Dim wys As Single = czcionka.GetHeight(g) + 4
                ' The test comes before drawing and before NrWiersza is incremented, so the row
                ' that does not fit is printed first on the next page.
                If y + wys > obszar.Bottom Then
                    e.HasMorePages = True
                    Exit Sub
                End If
                x = x0
                For Each k In Kolumny
                    ' The cell is looked up by the column's Index, while the printed order follows
                    ' DisplayIndex.
                    Dim kom As DataGridViewCell = w.Cells(k.Index)
                    Dim styl As DataGridViewCellStyle = kom.InheritedStyle
                    Dim r As New RectangleF(x, y, k.Width * skala, wys)
                    ' White is left unfilled because it matches the paper.
                    If styl.BackColor <> Color.White AndAlso Not styl.BackColor.IsEmpty Then
                        Using tlo As New SolidBrush(styl.BackColor)
                            g.FillRectangle(tlo, r)
                        End Using
                    End If
                    g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
                    Using sf As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip}
                        ' Left alignments and NotSet keep the default Near alignment.
                        Select Case styl.Alignment
                            Case DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.BottomRight
                                sf.Alignment = StringAlignment.Far
                            Case DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.BottomCenter
                                sf.Alignment = StringAlignment.Center
                        End Select
                        ' A cell font is scaled here; the row font czcionka has already been
                        ' scaled.
                        g.DrawString(Convert.ToString(kom.FormattedValue), If(styl.Font Is Nothing, czcionka, wSkali(styl.Font)), Brushes.Black, r, sf)
                    End Using
                    x += r.Width
                Next
                y += wys
            End If
            NrWiersza += 1
            ' Postęp w zakresie, który pasek już ma: jego właściciel dalej liczy na nim w swojej skali.
            If ProgressBar IsNot Nothing Then ProgressBar.Value = ProgressBar.Minimum + (ProgressBar.Maximum - ProgressBar.Minimum) * NrWiersza \ Grid.Rows.Count
        End While
        ' This line is reached only after every row has been consumed, which ends the print job.
        e.HasMorePages = False
    End Sub
End Class
