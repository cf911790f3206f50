<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_OkresyDat
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.bt_popraw = New System.Windows.Forms.Button()
        Me.bt_usun = New System.Windows.Forms.Button()
        Me.bt_dodaj = New System.Windows.Forms.Button()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.bt_OK = New System.Windows.Forms.Button()
        Me.bt_Anuluj = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LMnu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MNU_Okres = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MNU_Rok = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MNU_MC = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_BRok = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LMnu.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.bt_popraw)
        Me.Panel1.Controls.Add(Me.bt_usun)
        Me.Panel1.Controls.Add(Me.bt_dodaj)
        Me.Panel1.Controls.Add(Me.dgv)
        Me.Panel1.Location = New System.Drawing.Point(1, -1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(440, 196)
        Me.Panel1.TabIndex = 0
        '
        'bt_popraw
        '
        Me.bt_popraw.Image = Global.ZestawienieSprzedazy.My.Resources.Resources.Edit_16x16
        Me.bt_popraw.Location = New System.Drawing.Point(404, 88)
        Me.bt_popraw.Name = "bt_popraw"
        Me.bt_popraw.Size = New System.Drawing.Size(25, 25)
        Me.bt_popraw.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.bt_popraw, "Edytuj Okres")
        Me.bt_popraw.UseVisualStyleBackColor = True
        '
        'bt_usun
        '
        Me.bt_usun.Image = Global.ZestawienieSprzedazy.My.Resources.Resources.Delete_16x16
        Me.bt_usun.Location = New System.Drawing.Point(403, 115)
        Me.bt_usun.Name = "bt_usun"
        Me.bt_usun.Size = New System.Drawing.Size(25, 25)
        Me.bt_usun.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.bt_usun, "Popraw Okres")
        Me.bt_usun.UseVisualStyleBackColor = True
        '
        'bt_dodaj
        '
        Me.bt_dodaj.Image = Global.ZestawienieSprzedazy.My.Resources.Resources.Add_16x16
        Me.bt_dodaj.Location = New System.Drawing.Point(403, 61)
        Me.bt_dodaj.Name = "bt_dodaj"
        Me.bt_dodaj.Size = New System.Drawing.Size(25, 25)
        Me.bt_dodaj.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.bt_dodaj, "Dodaj okres")
        Me.bt_dodaj.UseVisualStyleBackColor = True
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Location = New System.Drawing.Point(0, 3)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(397, 190)
        Me.dgv.TabIndex = 0
        '
        'bt_OK
        '
        Me.bt_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_OK.Location = New System.Drawing.Point(274, 201)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(75, 23)
        Me.bt_OK.TabIndex = 1
        Me.bt_OK.Text = "&OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_Anuluj
        '
        Me.bt_Anuluj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_Anuluj.Location = New System.Drawing.Point(355, 201)
        Me.bt_Anuluj.Name = "bt_Anuluj"
        Me.bt_Anuluj.Size = New System.Drawing.Size(75, 23)
        Me.bt_Anuluj.TabIndex = 2
        Me.bt_Anuluj.Text = "&Anuluj"
        Me.bt_Anuluj.UseVisualStyleBackColor = True
        '
        'LMnu
        '
        Me.LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNU_Okres, Me.ToolStripSeparator1, Me.MNU_Rok, Me.MNU_MC, Me.ToolStripSeparator2, Me.MNU_BRok})
        Me.LMnu.Name = "MnuOkres"
        Me.LMnu.Size = New System.Drawing.Size(165, 126)
        '
        'MNU_Okres
        '
        Me.MNU_Okres.Name = "MNU_Okres"
        Me.MNU_Okres.Size = New System.Drawing.Size(164, 22)
        Me.MNU_Okres.Text = "&Dowolny Okres"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(161, 6)
        '
        'MNU_Rok
        '
        Me.MNU_Rok.Name = "MNU_Rok"
        Me.MNU_Rok.Size = New System.Drawing.Size(164, 22)
        Me.MNU_Rok.Text = "Wybrany &Rok"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(161, 6)
        '
        'MNU_MC
        '
        Me.MNU_MC.Name = "MNU_MC"
        Me.MNU_MC.Size = New System.Drawing.Size(164, 22)
        Me.MNU_MC.Text = "Wybrany &Miesiąc"
        '
        'MNU_BRok
        '
        Me.MNU_BRok.Name = "MNU_BRok"
        Me.MNU_BRok.Size = New System.Drawing.Size(164, 22)
        Me.MNU_BRok.Text = "&Bieżący Rok"
        '
        'fm_OkresyDat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.bt_Anuluj
        Me.ClientSize = New System.Drawing.Size(442, 227)
        Me.Controls.Add(Me.bt_Anuluj)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_OkresyDat"
        Me.Text = "Przedziały dat"
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LMnu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents bt_OK As System.Windows.Forms.Button
    Friend WithEvents bt_Anuluj As System.Windows.Forms.Button
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents bt_usun As System.Windows.Forms.Button
    Friend WithEvents bt_dodaj As System.Windows.Forms.Button
    Friend WithEvents bt_popraw As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LMnu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MNU_Okres As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MNU_Rok As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MNU_MC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_BRok As System.Windows.Forms.ToolStripMenuItem
End Class
