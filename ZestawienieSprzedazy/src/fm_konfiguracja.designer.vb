<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_konfiguracja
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_konfiguracja))
        Me.lb_UsersKoszt = New System.Windows.Forms.Label()
        Me.lk_UsersKoszt = New System.Windows.Forms.LinkLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lk_UsersOpiekun = New System.Windows.Forms.LinkLabel()
        Me.lb_UsersOpiekun = New System.Windows.Forms.Label()
        Me.ch_Kolorowanie = New System.Windows.Forms.CheckBox()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.bt_zapisz = New System.Windows.Forms.Button()
        Me.gr = New System.Windows.Forms.GroupBox()
        Me.gr_kontrahenci = New System.Windows.Forms.GroupBox()
        Me.chl_kh = New System.Windows.Forms.CheckedListBox()
        Me.gr_towary = New System.Windows.Forms.GroupBox()
        Me.chl_tw = New System.Windows.Forms.CheckedListBox()
        Me.lk_twZyskCecha = New System.Windows.Forms.LinkLabel()
        Me.lb_twZyskCecha = New System.Windows.Forms.Label()
        Me.gr_Uprawnienia = New System.Windows.Forms.GroupBox()
        Me.lb_UsersWystawcaDok = New System.Windows.Forms.Label()
        Me.lk_UsersWystawcaDok = New System.Windows.Forms.LinkLabel()
        Me.lb_StartProgramu = New System.Windows.Forms.Label()
        Me.lk_StartProgramu = New System.Windows.Forms.LinkLabel()
        Me.gr.SuspendLayout()
        Me.gr_kontrahenci.SuspendLayout()
        Me.gr_towary.SuspendLayout()
        Me.gr_Uprawnienia.SuspendLayout()
        Me.SuspendLayout()
        '
        'lb_UsersKoszt
        '
        Me.lb_UsersKoszt.AutoSize = True
        Me.lb_UsersKoszt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_UsersKoszt.Location = New System.Drawing.Point(6, 55)
        Me.lb_UsersKoszt.Name = "lb_UsersKoszt"
        Me.lb_UsersKoszt.Size = New System.Drawing.Size(96, 15)
        Me.lb_UsersKoszt.TabIndex = 2
        Me.lb_UsersKoszt.Text = "Wyliczeń kosztu:"
        '
        'lk_UsersKoszt
        '
        Me.lk_UsersKoszt.AutoSize = True
        Me.lk_UsersKoszt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lk_UsersKoszt.LinkColor = System.Drawing.Color.Black
        Me.lk_UsersKoszt.Location = New System.Drawing.Point(201, 55)
        Me.lk_UsersKoszt.MaximumSize = New System.Drawing.Size(455, 0)
        Me.lk_UsersKoszt.Name = "lk_UsersKoszt"
        Me.lk_UsersKoszt.Size = New System.Drawing.Size(128, 15)
        Me.lk_UsersKoszt.TabIndex = 3
        Me.lk_UsersKoszt.TabStop = True
        Me.lk_UsersKoszt.Text = "Wybierz użytkowników"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'lk_UsersOpiekun
        '
        Me.lk_UsersOpiekun.AutoSize = True
        Me.lk_UsersOpiekun.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lk_UsersOpiekun.LinkColor = System.Drawing.Color.Black
        Me.lk_UsersOpiekun.Location = New System.Drawing.Point(201, 80)
        Me.lk_UsersOpiekun.MaximumSize = New System.Drawing.Size(455, 0)
        Me.lk_UsersOpiekun.Name = "lk_UsersOpiekun"
        Me.lk_UsersOpiekun.Size = New System.Drawing.Size(128, 15)
        Me.lk_UsersOpiekun.TabIndex = 5
        Me.lk_UsersOpiekun.TabStop = True
        Me.lk_UsersOpiekun.Text = "Wybierz użytkowników"
        '
        'lb_UsersOpiekun
        '
        Me.lb_UsersOpiekun.AutoSize = True
        Me.lb_UsersOpiekun.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_UsersOpiekun.Location = New System.Drawing.Point(6, 80)
        Me.lb_UsersOpiekun.Name = "lb_UsersOpiekun"
        Me.lb_UsersOpiekun.Size = New System.Drawing.Size(173, 15)
        Me.lb_UsersOpiekun.TabIndex = 4
        Me.lb_UsersOpiekun.Text = "Wyboru opiekuna kontrahenta:"
        '
        'ch_Kolorowanie
        '
        Me.ch_Kolorowanie.AutoSize = True
        Me.ch_Kolorowanie.Location = New System.Drawing.Point(12, 184)
        Me.ch_Kolorowanie.Name = "ch_Kolorowanie"
        Me.ch_Kolorowanie.Size = New System.Drawing.Size(216, 17)
        Me.ch_Kolorowanie.TabIndex = 1
        Me.ch_Kolorowanie.Text = "Domyślnie &koloruj zestawienia sprzedaży"
        Me.ch_Kolorowanie.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Image = My.Resources.Resources.Cancel_12x12
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(102, 16)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 25)
        Me.bt_anuluj.TabIndex = 1
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'bt_zapisz
        '
        Me.bt_zapisz.Image = My.Resources.Resources.Save_12x12
        Me.bt_zapisz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_zapisz.Location = New System.Drawing.Point(6, 16)
        Me.bt_zapisz.Name = "bt_zapisz"
        Me.bt_zapisz.Size = New System.Drawing.Size(75, 25)
        Me.bt_zapisz.TabIndex = 0
        Me.bt_zapisz.Text = "&Zapisz"
        Me.bt_zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_zapisz.UseVisualStyleBackColor = True
        '
        'gr
        '
        Me.gr.Controls.Add(Me.bt_zapisz)
        Me.gr.Controls.Add(Me.bt_anuluj)
        Me.gr.Location = New System.Drawing.Point(489, 150)
        Me.gr.Name = "gr"
        Me.gr.Size = New System.Drawing.Size(183, 51)
        Me.gr.TabIndex = 6
        Me.gr.TabStop = False
        '
        'gr_kontrahenci
        '
        Me.gr_kontrahenci.Controls.Add(Me.chl_kh)
        Me.gr_kontrahenci.Location = New System.Drawing.Point(12, 430)
        Me.gr_kontrahenci.Name = "gr_kontrahenci"
        Me.gr_kontrahenci.Size = New System.Drawing.Size(666, 210)
        Me.gr_kontrahenci.TabIndex = 5
        Me.gr_kontrahenci.TabStop = False
        Me.gr_kontrahenci.Text = "Kolumny w zestawieniach kontrahentów"
        '
        'chl_kh
        '
        Me.chl_kh.CheckOnClick = True
        Me.chl_kh.FormattingEnabled = True
        Me.chl_kh.Location = New System.Drawing.Point(6, 19)
        Me.chl_kh.Name = "chl_kh"
        Me.chl_kh.Size = New System.Drawing.Size(654, 184)
        Me.chl_kh.TabIndex = 0
        '
        'gr_towary
        '
        Me.gr_towary.Controls.Add(Me.chl_tw)
        Me.gr_towary.Location = New System.Drawing.Point(12, 230)
        Me.gr_towary.Name = "gr_towary"
        Me.gr_towary.Size = New System.Drawing.Size(666, 194)
        Me.gr_towary.TabIndex = 4
        Me.gr_towary.TabStop = False
        Me.gr_towary.Text = "Kolumny w zestawieniach towarów"
        '
        'chl_tw
        '
        Me.chl_tw.CheckOnClick = True
        Me.chl_tw.FormattingEnabled = True
        Me.chl_tw.Location = New System.Drawing.Point(7, 20)
        Me.chl_tw.Name = "chl_tw"
        Me.chl_tw.Size = New System.Drawing.Size(653, 169)
        Me.chl_tw.TabIndex = 0
        '
        'lk_twZyskCecha
        '
        Me.lk_twZyskCecha.AutoSize = True
        Me.lk_twZyskCecha.LinkColor = System.Drawing.Color.Black
        Me.lk_twZyskCecha.Location = New System.Drawing.Point(355, 205)
        Me.lk_twZyskCecha.Name = "lk_twZyskCecha"
        Me.lk_twZyskCecha.Size = New System.Drawing.Size(78, 13)
        Me.lk_twZyskCecha.TabIndex = 3
        Me.lk_twZyskCecha.TabStop = True
        Me.lk_twZyskCecha.Text = "Wybierz cechę"
        '
        'lb_twZyskCecha
        '
        Me.lb_twZyskCecha.AutoSize = True
        Me.lb_twZyskCecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_twZyskCecha.Location = New System.Drawing.Point(9, 205)
        Me.lb_twZyskCecha.Name = "lb_twZyskCecha"
        Me.lb_twZyskCecha.Size = New System.Drawing.Size(347, 13)
        Me.lb_twZyskCecha.TabIndex = 2
        Me.lb_twZyskCecha.Text = "Cecha towarów do pominięcia liczenia zysku (np. transport):"
        '
        'gr_Uprawnienia
        '
        Me.gr_Uprawnienia.Controls.Add(Me.lb_UsersWystawcaDok)
        Me.gr_Uprawnienia.Controls.Add(Me.lk_UsersWystawcaDok)
        Me.gr_Uprawnienia.Controls.Add(Me.lb_StartProgramu)
        Me.gr_Uprawnienia.Controls.Add(Me.lk_StartProgramu)
        Me.gr_Uprawnienia.Controls.Add(Me.lb_UsersKoszt)
        Me.gr_Uprawnienia.Controls.Add(Me.lk_UsersKoszt)
        Me.gr_Uprawnienia.Controls.Add(Me.lb_UsersOpiekun)
        Me.gr_Uprawnienia.Controls.Add(Me.lk_UsersOpiekun)
        Me.gr_Uprawnienia.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.gr_Uprawnienia.Location = New System.Drawing.Point(12, 12)
        Me.gr_Uprawnienia.Name = "gr_Uprawnienia"
        Me.gr_Uprawnienia.Size = New System.Drawing.Size(671, 132)
        Me.gr_Uprawnienia.TabIndex = 0
        Me.gr_Uprawnienia.TabStop = False
        Me.gr_Uprawnienia.Text = "Uprawnienia - Wybierz użytkowników, z dostępem do:"
        '
        'lb_UsersWystawcaDok
        '
        Me.lb_UsersWystawcaDok.AutoSize = True
        Me.lb_UsersWystawcaDok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_UsersWystawcaDok.Location = New System.Drawing.Point(6, 105)
        Me.lb_UsersWystawcaDok.Name = "lb_UsersWystawcaDok"
        Me.lb_UsersWystawcaDok.Size = New System.Drawing.Size(189, 15)
        Me.lb_UsersWystawcaDok.TabIndex = 6
        Me.lb_UsersWystawcaDok.Text = "Wyborem wystawcy dokumentów:"
        '
        'lk_UsersWystawcaDok
        '
        Me.lk_UsersWystawcaDok.AutoSize = True
        Me.lk_UsersWystawcaDok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lk_UsersWystawcaDok.LinkColor = System.Drawing.Color.Black
        Me.lk_UsersWystawcaDok.Location = New System.Drawing.Point(201, 105)
        Me.lk_UsersWystawcaDok.MaximumSize = New System.Drawing.Size(455, 0)
        Me.lk_UsersWystawcaDok.Name = "lk_UsersWystawcaDok"
        Me.lk_UsersWystawcaDok.Size = New System.Drawing.Size(128, 15)
        Me.lk_UsersWystawcaDok.TabIndex = 7
        Me.lk_UsersWystawcaDok.TabStop = True
        Me.lk_UsersWystawcaDok.Text = "Wybierz użytkowników"
        '
        'lb_StartProgramu
        '
        Me.lb_StartProgramu.AutoSize = True
        Me.lb_StartProgramu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_StartProgramu.Location = New System.Drawing.Point(6, 30)
        Me.lb_StartProgramu.Name = "lb_StartProgramu"
        Me.lb_StartProgramu.Size = New System.Drawing.Size(145, 15)
        Me.lb_StartProgramu.TabIndex = 0
        Me.lb_StartProgramu.Text = "Uruchomienia programu:"
        '
        'lk_StartProgramu
        '
        Me.lk_StartProgramu.AutoSize = True
        Me.lk_StartProgramu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lk_StartProgramu.LinkColor = System.Drawing.Color.Black
        Me.lk_StartProgramu.Location = New System.Drawing.Point(201, 30)
        Me.lk_StartProgramu.MaximumSize = New System.Drawing.Size(455, 0)
        Me.lk_StartProgramu.Name = "lk_StartProgramu"
        Me.lk_StartProgramu.Size = New System.Drawing.Size(128, 15)
        Me.lk_StartProgramu.TabIndex = 1
        Me.lk_StartProgramu.TabStop = True
        Me.lk_StartProgramu.Text = "Wybierz użytkowników"
        '
        'fm_konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(695, 648)
        Me.Controls.Add(Me.gr_Uprawnienia)
        Me.Controls.Add(Me.lb_twZyskCecha)
        Me.Controls.Add(Me.lk_twZyskCecha)
        Me.Controls.Add(Me.gr_kontrahenci)
        Me.Controls.Add(Me.gr_towary)
        Me.Controls.Add(Me.gr)
        Me.Controls.Add(Me.ch_Kolorowanie)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_konfiguracja"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Konfiguracja programu"
        Me.gr.ResumeLayout(False)
        Me.gr_kontrahenci.ResumeLayout(False)
        Me.gr_towary.ResumeLayout(False)
        Me.gr_Uprawnienia.ResumeLayout(False)
        Me.gr_Uprawnienia.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lb_UsersKoszt As Label
    Friend WithEvents bt_zapisz As Button
    Friend WithEvents bt_anuluj As Button
    Friend WithEvents lk_UsersKoszt As LinkLabel
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lk_UsersOpiekun As LinkLabel
    Friend WithEvents lb_UsersOpiekun As Label
    Friend WithEvents ch_Kolorowanie As CheckBox
    Friend WithEvents gr As GroupBox
    Friend WithEvents gr_kontrahenci As GroupBox
    Friend WithEvents chl_kh As CheckedListBox
    Friend WithEvents gr_towary As GroupBox
    Friend WithEvents chl_tw As CheckedListBox
    Friend WithEvents lk_twZyskCecha As LinkLabel
    Friend WithEvents lb_twZyskCecha As Label
    Friend WithEvents gr_Uprawnienia As GroupBox
    Friend WithEvents lb_UsersWystawcaDok As Label
    Friend WithEvents lk_UsersWystawcaDok As LinkLabel
    Friend WithEvents lb_StartProgramu As Label
    Friend WithEvents lk_StartProgramu As LinkLabel
End Class
