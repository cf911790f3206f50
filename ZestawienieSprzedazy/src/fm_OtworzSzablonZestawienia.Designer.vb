Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_OtworzSzablonZestawienia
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_OtworzSzablonZestawienia))
        Me.bt_kasuj = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.bt_exit = New System.Windows.Forms.Button()
        Me.bt_open = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'bt_kasuj
        '
        Me.bt_kasuj.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.bt_kasuj.Image = My.Resources.Resources.Delete_16x16
        Me.bt_kasuj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_kasuj.Location = New System.Drawing.Point(735, 196)
        Me.bt_kasuj.Name = "bt_kasuj"
        Me.bt_kasuj.Size = New System.Drawing.Size(80, 27)
        Me.bt_kasuj.TabIndex = 12
        Me.bt_kasuj.Text = "&Usuń"
        Me.bt_kasuj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_kasuj.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(248, 20)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Zapisane szablony zestawień:"
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeColumns = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Location = New System.Drawing.Point(12, 32)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(717, 355)
        Me.dgv.TabIndex = 11
        '
        'bt_exit
        '
        Me.bt_exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_exit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_exit.Image = My.Resources.Resources.Log_Out_16x16
        Me.bt_exit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_exit.Location = New System.Drawing.Point(735, 360)
        Me.bt_exit.Name = "bt_exit"
        Me.bt_exit.Size = New System.Drawing.Size(80, 27)
        Me.bt_exit.TabIndex = 13
        Me.bt_exit.Text = "&Wyjdź"
        Me.bt_exit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_exit.UseVisualStyleBackColor = True
        '
        'bt_open
        '
        Me.bt_open.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.bt_open.Image = My.Resources.Resources.Files_icon_16x16
        Me.bt_open.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_open.Location = New System.Drawing.Point(735, 163)
        Me.bt_open.Name = "bt_open"
        Me.bt_open.Size = New System.Drawing.Size(80, 27)
        Me.bt_open.TabIndex = 14
        Me.bt_open.Text = "&Otwórz"
        Me.bt_open.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_open.UseVisualStyleBackColor = True
        '
        'fm_OtworzSzablonZestawienia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_exit
        Me.ClientSize = New System.Drawing.Size(824, 400)
        Me.Controls.Add(Me.bt_open)
        Me.Controls.Add(Me.bt_exit)
        Me.Controls.Add(Me.bt_kasuj)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.dgv)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_OtworzSzablonZestawienia"
        Me.Text = "Wybierz zapisany szablon zestawienia"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bt_kasuj As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents dgv As DataGridView
    Friend WithEvents bt_exit As Button
    Friend WithEvents bt_open As Button
End Class
