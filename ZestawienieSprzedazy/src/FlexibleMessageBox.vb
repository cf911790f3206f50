' Shows a resizable modal form in place of MessageBox.Show and returns the DialogResult of the
' chosen button. PrzyciskiDla supplies the Polish button labels and results, which go into a
' bottom panel. IkonaDla supplies an optional system icon docked at the left. WpiszTekst fills a
' read-only RichTextBox, turning the markers into bold runs, line breaks and centred text. The
' form is sized from the measured text, up to 70% of the primary screen's working area, and is
' disposed together with its controls after it closes.
Imports System.Text.RegularExpressions

Namespace JR.Utils.GUI.Forms

    ''' <summary>
    ''' Okno komunikatu o zmiennym rozmiarze, zamiast MessageBox. Tekst może zawierać znaczniki:
    ''' &lt;cr&gt; nowa linia, &lt;b&gt;...&lt;/b&gt; pogrubienie, &lt;c&gt; wyśrodkowanie tekstu.
    ''' </summary>
    Public Class FlexibleMessageBox

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons,
                                    ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
            Using fm As New Form, rtb As New RichTextBox, pic As New PictureBox, panel As New FlowLayoutPanel
                fm.Text = caption
                fm.FormBorderStyle = FormBorderStyle.Sizable
                fm.MinimizeBox = False
                fm.MaximizeBox = False
                fm.ShowIcon = False
                fm.ShowInTaskbar = False
                fm.StartPosition = FormStartPosition.CenterScreen
                fm.BackColor = Color.White

                ' Przyciski (od prawej)
                panel.Dock = DockStyle.Bottom
                panel.FlowDirection = FlowDirection.RightToLeft
                panel.Height = 40
                panel.Padding = New Padding(5)
                panel.BackColor = SystemColors.Control
                Dim przyciski As New List(Of Button)
                For Each p In PrzyciskiDla(buttons)
                    Dim bt As New Button With {.Text = p.Key, .DialogResult = p.Value, .Width = 80}
                    przyciski.Add(bt)
                    ' Esc triggers the Cancel button when there is one. With OK only, Esc triggers
                    ' OK. YesNo and AbortRetryIgnore have no cancel button.
                    If p.Value = DialogResult.Cancel OrElse buttons = MessageBoxButtons.OK Then fm.CancelButton = bt
                Next
                ' With RightToLeft flow, the first control added sits rightmost. Adding in reverse
                ' therefore keeps the list order left to right, for example OK then Anuluj.
                For i = przyciski.Count - 1 To 0 Step -1
                    panel.Controls.Add(przyciski(i))
                Next

                ' Ikona
                Dim ikona As Icon = IkonaDla(icon)
                If ikona IsNot Nothing Then
                    pic.Image = ikona.ToBitmap
                    pic.SizeMode = PictureBoxSizeMode.CenterImage
                    pic.Dock = DockStyle.Left
                    pic.Width = 50
                End If

                ' Tekst ze znacznikami
                rtb.Dock = DockStyle.Fill
                rtb.ReadOnly = True
                rtb.BorderStyle = BorderStyle.None
                rtb.BackColor = Color.White
                rtb.Font = SystemFonts.MessageBoxFont
                ' Docking runs from the last added control back to the first. The panel docks at
                ' the bottom first, then the icon at the left, and the text box fills what
                ' remains.
                fm.Controls.Add(rtb)
                If ikona IsNot Nothing Then fm.Controls.Add(pic)
                fm.Controls.Add(panel)
                ' Mono gubi formatowanie nadane przed utworzeniem uchwytu okna
                Dim uchwyt As IntPtr = rtb.Handle
                WpiszTekst(rtb, text)

                ' Rozmiar wg tekstu, najwyżej 70% ekranu
                Dim ekran As Rectangle = Screen.PrimaryScreen.WorkingArea
                ' The text is measured in bold as an upper bound, since some runs may be bold, and
                ' wraps at 70% of the screen width.
                Dim rozm As Size = TextRenderer.MeasureText(rtb.Text, New Font(rtb.Font, FontStyle.Bold), New Size(CInt(ekran.Width * 0.7), 0), TextFormatFlags.WordBreak)
                ' For example, text measuring 400 × 60 with an icon gives a client width of
                ' max(300, 400 + 50 + 40) = 490 and a height of 60 + 40 + 30 = 130.
                fm.ClientSize = New Size(Math.Min(CInt(ekran.Width * 0.7), Math.Max(300, rozm.Width + If(ikona Is Nothing, 0, 50) + 40)),
                                         Math.Min(CInt(ekran.Height * 0.7), rozm.Height + panel.Height + 30))

                ' The default-button enum values are 0, 256 and 512, which map to button indices
                ' 0, 1 and 2. An index past the last button is ignored; Button2 on an OK-only box
                ' is one case.
                Dim nr As Integer = CInt(defaultButton) \ 256
                If nr < przyciski.Count Then fm.ActiveControl = przyciski(nr)
                Return fm.ShowDialog()
            End Using
        End Function

        Private Shared Sub WpiszTekst(ByVal rtb As RichTextBox, ByVal text As String)
            ' A single <c> anywhere centres the whole text; all <c> markers are removed before
            ' splitting.
            Dim srodek As Boolean = text.Contains("<c>")
            Dim gruby As Boolean = False
            Dim zwykla As Font = rtb.Font
            Dim pogrubiona As New Font(zwykla, FontStyle.Bold)
            ' Because the pattern has a capture group, Regex.Split keeps the markers as separate
            ' parts. Adjacent markers produce the empty parts that the "" case skips.
            For Each czesc In Regex.Split(text.Replace("<c>", ""), "(<b>|</b>|<cr>)")
                Select Case czesc
                    Case "<b>" : gruby = True
                    Case "</b>" : gruby = False
                    Case "<cr>" : rtb.AppendText(Environment.NewLine)
                    Case ""
                    Case Else
                        Dim poczatek As Integer = rtb.TextLength
                        rtb.AppendText(czesc)
                        ' Only the run just appended is selected, so the bold state persists
                        ' across <cr> until the next </b>.
                        rtb.Select(poczatek, czesc.Length)
                        rtb.SelectionFont = If(gruby, pogrubiona, zwykla)
                End Select
            Next
            If srodek Then
                rtb.SelectAll()
                rtb.SelectionAlignment = HorizontalAlignment.Center
            End If
            ' Moves the caret to the start and clears the selection left by the formatting.
            rtb.Select(0, 0)
        End Sub

        ''' <summary>
        ''' The list order sets the button order from left to right and the index that defaultButton
        ''' selects.
        ''' </summary>
        Private Shared Function PrzyciskiDla(ByVal buttons As MessageBoxButtons) As List(Of KeyValuePair(Of String, DialogResult))
            Dim l As New List(Of KeyValuePair(Of String, DialogResult))
            Dim dodaj = Sub(t As String, d As DialogResult) l.Add(New KeyValuePair(Of String, DialogResult)(t, d))
            Select Case buttons
                Case MessageBoxButtons.OKCancel : dodaj("OK", DialogResult.OK) : dodaj("Anuluj", DialogResult.Cancel)
                Case MessageBoxButtons.YesNo : dodaj("Tak", DialogResult.Yes) : dodaj("Nie", DialogResult.No)
                Case MessageBoxButtons.YesNoCancel : dodaj("Tak", DialogResult.Yes) : dodaj("Nie", DialogResult.No) : dodaj("Anuluj", DialogResult.Cancel)
                Case MessageBoxButtons.RetryCancel : dodaj("Ponów", DialogResult.Retry) : dodaj("Anuluj", DialogResult.Cancel)
                Case MessageBoxButtons.AbortRetryIgnore : dodaj("Przerwij", DialogResult.Abort) : dodaj("Ponów", DialogResult.Retry) : dodaj("Ignoruj", DialogResult.Ignore)
                ' OK and any value not listed above produce a single OK button.
                Case Else : dodaj("OK", DialogResult.OK)
            End Select
            Return l
        End Function

        Private Shared Function IkonaDla(ByVal icon As MessageBoxIcon) As Icon
            Select Case icon
                Case MessageBoxIcon.Question : Return SystemIcons.Question
                Case MessageBoxIcon.Error : Return SystemIcons.Error
                Case MessageBoxIcon.Warning : Return SystemIcons.Warning
                Case MessageBoxIcon.Information : Return SystemIcons.Information
                ' Other icon values return Nothing, so the picture box is never added.
                Case Else : Return Nothing
            End Select
        End Function
    End Class

End Namespace
