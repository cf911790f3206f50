<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_about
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
        Me.lb_program = New System.Windows.Forms.Label()
        Me.lb_wersja = New System.Windows.Forms.Label()
        Me.lb_licencja = New System.Windows.Forms.Label()
        Me.bt_ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lb_program
        '
        Me.lb_program.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_program.Location = New System.Drawing.Point(12, 15)
        Me.lb_program.Name = "lb_program"
        Me.lb_program.Size = New System.Drawing.Size(400, 40)
        Me.lb_program.TabIndex = 0
        Me.lb_program.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb_wersja
        '
        Me.lb_wersja.Location = New System.Drawing.Point(12, 65)
        Me.lb_wersja.Name = "lb_wersja"
        Me.lb_wersja.Size = New System.Drawing.Size(400, 20)
        Me.lb_wersja.TabIndex = 1
        Me.lb_wersja.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb_licencja
        '
        Me.lb_licencja.Location = New System.Drawing.Point(12, 90)
        Me.lb_licencja.Name = "lb_licencja"
        Me.lb_licencja.Size = New System.Drawing.Size(400, 20)
        Me.lb_licencja.TabIndex = 2
        Me.lb_licencja.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bt_ok
        '
        Me.bt_ok.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bt_ok.Location = New System.Drawing.Point(172, 125)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(80, 25)
        Me.bt_ok.TabIndex = 3
        Me.bt_ok.Text = "OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'fm_about
        '
        Me.AcceptButton = Me.bt_ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_ok
        Me.ClientSize = New System.Drawing.Size(424, 162)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.lb_licencja)
        Me.Controls.Add(Me.lb_wersja)
        Me.Controls.Add(Me.lb_program)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_about"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "O programie"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lb_program As Label
    Friend WithEvents lb_wersja As Label
    Friend WithEvents lb_licencja As Label
    Friend WithEvents bt_ok As Button
End Class
