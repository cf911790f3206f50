Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ch_rok_rok = New System.Windows.Forms.CheckBox()
        Me.bt_SaveExcel = New System.Windows.Forms.Button()
        Me.bt_otworz = New System.Windows.Forms.Button()
        Me.bt_zapisz = New System.Windows.Forms.Button()
        Me.ch_PominUslJedn = New System.Windows.Forms.CheckBox()
        Me.ch_PominZyskTransport = New System.Windows.Forms.CheckBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.WybierzKolumnyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.KopujGridMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KopujRowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KopujCellMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DrukujToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PodgladWydrukuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.F8FiltrDanychToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lb_mag = New System.Windows.Forms.Label()
        Me.lb_Sumowanie = New System.Windows.Forms.Label()
        Me.lb_TwGrupa = New System.Windows.Forms.Label()
        Me.lb_miasto = New System.Windows.Forms.Label()
        Me.lb_Wojewodztwo = New System.Windows.Forms.Label()
        Me.cmb_miasto = New System.Windows.Forms.ComboBox()
        Me.lb_KhGrupa = New System.Windows.Forms.Label()
        Me.lb_KhCecha = New System.Windows.Forms.Label()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.lb_Waluta = New System.Windows.Forms.Label()
        Me.ch_ilosci = New System.Windows.Forms.CheckBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.pg1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.pg_txt = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lb_Dokumenty = New System.Windows.Forms.Label()
        Me.dgv2 = New System.Windows.Forms.DataGridView()
        Me.ch_koszt = New System.Windows.Forms.CheckBox()
        Me.lb_TwCecha = New System.Windows.Forms.Label()
        Me.lk_KhGrupa = New System.Windows.Forms.LinkLabel()
        Me.lk_KhCecha = New System.Windows.Forms.LinkLabel()
        Me.lk_mag = New System.Windows.Forms.LinkLabel()
        Me.lk_TwGrupa = New System.Windows.Forms.LinkLabel()
        Me.lk_TwCecha = New System.Windows.Forms.LinkLabel()
        Me.lk_kopiuj = New System.Windows.Forms.LinkLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ProgramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KonfiguracjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WyjścieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstrukcjaObsługiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.OProgramieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ch_Netto = New System.Windows.Forms.CheckBox()
        Me.bt_przerwij = New System.Windows.Forms.Button()
        Me.ch_StanMag = New System.Windows.Forms.CheckBox()
        Me.lk_OpiekunKh = New System.Windows.Forms.LinkLabel()
        Me.lb_opiekun = New System.Windows.Forms.Label()
        Me.tx_left_filtr = New System.Windows.Forms.TextBox()
        Me.lb_left_filtr = New System.Windows.Forms.Label()
        Me.lk_Kontrahent = New System.Windows.Forms.LinkLabel()
        Me.sb_nazwa = New System.Windows.Forms.Label()
        Me.lk_Okres = New System.Windows.Forms.LinkLabel()
        Me.lk_Dokumenty = New System.Windows.Forms.LinkLabel()
        Me.lk_Wojewodztwo = New System.Windows.Forms.LinkLabel()
        Me.lk_Waluta = New System.Windows.Forms.LinkLabel()
        Me.lk_sumowanie = New System.Windows.Forms.LinkLabel()
        Me.ch_PusteWiersze = New System.Windows.Forms.CheckBox()
        Me.lk_WerDemo = New System.Windows.Forms.Label()
        Me.lk_Firma = New System.Windows.Forms.LinkLabel()
        Me.ch_koloruj = New System.Windows.Forms.CheckBox()
        Me.ch_marza = New System.Windows.Forms.CheckBox()
        Me.ch_zysk = New System.Windows.Forms.CheckBox()
        Me.dgvTmp = New System.Windows.Forms.DataGridView()
        Me.num_PominPlatnoscDni = New System.Windows.Forms.NumericUpDown()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.lk_Kategoria = New System.Windows.Forms.LinkLabel()
        Me.lb_Kategoria = New System.Windows.Forms.Label()
        Me.ch_Zdjecie = New System.Windows.Forms.CheckBox()
        Me.lk_CoLiczyc = New System.Windows.Forms.LinkLabel()
        Me.lb_KhAktywny = New System.Windows.Forms.Label()
        Me.lk_KhAktywny = New System.Windows.Forms.LinkLabel()
        Me.lb_TwAktywny = New System.Windows.Forms.Label()
        Me.lk_TwAktywny = New System.Windows.Forms.LinkLabel()
        Me.lk_WystawilDok = New System.Windows.Forms.LinkLabel()
        Me.lb_WystawilDok = New System.Windows.Forms.Label()
        Me.ch_prowizja = New System.Windows.Forms.CheckBox()
        Me.lb_Pokaz = New System.Windows.Forms.Label()
        Me.pb_przeczytaj = New System.Windows.Forms.PictureBox()
        Me.lk_Platnosc = New System.Windows.Forms.LinkLabel()
        Me.lb_TwModel = New System.Windows.Forms.Label()
        Me.lk_TwModel = New System.Windows.Forms.LinkLabel()
        Me.bt_zamknij = New System.Windows.Forms.Button()
        Me.bt_wylicz = New System.Windows.Forms.Button()
        Me.bt_kh_clear = New System.Windows.Forms.Button()
        Me.bt_drukuj = New System.Windows.Forms.Button()
        Me.bt_kh_add = New System.Windows.Forms.Button()
        Me.bt_left_filtr_ok = New System.Windows.Forms.Button()
        Me.bt_left_filtr_cancel = New System.Windows.Forms.Button()
        Me.lb_ProwPrc = New System.Windows.Forms.Label()
        Me.lb_Prow_Jaka = New System.Windows.Forms.Label()
        Me.lk_ProwJaka = New System.Windows.Forms.LinkLabel()
        Me.num_ProwPrc = New System.Windows.Forms.NumericUpDown()
        Me.PanelDane = New System.Windows.Forms.Panel()
        Me.lk_DokPlatnosc = New System.Windows.Forms.LinkLabel()
        Me.lk_ZyskPlatnosc = New System.Windows.Forms.LinkLabel()
        Me.num_ZyskPlatnoscDni = New System.Windows.Forms.NumericUpDown()
        Me.lb_DokPlatnosc = New System.Windows.Forms.Label()
        Me.Pnl_Platnosci = New System.Windows.Forms.FlowLayoutPanel()
        Me.lb_ZyskPlatnosc = New System.Windows.Forms.Label()
        Me.Pnl_Prowizja = New System.Windows.Forms.FlowLayoutPanel()
        Me.ch_PominProwizjeObrot = New System.Windows.Forms.CheckBox()
        Me.num_PominProwizjeObrot = New System.Windows.Forms.NumericUpDown()
        Me.pic_NewVersion = New System.Windows.Forms.PictureBox()
        Me.lb_TwRodzaj = New System.Windows.Forms.Label()
        Me.lk_TwRodzaj = New System.Windows.Forms.LinkLabel()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.dgvTmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_PominPlatnoscDni, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        CType(Me.pb_przeczytaj, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_ProwPrc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelDane.SuspendLayout()
        CType(Me.num_ZyskPlatnoscDni, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pnl_Platnosci.SuspendLayout()
        Me.Pnl_Prowizja.SuspendLayout()
        CType(Me.num_PominProwizjeObrot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_NewVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ch_rok_rok
        '
        Me.ch_rok_rok.AutoSize = True
        Me.ch_rok_rok.Location = New System.Drawing.Point(197, 146)
        Me.ch_rok_rok.Name = "ch_rok_rok"
        Me.ch_rok_rok.Size = New System.Drawing.Size(155, 17)
        Me.ch_rok_rok.TabIndex = 48
        Me.ch_rok_rok.Text = "Porównuj okresy rok do rok"
        Me.ToolTip1.SetToolTip(Me.ch_rok_rok, "Porównuje analogiczne okresy w latach np. 01.2017 do 01.2016")
        Me.ch_rok_rok.UseVisualStyleBackColor = True
        Me.ch_rok_rok.Visible = False
        '
        'bt_SaveExcel
        '
        Me.bt_SaveExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_SaveExcel.Image = My.Resources.Resources.excel_16x16
        Me.bt_SaveExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_SaveExcel.Location = New System.Drawing.Point(988, 142)
        Me.bt_SaveExcel.Name = "bt_SaveExcel"
        Me.bt_SaveExcel.Size = New System.Drawing.Size(85, 23)
        Me.bt_SaveExcel.TabIndex = 62
        Me.bt_SaveExcel.Text = "Zapisz XLS"
        Me.bt_SaveExcel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.bt_SaveExcel, "Zapisz zestawienie w formacie Excela")
        Me.bt_SaveExcel.UseVisualStyleBackColor = True
        '
        'bt_otworz
        '
        Me.bt_otworz.Image = My.Resources.Resources.Files_icon_16x16
        Me.bt_otworz.Location = New System.Drawing.Point(40, 141)
        Me.bt_otworz.Name = "bt_otworz"
        Me.bt_otworz.Size = New System.Drawing.Size(25, 25)
        Me.bt_otworz.TabIndex = 65
        Me.ToolTip1.SetToolTip(Me.bt_otworz, "Wczytaj zapisane ustawienia zestawienia")
        Me.bt_otworz.UseVisualStyleBackColor = True
        '
        'bt_zapisz
        '
        Me.bt_zapisz.Image = My.Resources.Resources.Save_16x16
        Me.bt_zapisz.Location = New System.Drawing.Point(12, 141)
        Me.bt_zapisz.Name = "bt_zapisz"
        Me.bt_zapisz.Size = New System.Drawing.Size(25, 25)
        Me.bt_zapisz.TabIndex = 64
        Me.ToolTip1.SetToolTip(Me.bt_zapisz, "Zapisz ustawienia zestawienia")
        Me.bt_zapisz.UseVisualStyleBackColor = True
        '
        'ch_PominUslJedn
        '
        Me.ch_PominUslJedn.AutoSize = True
        Me.ch_PominUslJedn.Location = New System.Drawing.Point(587, 3)
        Me.ch_PominUslJedn.Name = "ch_PominUslJedn"
        Me.ch_PominUslJedn.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.ch_PominUslJedn.Size = New System.Drawing.Size(163, 19)
        Me.ch_PominUslJedn.TabIndex = 6
        Me.ch_PominUslJedn.Text = "Pomiń zysk usł. jednorazowe"
        Me.ch_PominUslJedn.UseVisualStyleBackColor = True
        Me.ch_PominUslJedn.Visible = False
        '
        'ch_PominZyskTransport
        '
        Me.ch_PominZyskTransport.AutoSize = True
        Me.ch_PominZyskTransport.Location = New System.Drawing.Point(756, 3)
        Me.ch_PominZyskTransport.Name = "ch_PominZyskTransport"
        Me.ch_PominZyskTransport.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.ch_PominZyskTransport.Size = New System.Drawing.Size(123, 19)
        Me.ch_PominZyskTransport.TabIndex = 7
        Me.ch_PominZyskTransport.Text = "Pomiń zysk transport"
        Me.ch_PominZyskTransport.UseVisualStyleBackColor = True
        Me.ch_PominZyskTransport.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WybierzKolumnyMenuItem, Me.ToolStripSeparator3, Me.KopujGridMenuItem, Me.KopujRowMenuItem, Me.KopujCellMenuItem, Me.ToolStripSeparator1, Me.DrukujToolStripMenuItem, Me.PodgladWydrukuToolStripMenuItem, Me.ToolStripSeparator2, Me.F8FiltrDanychToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(225, 176)
        '
        'WybierzKolumnyMenuItem
        '
        Me.WybierzKolumnyMenuItem.Name = "WybierzKolumnyMenuItem"
        Me.WybierzKolumnyMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.WybierzKolumnyMenuItem.Text = "Wybierz Kolumny"
        Me.WybierzKolumnyMenuItem.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(221, 6)
        Me.ToolStripSeparator3.Visible = False
        '
        'KopujGridMenuItem
        '
        Me.KopujGridMenuItem.Name = "KopujGridMenuItem"
        Me.KopujGridMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.KopujGridMenuItem.Text = "&Kopiuj wszystko do schowka"
        '
        'KopujRowMenuItem
        '
        Me.KopujRowMenuItem.Name = "KopujRowMenuItem"
        Me.KopujRowMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.KopujRowMenuItem.Text = "Kopiuj wiersze do schowka"
        '
        'KopujCellMenuItem
        '
        Me.KopujCellMenuItem.Name = "KopujCellMenuItem"
        Me.KopujCellMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.KopujCellMenuItem.Text = "Kopuj komórkę do schowka"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(221, 6)
        '
        'DrukujToolStripMenuItem
        '
        Me.DrukujToolStripMenuItem.Name = "DrukujToolStripMenuItem"
        Me.DrukujToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.DrukujToolStripMenuItem.Text = "&Drukuj"
        '
        'PodgladWydrukuToolStripMenuItem
        '
        Me.PodgladWydrukuToolStripMenuItem.Name = "PodgladWydrukuToolStripMenuItem"
        Me.PodgladWydrukuToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.PodgladWydrukuToolStripMenuItem.Text = "&Podgląd Wydruku"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(221, 6)
        '
        'F8FiltrDanychToolStripMenuItem
        '
        Me.F8FiltrDanychToolStripMenuItem.Name = "F8FiltrDanychToolStripMenuItem"
        Me.F8FiltrDanychToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.F8FiltrDanychToolStripMenuItem.Text = "F8 - filtr danych"
        '
        'lb_mag
        '
        Me.lb_mag.AutoSize = True
        Me.lb_mag.Location = New System.Drawing.Point(9, 32)
        Me.lb_mag.Name = "lb_mag"
        Me.lb_mag.Size = New System.Drawing.Size(56, 13)
        Me.lb_mag.TabIndex = 2
        Me.lb_mag.Text = "Magazyn: "
        '
        'lb_Sumowanie
        '
        Me.lb_Sumowanie.AutoSize = True
        Me.lb_Sumowanie.Location = New System.Drawing.Point(315, 9)
        Me.lb_Sumowanie.Name = "lb_Sumowanie"
        Me.lb_Sumowanie.Size = New System.Drawing.Size(82, 13)
        Me.lb_Sumowanie.TabIndex = 18
        Me.lb_Sumowanie.Text = "Sumowanie wg:"
        '
        'lb_TwGrupa
        '
        Me.lb_TwGrupa.AutoSize = True
        Me.lb_TwGrupa.Location = New System.Drawing.Point(690, 9)
        Me.lb_TwGrupa.Name = "lb_TwGrupa"
        Me.lb_TwGrupa.Size = New System.Drawing.Size(82, 13)
        Me.lb_TwGrupa.TabIndex = 27
        Me.lb_TwGrupa.Text = "Grupa towarów:"
        '
        'lb_miasto
        '
        Me.lb_miasto.AutoSize = True
        Me.lb_miasto.Location = New System.Drawing.Point(464, 9)
        Me.lb_miasto.Name = "lb_miasto"
        Me.lb_miasto.Size = New System.Drawing.Size(72, 13)
        Me.lb_miasto.TabIndex = 20
        Me.lb_miasto.Text = "Firma Miasto: "
        '
        'lb_Wojewodztwo
        '
        Me.lb_Wojewodztwo.AutoSize = True
        Me.lb_Wojewodztwo.Location = New System.Drawing.Point(464, 32)
        Me.lb_Wojewodztwo.Name = "lb_Wojewodztwo"
        Me.lb_Wojewodztwo.Size = New System.Drawing.Size(80, 13)
        Me.lb_Wojewodztwo.TabIndex = 22
        Me.lb_Wojewodztwo.Text = "Województwo: "
        '
        'cmb_miasto
        '
        Me.cmb_miasto.Items.AddRange(New Object() {"miesiąc", "kwartał", "rok"})
        Me.cmb_miasto.Location = New System.Drawing.Point(550, 6)
        Me.cmb_miasto.Name = "cmb_miasto"
        Me.cmb_miasto.Size = New System.Drawing.Size(134, 21)
        Me.cmb_miasto.TabIndex = 21
        '
        'lb_KhGrupa
        '
        Me.lb_KhGrupa.AutoSize = True
        Me.lb_KhGrupa.Location = New System.Drawing.Point(910, 9)
        Me.lb_KhGrupa.Name = "lb_KhGrupa"
        Me.lb_KhGrupa.Size = New System.Drawing.Size(66, 13)
        Me.lb_KhGrupa.TabIndex = 35
        Me.lb_KhGrupa.Text = "Grupa kontr."
        '
        'lb_KhCecha
        '
        Me.lb_KhCecha.AutoSize = True
        Me.lb_KhCecha.Location = New System.Drawing.Point(910, 32)
        Me.lb_KhCecha.Name = "lb_KhCecha"
        Me.lb_KhCecha.Size = New System.Drawing.Size(68, 13)
        Me.lb_KhCecha.TabIndex = 37
        Me.lb_KhCecha.Text = "Cecha kontr."
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgv.Location = New System.Drawing.Point(9, 3)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(1149, 428)
        Me.dgv.TabIndex = 0
        '
        'lb_Waluta
        '
        Me.lb_Waluta.AutoSize = True
        Me.lb_Waluta.Location = New System.Drawing.Point(864, 98)
        Me.lb_Waluta.Name = "lb_Waluta"
        Me.lb_Waluta.Size = New System.Drawing.Size(44, 13)
        Me.lb_Waluta.TabIndex = 44
        Me.lb_Waluta.Text = "Waluta:"
        '
        'ch_ilosci
        '
        Me.ch_ilosci.AutoSize = True
        Me.ch_ilosci.Location = New System.Drawing.Point(493, 146)
        Me.ch_ilosci.Name = "ch_ilosci"
        Me.ch_ilosci.Size = New System.Drawing.Size(50, 17)
        Me.ch_ilosci.TabIndex = 51
        Me.ch_ilosci.Text = "&Ilości"
        Me.ch_ilosci.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pg1, Me.pg_txt})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 727)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1168, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'pg1
        '
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(300, 16)
        Me.pg1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pg1.Visible = False
        '
        'pg_txt
        '
        Me.pg_txt.Name = "pg_txt"
        Me.pg_txt.Size = New System.Drawing.Size(79, 17)
        Me.pg_txt.Text = "Zalogowano: "
        '
        'lb_Dokumenty
        '
        Me.lb_Dokumenty.AutoSize = True
        Me.lb_Dokumenty.Location = New System.Drawing.Point(9, 54)
        Me.lb_Dokumenty.Name = "lb_Dokumenty"
        Me.lb_Dokumenty.Size = New System.Drawing.Size(64, 13)
        Me.lb_Dokumenty.TabIndex = 4
        Me.lb_Dokumenty.Text = "Dokumenty:"
        '
        'dgv2
        '
        Me.dgv2.AllowUserToAddRows = False
        Me.dgv2.AllowUserToDeleteRows = False
        Me.dgv2.AllowUserToResizeRows = False
        Me.dgv2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv2.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgv2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv2.ColumnHeadersVisible = False
        Me.dgv2.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgv2.Location = New System.Drawing.Point(9, 430)
        Me.dgv2.MultiSelect = False
        Me.dgv2.Name = "dgv2"
        Me.dgv2.ReadOnly = True
        Me.dgv2.RowHeadersVisible = False
        Me.dgv2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgv2.ShowCellErrors = False
        Me.dgv2.Size = New System.Drawing.Size(1149, 45)
        Me.dgv2.TabIndex = 1
        '
        'ch_koszt
        '
        Me.ch_koszt.AutoSize = True
        Me.ch_koszt.Location = New System.Drawing.Point(629, 146)
        Me.ch_koszt.Name = "ch_koszt"
        Me.ch_koszt.Size = New System.Drawing.Size(52, 17)
        Me.ch_koszt.TabIndex = 53
        Me.ch_koszt.Text = "Kos&zt"
        Me.ch_koszt.UseVisualStyleBackColor = True
        '
        'lb_TwCecha
        '
        Me.lb_TwCecha.AutoSize = True
        Me.lb_TwCecha.Location = New System.Drawing.Point(690, 32)
        Me.lb_TwCecha.Name = "lb_TwCecha"
        Me.lb_TwCecha.Size = New System.Drawing.Size(84, 13)
        Me.lb_TwCecha.TabIndex = 29
        Me.lb_TwCecha.Text = "Cecha towarów:"
        '
        'lk_KhGrupa
        '
        Me.lk_KhGrupa.AutoSize = True
        Me.lk_KhGrupa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_KhGrupa.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_KhGrupa.Location = New System.Drawing.Point(978, 9)
        Me.lk_KhGrupa.MaximumSize = New System.Drawing.Size(143, 18)
        Me.lk_KhGrupa.Name = "lk_KhGrupa"
        Me.lk_KhGrupa.Size = New System.Drawing.Size(45, 13)
        Me.lk_KhGrupa.TabIndex = 36
        Me.lk_KhGrupa.TabStop = True
        Me.lk_KhGrupa.Text = "Wybierz"
        '
        'lk_KhCecha
        '
        Me.lk_KhCecha.AutoSize = True
        Me.lk_KhCecha.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_KhCecha.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_KhCecha.Location = New System.Drawing.Point(978, 32)
        Me.lk_KhCecha.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_KhCecha.Name = "lk_KhCecha"
        Me.lk_KhCecha.Size = New System.Drawing.Size(45, 13)
        Me.lk_KhCecha.TabIndex = 38
        Me.lk_KhCecha.TabStop = True
        Me.lk_KhCecha.Text = "Wybierz"
        '
        'lk_mag
        '
        Me.lk_mag.AutoSize = True
        Me.lk_mag.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_mag.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_mag.Location = New System.Drawing.Point(69, 32)
        Me.lk_mag.MaximumSize = New System.Drawing.Size(172, 15)
        Me.lk_mag.Name = "lk_mag"
        Me.lk_mag.Size = New System.Drawing.Size(45, 13)
        Me.lk_mag.TabIndex = 3
        Me.lk_mag.TabStop = True
        Me.lk_mag.Text = "Wybierz"
        '
        'lk_TwGrupa
        '
        Me.lk_TwGrupa.AutoSize = True
        Me.lk_TwGrupa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwGrupa.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwGrupa.Location = New System.Drawing.Point(777, 9)
        Me.lk_TwGrupa.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_TwGrupa.Name = "lk_TwGrupa"
        Me.lk_TwGrupa.Size = New System.Drawing.Size(45, 13)
        Me.lk_TwGrupa.TabIndex = 28
        Me.lk_TwGrupa.TabStop = True
        Me.lk_TwGrupa.Text = "Wybierz"
        '
        'lk_TwCecha
        '
        Me.lk_TwCecha.AutoSize = True
        Me.lk_TwCecha.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwCecha.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwCecha.Location = New System.Drawing.Point(777, 32)
        Me.lk_TwCecha.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_TwCecha.Name = "lk_TwCecha"
        Me.lk_TwCecha.Size = New System.Drawing.Size(45, 13)
        Me.lk_TwCecha.TabIndex = 30
        Me.lk_TwCecha.TabStop = True
        Me.lk_TwCecha.Text = "Wybierz"
        '
        'lk_kopiuj
        '
        Me.lk_kopiuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lk_kopiuj.AutoSize = True
        Me.lk_kopiuj.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_kopiuj.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_kopiuj.Location = New System.Drawing.Point(1060, 119)
        Me.lk_kopiuj.Name = "lk_kopiuj"
        Me.lk_kopiuj.Size = New System.Drawing.Size(97, 13)
        Me.lk_kopiuj.TabIndex = 59
        Me.lk_kopiuj.TabStop = True
        Me.lk_kopiuj.Text = "Kopiuj do schowka"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgramToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1168, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ProgramToolStripMenuItem
        '
        Me.ProgramToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KonfiguracjaToolStripMenuItem, Me.WyjścieToolStripMenuItem})
        Me.ProgramToolStripMenuItem.Name = "ProgramToolStripMenuItem"
        Me.ProgramToolStripMenuItem.Size = New System.Drawing.Size(65, 20)
        Me.ProgramToolStripMenuItem.Text = "&Program"
        '
        'KonfiguracjaToolStripMenuItem
        '
        Me.KonfiguracjaToolStripMenuItem.Image = My.Resources.Resources.Settings_16x16
        Me.KonfiguracjaToolStripMenuItem.Name = "KonfiguracjaToolStripMenuItem"
        Me.KonfiguracjaToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.KonfiguracjaToolStripMenuItem.Text = "&Konfiguracja"
        '
        'WyjścieToolStripMenuItem
        '
        Me.WyjścieToolStripMenuItem.Image = My.Resources.Resources.Log_Out_16x16
        Me.WyjścieToolStripMenuItem.Name = "WyjścieToolStripMenuItem"
        Me.WyjścieToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.WyjścieToolStripMenuItem.Text = "&Wyjście"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InstrukcjaObsługiToolStripMenuItem, Me.ToolStripSeparator4, Me.OProgramieToolStripMenuItem})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "P&omoc"
        '
        'InstrukcjaObsługiToolStripMenuItem
        '
        Me.InstrukcjaObsługiToolStripMenuItem.Image = My.Resources.Resources.Help_16x16
        Me.InstrukcjaObsługiToolStripMenuItem.Name = "InstrukcjaObsługiToolStripMenuItem"
        Me.InstrukcjaObsługiToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.InstrukcjaObsługiToolStripMenuItem.Text = "&Instrukcja obsługi"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(168, 6)
        '
        'OProgramieToolStripMenuItem
        '
        Me.OProgramieToolStripMenuItem.Image = My.Resources.Resources.info
        Me.OProgramieToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OProgramieToolStripMenuItem.Name = "OProgramieToolStripMenuItem"
        Me.OProgramieToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.OProgramieToolStripMenuItem.Text = "&O programie"
        '
        'ch_Netto
        '
        Me.ch_Netto.AutoSize = True
        Me.ch_Netto.Checked = True
        Me.ch_Netto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_Netto.Location = New System.Drawing.Point(406, 146)
        Me.ch_Netto.Name = "ch_Netto"
        Me.ch_Netto.Size = New System.Drawing.Size(81, 17)
        Me.ch_Netto.TabIndex = 50
        Me.ch_Netto.Text = "Wart. &Netto"
        Me.ch_Netto.UseVisualStyleBackColor = True
        '
        'bt_przerwij
        '
        Me.bt_przerwij.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_przerwij.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.bt_przerwij.ForeColor = System.Drawing.Color.Red
        Me.bt_przerwij.Location = New System.Drawing.Point(1077, 115)
        Me.bt_przerwij.Name = "bt_przerwij"
        Me.bt_przerwij.Size = New System.Drawing.Size(80, 21)
        Me.bt_przerwij.TabIndex = 60
        Me.bt_przerwij.Text = "PRZERWIJ"
        Me.bt_przerwij.UseVisualStyleBackColor = True
        Me.bt_przerwij.Visible = False
        '
        'ch_StanMag
        '
        Me.ch_StanMag.AutoSize = True
        Me.ch_StanMag.Location = New System.Drawing.Point(549, 146)
        Me.ch_StanMag.Name = "ch_StanMag"
        Me.ch_StanMag.Size = New System.Drawing.Size(75, 17)
        Me.ch_StanMag.TabIndex = 52
        Me.ch_StanMag.Text = "&Stan Mag."
        Me.ch_StanMag.UseVisualStyleBackColor = True
        '
        'lk_OpiekunKh
        '
        Me.lk_OpiekunKh.AutoSize = True
        Me.lk_OpiekunKh.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_OpiekunKh.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_OpiekunKh.Location = New System.Drawing.Point(128, 98)
        Me.lk_OpiekunKh.MaximumSize = New System.Drawing.Size(312, 0)
        Me.lk_OpiekunKh.Name = "lk_OpiekunKh"
        Me.lk_OpiekunKh.Size = New System.Drawing.Size(45, 13)
        Me.lk_OpiekunKh.TabIndex = 9
        Me.lk_OpiekunKh.TabStop = True
        Me.lk_OpiekunKh.Text = "Wybierz"
        '
        'lb_opiekun
        '
        Me.lb_opiekun.AutoSize = True
        Me.lb_opiekun.Location = New System.Drawing.Point(9, 98)
        Me.lb_opiekun.Name = "lb_opiekun"
        Me.lb_opiekun.Size = New System.Drawing.Size(113, 13)
        Me.lb_opiekun.TabIndex = 8
        Me.lb_opiekun.Text = "Opiekun kontrahenta: "
        '
        'tx_left_filtr
        '
        Me.tx_left_filtr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_left_filtr.Location = New System.Drawing.Point(690, 115)
        Me.tx_left_filtr.Name = "tx_left_filtr"
        Me.tx_left_filtr.Size = New System.Drawing.Size(352, 13)
        Me.tx_left_filtr.TabIndex = 11
        Me.tx_left_filtr.Visible = False
        '
        'lb_left_filtr
        '
        Me.lb_left_filtr.AutoSize = True
        Me.lb_left_filtr.Location = New System.Drawing.Point(658, 118)
        Me.lb_left_filtr.Name = "lb_left_filtr"
        Me.lb_left_filtr.Size = New System.Drawing.Size(26, 13)
        Me.lb_left_filtr.TabIndex = 10
        Me.lb_left_filtr.Text = "Filtr:"
        Me.lb_left_filtr.Visible = False
        '
        'lk_Kontrahent
        '
        Me.lk_Kontrahent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lk_Kontrahent.AutoSize = True
        Me.lk_Kontrahent.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Kontrahent.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Kontrahent.Location = New System.Drawing.Point(136, 120)
        Me.lk_Kontrahent.MaximumSize = New System.Drawing.Size(800, 0)
        Me.lk_Kontrahent.Name = "lk_Kontrahent"
        Me.lk_Kontrahent.Size = New System.Drawing.Size(45, 13)
        Me.lk_Kontrahent.TabIndex = 17
        Me.lk_Kontrahent.TabStop = True
        Me.lk_Kontrahent.Text = "Wybierz"
        '
        'sb_nazwa
        '
        Me.sb_nazwa.AutoSize = True
        Me.sb_nazwa.Location = New System.Drawing.Point(585, 117)
        Me.sb_nazwa.Name = "sb_nazwa"
        Me.sb_nazwa.Size = New System.Drawing.Size(64, 13)
        Me.sb_nazwa.TabIndex = 46
        Me.sb_nazwa.Text = "Nazwa firmy"
        Me.sb_nazwa.Visible = False
        '
        'lk_Okres
        '
        Me.lk_Okres.AutoSize = True
        Me.lk_Okres.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Okres.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Okres.Location = New System.Drawing.Point(155, 9)
        Me.lk_Okres.MaximumSize = New System.Drawing.Size(143, 18)
        Me.lk_Okres.Name = "lk_Okres"
        Me.lk_Okres.Size = New System.Drawing.Size(45, 13)
        Me.lk_Okres.TabIndex = 1
        Me.lk_Okres.TabStop = True
        Me.lk_Okres.Text = "Wybierz"
        '
        'lk_Dokumenty
        '
        Me.lk_Dokumenty.AutoSize = True
        Me.lk_Dokumenty.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Dokumenty.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Dokumenty.Location = New System.Drawing.Point(77, 54)
        Me.lk_Dokumenty.MaximumSize = New System.Drawing.Size(382, 15)
        Me.lk_Dokumenty.Name = "lk_Dokumenty"
        Me.lk_Dokumenty.Size = New System.Drawing.Size(45, 13)
        Me.lk_Dokumenty.TabIndex = 5
        Me.lk_Dokumenty.TabStop = True
        Me.lk_Dokumenty.Text = "Wybierz"
        '
        'lk_Wojewodztwo
        '
        Me.lk_Wojewodztwo.AutoSize = True
        Me.lk_Wojewodztwo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Wojewodztwo.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Wojewodztwo.Location = New System.Drawing.Point(550, 32)
        Me.lk_Wojewodztwo.MaximumSize = New System.Drawing.Size(132, 18)
        Me.lk_Wojewodztwo.Name = "lk_Wojewodztwo"
        Me.lk_Wojewodztwo.Size = New System.Drawing.Size(45, 13)
        Me.lk_Wojewodztwo.TabIndex = 23
        Me.lk_Wojewodztwo.TabStop = True
        Me.lk_Wojewodztwo.Text = "Wybierz"
        '
        'lk_Waluta
        '
        Me.lk_Waluta.AutoSize = True
        Me.lk_Waluta.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Waluta.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Waluta.Location = New System.Drawing.Point(910, 98)
        Me.lk_Waluta.MaximumSize = New System.Drawing.Size(150, 18)
        Me.lk_Waluta.Name = "lk_Waluta"
        Me.lk_Waluta.Size = New System.Drawing.Size(45, 13)
        Me.lk_Waluta.TabIndex = 45
        Me.lk_Waluta.TabStop = True
        Me.lk_Waluta.Text = "Wybierz"
        '
        'lk_sumowanie
        '
        Me.lk_sumowanie.AutoSize = True
        Me.lk_sumowanie.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_sumowanie.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_sumowanie.Location = New System.Drawing.Point(398, 9)
        Me.lk_sumowanie.MaximumSize = New System.Drawing.Size(140, 18)
        Me.lk_sumowanie.Name = "lk_sumowanie"
        Me.lk_sumowanie.Size = New System.Drawing.Size(45, 13)
        Me.lk_sumowanie.TabIndex = 19
        Me.lk_sumowanie.TabStop = True
        Me.lk_sumowanie.Text = "Wybierz"
        '
        'ch_PusteWiersze
        '
        Me.ch_PusteWiersze.AutoSize = True
        Me.ch_PusteWiersze.Location = New System.Drawing.Point(467, 53)
        Me.ch_PusteWiersze.Name = "ch_PusteWiersze"
        Me.ch_PusteWiersze.Size = New System.Drawing.Size(94, 17)
        Me.ch_PusteWiersze.TabIndex = 24
        Me.ch_PusteWiersze.Text = "Puste Wiersze"
        Me.ch_PusteWiersze.UseVisualStyleBackColor = True
        '
        'lk_WerDemo
        '
        Me.lk_WerDemo.AutoSize = True
        Me.lk_WerDemo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lk_WerDemo.ForeColor = System.Drawing.Color.Red
        Me.lk_WerDemo.Location = New System.Drawing.Point(758, 1)
        Me.lk_WerDemo.Name = "lk_WerDemo"
        Me.lk_WerDemo.Size = New System.Drawing.Size(121, 20)
        Me.lk_WerDemo.TabIndex = 6
        Me.lk_WerDemo.Text = "Wersja DEMO"
        Me.lk_WerDemo.Visible = False
        '
        'lk_Firma
        '
        Me.lk_Firma.AutoSize = True
        Me.lk_Firma.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Firma.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Firma.Location = New System.Drawing.Point(13, 120)
        Me.lk_Firma.MaximumSize = New System.Drawing.Size(143, 18)
        Me.lk_Firma.Name = "lk_Firma"
        Me.lk_Firma.Size = New System.Drawing.Size(45, 13)
        Me.lk_Firma.TabIndex = 14
        Me.lk_Firma.TabStop = True
        Me.lk_Firma.Text = "Wybierz"
        '
        'ch_koloruj
        '
        Me.ch_koloruj.AutoSize = True
        Me.ch_koloruj.Checked = True
        Me.ch_koloruj.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_koloruj.Location = New System.Drawing.Point(75, 146)
        Me.ch_koloruj.Name = "ch_koloruj"
        Me.ch_koloruj.Size = New System.Drawing.Size(118, 17)
        Me.ch_koloruj.TabIndex = 47
        Me.ch_koloruj.Text = "Koloruj Zestawienia"
        Me.ch_koloruj.UseVisualStyleBackColor = True
        '
        'ch_marza
        '
        Me.ch_marza.AutoSize = True
        Me.ch_marza.Location = New System.Drawing.Point(687, 146)
        Me.ch_marza.Name = "ch_marza"
        Me.ch_marza.Size = New System.Drawing.Size(55, 17)
        Me.ch_marza.TabIndex = 54
        Me.ch_marza.Text = "&Marzę"
        Me.ch_marza.UseVisualStyleBackColor = True
        '
        'ch_zysk
        '
        Me.ch_zysk.AutoSize = True
        Me.ch_zysk.Location = New System.Drawing.Point(748, 146)
        Me.ch_zysk.Name = "ch_zysk"
        Me.ch_zysk.Size = New System.Drawing.Size(49, 17)
        Me.ch_zysk.TabIndex = 55
        Me.ch_zysk.Text = "&Zysk"
        Me.ch_zysk.UseVisualStyleBackColor = True
        '
        'dgvTmp
        '
        Me.dgvTmp.AllowUserToAddRows = False
        Me.dgvTmp.AllowUserToDeleteRows = False
        Me.dgvTmp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTmp.Location = New System.Drawing.Point(1090, 9)
        Me.dgvTmp.MultiSelect = False
        Me.dgvTmp.Name = "dgvTmp"
        Me.dgvTmp.ReadOnly = True
        Me.dgvTmp.RowHeadersVisible = False
        Me.dgvTmp.Size = New System.Drawing.Size(51, 28)
        Me.dgvTmp.TabIndex = 66
        Me.dgvTmp.Visible = False
        '
        'num_PominPlatnoscDni
        '
        Me.num_PominPlatnoscDni.Location = New System.Drawing.Point(247, 3)
        Me.num_PominPlatnoscDni.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.num_PominPlatnoscDni.Name = "num_PominPlatnoscDni"
        Me.num_PominPlatnoscDni.Size = New System.Drawing.Size(50, 20)
        Me.num_PominPlatnoscDni.TabIndex = 2
        Me.num_PominPlatnoscDni.Visible = False
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.lb_TwRodzaj)
        Me.PanelTop.Controls.Add(Me.lk_TwRodzaj)
        Me.PanelTop.Controls.Add(Me.lk_Kategoria)
        Me.PanelTop.Controls.Add(Me.lb_Kategoria)
        Me.PanelTop.Controls.Add(Me.ch_Zdjecie)
        Me.PanelTop.Controls.Add(Me.lk_CoLiczyc)
        Me.PanelTop.Controls.Add(Me.lb_KhAktywny)
        Me.PanelTop.Controls.Add(Me.lk_KhAktywny)
        Me.PanelTop.Controls.Add(Me.lb_TwAktywny)
        Me.PanelTop.Controls.Add(Me.lk_TwAktywny)
        Me.PanelTop.Controls.Add(Me.lk_WystawilDok)
        Me.PanelTop.Controls.Add(Me.lb_WystawilDok)
        Me.PanelTop.Controls.Add(Me.ch_prowizja)
        Me.PanelTop.Controls.Add(Me.lb_Pokaz)
        Me.PanelTop.Controls.Add(Me.pb_przeczytaj)
        Me.PanelTop.Controls.Add(Me.lk_Platnosc)
        Me.PanelTop.Controls.Add(Me.lb_TwModel)
        Me.PanelTop.Controls.Add(Me.lk_TwModel)
        Me.PanelTop.Controls.Add(Me.lb_mag)
        Me.PanelTop.Controls.Add(Me.tx_left_filtr)
        Me.PanelTop.Controls.Add(Me.lb_left_filtr)
        Me.PanelTop.Controls.Add(Me.lb_Sumowanie)
        Me.PanelTop.Controls.Add(Me.lb_TwGrupa)
        Me.PanelTop.Controls.Add(Me.lb_miasto)
        Me.PanelTop.Controls.Add(Me.lb_Wojewodztwo)
        Me.PanelTop.Controls.Add(Me.ch_rok_rok)
        Me.PanelTop.Controls.Add(Me.cmb_miasto)
        Me.PanelTop.Controls.Add(Me.bt_SaveExcel)
        Me.PanelTop.Controls.Add(Me.bt_zamknij)
        Me.PanelTop.Controls.Add(Me.dgvTmp)
        Me.PanelTop.Controls.Add(Me.lb_KhGrupa)
        Me.PanelTop.Controls.Add(Me.ch_zysk)
        Me.PanelTop.Controls.Add(Me.ch_ilosci)
        Me.PanelTop.Controls.Add(Me.ch_marza)
        Me.PanelTop.Controls.Add(Me.lb_KhCecha)
        Me.PanelTop.Controls.Add(Me.ch_koloruj)
        Me.PanelTop.Controls.Add(Me.lb_Waluta)
        Me.PanelTop.Controls.Add(Me.bt_otworz)
        Me.PanelTop.Controls.Add(Me.lb_Dokumenty)
        Me.PanelTop.Controls.Add(Me.bt_zapisz)
        Me.PanelTop.Controls.Add(Me.ch_koszt)
        Me.PanelTop.Controls.Add(Me.lk_Firma)
        Me.PanelTop.Controls.Add(Me.bt_wylicz)
        Me.PanelTop.Controls.Add(Me.lb_TwCecha)
        Me.PanelTop.Controls.Add(Me.ch_PusteWiersze)
        Me.PanelTop.Controls.Add(Me.lk_KhGrupa)
        Me.PanelTop.Controls.Add(Me.lk_sumowanie)
        Me.PanelTop.Controls.Add(Me.lk_KhCecha)
        Me.PanelTop.Controls.Add(Me.lk_Waluta)
        Me.PanelTop.Controls.Add(Me.lk_Wojewodztwo)
        Me.PanelTop.Controls.Add(Me.lk_mag)
        Me.PanelTop.Controls.Add(Me.lk_TwGrupa)
        Me.PanelTop.Controls.Add(Me.lk_Dokumenty)
        Me.PanelTop.Controls.Add(Me.lk_TwCecha)
        Me.PanelTop.Controls.Add(Me.lk_Okres)
        Me.PanelTop.Controls.Add(Me.ch_Netto)
        Me.PanelTop.Controls.Add(Me.bt_kh_clear)
        Me.PanelTop.Controls.Add(Me.bt_drukuj)
        Me.PanelTop.Controls.Add(Me.sb_nazwa)
        Me.PanelTop.Controls.Add(Me.bt_przerwij)
        Me.PanelTop.Controls.Add(Me.bt_kh_add)
        Me.PanelTop.Controls.Add(Me.ch_StanMag)
        Me.PanelTop.Controls.Add(Me.lk_Kontrahent)
        Me.PanelTop.Controls.Add(Me.lk_OpiekunKh)
        Me.PanelTop.Controls.Add(Me.bt_left_filtr_ok)
        Me.PanelTop.Controls.Add(Me.lb_opiekun)
        Me.PanelTop.Controls.Add(Me.bt_left_filtr_cancel)
        Me.PanelTop.Controls.Add(Me.lk_kopiuj)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 24)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1168, 171)
        Me.PanelTop.TabIndex = 1
        '
        'lk_Kategoria
        '
        Me.lk_Kategoria.AutoSize = True
        Me.lk_Kategoria.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Kategoria.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Kategoria.Location = New System.Drawing.Point(376, 77)
        Me.lk_Kategoria.MaximumSize = New System.Drawing.Size(305, 0)
        Me.lk_Kategoria.Name = "lk_Kategoria"
        Me.lk_Kategoria.Size = New System.Drawing.Size(45, 13)
        Me.lk_Kategoria.TabIndex = 26
        Me.lk_Kategoria.TabStop = True
        Me.lk_Kategoria.Text = "Wybierz"
        '
        'lb_Kategoria
        '
        Me.lb_Kategoria.AutoSize = True
        Me.lb_Kategoria.Location = New System.Drawing.Point(315, 76)
        Me.lb_Kategoria.Name = "lb_Kategoria"
        Me.lb_Kategoria.Size = New System.Drawing.Size(55, 13)
        Me.lb_Kategoria.TabIndex = 25
        Me.lb_Kategoria.Text = "Kategoria:"
        '
        'ch_Zdjecie
        '
        Me.ch_Zdjecie.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ch_Zdjecie.Appearance = System.Windows.Forms.Appearance.Button
        Me.ch_Zdjecie.AutoSize = True
        Me.ch_Zdjecie.Image = My.Resources.Resources.Image_JPEG_icon_16x16
        Me.ch_Zdjecie.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ch_Zdjecie.Location = New System.Drawing.Point(885, 142)
        Me.ch_Zdjecie.Name = "ch_Zdjecie"
        Me.ch_Zdjecie.Size = New System.Drawing.Size(100, 23)
        Me.ch_Zdjecie.TabIndex = 61
        Me.ch_Zdjecie.Text = "    Zdjęcie Tw(F9)"
        Me.ch_Zdjecie.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ch_Zdjecie.UseVisualStyleBackColor = False
        Me.ch_Zdjecie.Visible = False
        '
        'lk_CoLiczyc
        '
        Me.lk_CoLiczyc.AutoSize = True
        Me.lk_CoLiczyc.BackColor = System.Drawing.Color.Azure
        Me.lk_CoLiczyc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_CoLiczyc.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_CoLiczyc.Location = New System.Drawing.Point(460, 98)
        Me.lk_CoLiczyc.MaximumSize = New System.Drawing.Size(543, 15)
        Me.lk_CoLiczyc.Name = "lk_CoLiczyc"
        Me.lk_CoLiczyc.Size = New System.Drawing.Size(45, 13)
        Me.lk_CoLiczyc.TabIndex = 43
        Me.lk_CoLiczyc.TabStop = True
        Me.lk_CoLiczyc.Text = "Wybierz"
        '
        'lb_KhAktywny
        '
        Me.lb_KhAktywny.AutoSize = True
        Me.lb_KhAktywny.Location = New System.Drawing.Point(910, 54)
        Me.lb_KhAktywny.Name = "lb_KhAktywny"
        Me.lb_KhAktywny.Size = New System.Drawing.Size(67, 13)
        Me.lb_KhAktywny.TabIndex = 39
        Me.lb_KhAktywny.Text = "Status kontr."
        '
        'lk_KhAktywny
        '
        Me.lk_KhAktywny.AutoSize = True
        Me.lk_KhAktywny.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_KhAktywny.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_KhAktywny.Location = New System.Drawing.Point(978, 54)
        Me.lk_KhAktywny.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_KhAktywny.Name = "lk_KhAktywny"
        Me.lk_KhAktywny.Size = New System.Drawing.Size(45, 13)
        Me.lk_KhAktywny.TabIndex = 40
        Me.lk_KhAktywny.TabStop = True
        Me.lk_KhAktywny.Text = "Wybierz"
        '
        'lb_TwAktywny
        '
        Me.lb_TwAktywny.AutoSize = True
        Me.lb_TwAktywny.Location = New System.Drawing.Point(690, 76)
        Me.lb_TwAktywny.Name = "lb_TwAktywny"
        Me.lb_TwAktywny.Size = New System.Drawing.Size(83, 13)
        Me.lb_TwAktywny.TabIndex = 33
        Me.lb_TwAktywny.Text = "Status towarów:"
        '
        'lk_TwAktywny
        '
        Me.lk_TwAktywny.AutoSize = True
        Me.lk_TwAktywny.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwAktywny.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwAktywny.Location = New System.Drawing.Point(777, 76)
        Me.lk_TwAktywny.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_TwAktywny.Name = "lk_TwAktywny"
        Me.lk_TwAktywny.Size = New System.Drawing.Size(45, 13)
        Me.lk_TwAktywny.TabIndex = 34
        Me.lk_TwAktywny.TabStop = True
        Me.lk_TwAktywny.Text = "Wybierz"
        '
        'lk_WystawilDok
        '
        Me.lk_WystawilDok.AutoSize = True
        Me.lk_WystawilDok.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_WystawilDok.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_WystawilDok.Location = New System.Drawing.Point(119, 76)
        Me.lk_WystawilDok.MaximumSize = New System.Drawing.Size(197, 0)
        Me.lk_WystawilDok.Name = "lk_WystawilDok"
        Me.lk_WystawilDok.Size = New System.Drawing.Size(45, 13)
        Me.lk_WystawilDok.TabIndex = 7
        Me.lk_WystawilDok.TabStop = True
        Me.lk_WystawilDok.Text = "Wybierz"
        '
        'lb_WystawilDok
        '
        Me.lb_WystawilDok.AutoSize = True
        Me.lb_WystawilDok.Location = New System.Drawing.Point(9, 76)
        Me.lb_WystawilDok.Name = "lb_WystawilDok"
        Me.lb_WystawilDok.Size = New System.Drawing.Size(104, 13)
        Me.lb_WystawilDok.TabIndex = 6
        Me.lb_WystawilDok.Text = "Wystawił dokument:"
        '
        'ch_prowizja
        '
        Me.ch_prowizja.AutoSize = True
        Me.ch_prowizja.Location = New System.Drawing.Point(803, 146)
        Me.ch_prowizja.Name = "ch_prowizja"
        Me.ch_prowizja.Size = New System.Drawing.Size(65, 17)
        Me.ch_prowizja.TabIndex = 56
        Me.ch_prowizja.Text = "&Prowizję"
        Me.ch_prowizja.UseVisualStyleBackColor = True
        '
        'lb_Pokaz
        '
        Me.lb_Pokaz.AutoSize = True
        Me.lb_Pokaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_Pokaz.Location = New System.Drawing.Point(358, 147)
        Me.lb_Pokaz.Name = "lb_Pokaz"
        Me.lb_Pokaz.Size = New System.Drawing.Size(46, 13)
        Me.lb_Pokaz.TabIndex = 49
        Me.lb_Pokaz.Text = "Pokaż:"
        '
        'pb_przeczytaj
        '
        Me.pb_przeczytaj.BackColor = System.Drawing.SystemColors.Control
        Me.pb_przeczytaj.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pb_przeczytaj.Image = My.Resources.Resources.Przeczytaj
        Me.pb_przeczytaj.Location = New System.Drawing.Point(583, 54)
        Me.pb_przeczytaj.Name = "pb_przeczytaj"
        Me.pb_przeczytaj.Size = New System.Drawing.Size(80, 18)
        Me.pb_przeczytaj.TabIndex = 54
        Me.pb_przeczytaj.TabStop = False
        Me.pb_przeczytaj.Visible = False
        '
        'lk_Platnosc
        '
        Me.lk_Platnosc.AutoSize = True
        Me.lk_Platnosc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_Platnosc.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_Platnosc.Location = New System.Drawing.Point(12, 9)
        Me.lk_Platnosc.MaximumSize = New System.Drawing.Size(143, 18)
        Me.lk_Platnosc.Name = "lk_Platnosc"
        Me.lk_Platnosc.Size = New System.Drawing.Size(45, 13)
        Me.lk_Platnosc.TabIndex = 0
        Me.lk_Platnosc.TabStop = True
        Me.lk_Platnosc.Text = "Wybierz"
        '
        'lb_TwModel
        '
        Me.lb_TwModel.AutoSize = True
        Me.lb_TwModel.Location = New System.Drawing.Point(690, 54)
        Me.lb_TwModel.Name = "lb_TwModel"
        Me.lb_TwModel.Size = New System.Drawing.Size(82, 13)
        Me.lb_TwModel.TabIndex = 31
        Me.lb_TwModel.Text = "Model towarów:"
        '
        'lk_TwModel
        '
        Me.lk_TwModel.AutoSize = True
        Me.lk_TwModel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwModel.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwModel.Location = New System.Drawing.Point(777, 54)
        Me.lk_TwModel.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_TwModel.Name = "lk_TwModel"
        Me.lk_TwModel.Size = New System.Drawing.Size(45, 13)
        Me.lk_TwModel.TabIndex = 32
        Me.lk_TwModel.TabStop = True
        Me.lk_TwModel.Text = "Wybierz"
        '
        'bt_zamknij
        '
        Me.bt_zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_zamknij.Image = My.Resources.Resources.Log_Out_16x16
        Me.bt_zamknij.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_zamknij.Location = New System.Drawing.Point(1076, 91)
        Me.bt_zamknij.Name = "bt_zamknij"
        Me.bt_zamknij.Size = New System.Drawing.Size(80, 23)
        Me.bt_zamknij.TabIndex = 58
        Me.bt_zamknij.Text = "&Zamknij"
        Me.bt_zamknij.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_zamknij.UseVisualStyleBackColor = True
        '
        'bt_wylicz
        '
        Me.bt_wylicz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_wylicz.Image = My.Resources.Resources.Refresh_16x16
        Me.bt_wylicz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_wylicz.Location = New System.Drawing.Point(1076, 66)
        Me.bt_wylicz.Name = "bt_wylicz"
        Me.bt_wylicz.Size = New System.Drawing.Size(80, 23)
        Me.bt_wylicz.TabIndex = 57
        Me.bt_wylicz.Text = "&Wylicz (F5)"
        Me.bt_wylicz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_wylicz.UseVisualStyleBackColor = True
        '
        'bt_kh_clear
        '
        Me.bt_kh_clear.Image = My.Resources.Resources.Delete_12x12
        Me.bt_kh_clear.Location = New System.Drawing.Point(84, 116)
        Me.bt_kh_clear.Name = "bt_kh_clear"
        Me.bt_kh_clear.Size = New System.Drawing.Size(21, 21)
        Me.bt_kh_clear.TabIndex = 15
        Me.bt_kh_clear.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.bt_kh_clear.UseMnemonic = False
        Me.bt_kh_clear.UseVisualStyleBackColor = False
        '
        'bt_drukuj
        '
        Me.bt_drukuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_drukuj.Image = My.Resources.Resources.Print_16x16
        Me.bt_drukuj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_drukuj.Location = New System.Drawing.Point(1076, 142)
        Me.bt_drukuj.Name = "bt_drukuj"
        Me.bt_drukuj.Size = New System.Drawing.Size(80, 23)
        Me.bt_drukuj.TabIndex = 63
        Me.bt_drukuj.Text = "&Drukuj"
        Me.bt_drukuj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_drukuj.UseVisualStyleBackColor = True
        '
        'bt_kh_add
        '
        Me.bt_kh_add.Image = My.Resources.Resources.Add_12x12
        Me.bt_kh_add.Location = New System.Drawing.Point(109, 116)
        Me.bt_kh_add.Name = "bt_kh_add"
        Me.bt_kh_add.Size = New System.Drawing.Size(21, 21)
        Me.bt_kh_add.TabIndex = 16
        Me.bt_kh_add.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.bt_kh_add.UseMnemonic = False
        Me.bt_kh_add.UseVisualStyleBackColor = False
        '
        'bt_left_filtr_ok
        '
        Me.bt_left_filtr_ok.Image = My.Resources.Resources.Check_16x16
        Me.bt_left_filtr_ok.Location = New System.Drawing.Point(400, 93)
        Me.bt_left_filtr_ok.Name = "bt_left_filtr_ok"
        Me.bt_left_filtr_ok.Size = New System.Drawing.Size(24, 24)
        Me.bt_left_filtr_ok.TabIndex = 12
        Me.bt_left_filtr_ok.UseVisualStyleBackColor = True
        Me.bt_left_filtr_ok.Visible = False
        '
        'bt_left_filtr_cancel
        '
        Me.bt_left_filtr_cancel.Image = My.Resources.Resources.Delete_16x16
        Me.bt_left_filtr_cancel.Location = New System.Drawing.Point(430, 93)
        Me.bt_left_filtr_cancel.Name = "bt_left_filtr_cancel"
        Me.bt_left_filtr_cancel.Size = New System.Drawing.Size(24, 24)
        Me.bt_left_filtr_cancel.TabIndex = 13
        Me.bt_left_filtr_cancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.bt_left_filtr_cancel.UseMnemonic = False
        Me.bt_left_filtr_cancel.UseVisualStyleBackColor = False
        Me.bt_left_filtr_cancel.Visible = False
        '
        'lb_ProwPrc
        '
        Me.lb_ProwPrc.AutoSize = True
        Me.lb_ProwPrc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_ProwPrc.Location = New System.Drawing.Point(153, 0)
        Me.lb_ProwPrc.Name = "lb_ProwPrc"
        Me.lb_ProwPrc.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lb_ProwPrc.Size = New System.Drawing.Size(66, 19)
        Me.lb_ProwPrc.TabIndex = 2
        Me.lb_ProwPrc.Text = "Prowizja [%]:"
        '
        'lb_Prow_Jaka
        '
        Me.lb_Prow_Jaka.AutoSize = True
        Me.lb_Prow_Jaka.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_Prow_Jaka.Location = New System.Drawing.Point(3, 0)
        Me.lb_Prow_Jaka.Name = "lb_Prow_Jaka"
        Me.lb_Prow_Jaka.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lb_Prow_Jaka.Size = New System.Drawing.Size(49, 19)
        Me.lb_Prow_Jaka.TabIndex = 0
        Me.lb_Prow_Jaka.Text = "Prowizja:"
        '
        'lk_ProwJaka
        '
        Me.lk_ProwJaka.AutoSize = True
        Me.lk_ProwJaka.LinkColor = System.Drawing.Color.Black
        Me.lk_ProwJaka.Location = New System.Drawing.Point(58, 0)
        Me.lk_ProwJaka.Name = "lk_ProwJaka"
        Me.lk_ProwJaka.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lk_ProwJaka.Size = New System.Drawing.Size(89, 19)
        Me.lk_ProwJaka.TabIndex = 1
        Me.lk_ProwJaka.TabStop = True
        Me.lk_ProwJaka.Text = "Liczona od zysku"
        '
        'num_ProwPrc
        '
        Me.num_ProwPrc.DecimalPlaces = 3
        Me.num_ProwPrc.Location = New System.Drawing.Point(225, 3)
        Me.num_ProwPrc.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.num_ProwPrc.Name = "num_ProwPrc"
        Me.num_ProwPrc.Size = New System.Drawing.Size(68, 20)
        Me.num_ProwPrc.TabIndex = 3
        '
        'PanelDane
        '
        Me.PanelDane.Controls.Add(Me.dgv)
        Me.PanelDane.Controls.Add(Me.dgv2)
        Me.PanelDane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDane.Location = New System.Drawing.Point(0, 247)
        Me.PanelDane.Name = "PanelDane"
        Me.PanelDane.Size = New System.Drawing.Size(1168, 480)
        Me.PanelDane.TabIndex = 3
        '
        'lk_DokPlatnosc
        '
        Me.lk_DokPlatnosc.AutoSize = True
        Me.lk_DokPlatnosc.LinkColor = System.Drawing.Color.Black
        Me.lk_DokPlatnosc.Location = New System.Drawing.Point(131, 0)
        Me.lk_DokPlatnosc.Name = "lk_DokPlatnosc"
        Me.lk_DokPlatnosc.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lk_DokPlatnosc.Size = New System.Drawing.Size(110, 19)
        Me.lk_DokPlatnosc.TabIndex = 1
        Me.lk_DokPlatnosc.TabStop = True
        Me.lk_DokPlatnosc.Text = "Wszystkie dokumenty"
        '
        'lk_ZyskPlatnosc
        '
        Me.lk_ZyskPlatnosc.AutoSize = True
        Me.lk_ZyskPlatnosc.LinkColor = System.Drawing.Color.Black
        Me.lk_ZyskPlatnosc.Location = New System.Drawing.Point(398, 0)
        Me.lk_ZyskPlatnosc.Name = "lk_ZyskPlatnosc"
        Me.lk_ZyskPlatnosc.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lk_ZyskPlatnosc.Size = New System.Drawing.Size(127, 19)
        Me.lk_ZyskPlatnosc.TabIndex = 4
        Me.lk_ZyskPlatnosc.TabStop = True
        Me.lk_ZyskPlatnosc.Text = "Bez względu na płatność"
        Me.lk_ZyskPlatnosc.Visible = False
        '
        'num_ZyskPlatnoscDni
        '
        Me.num_ZyskPlatnoscDni.Location = New System.Drawing.Point(531, 3)
        Me.num_ZyskPlatnoscDni.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.num_ZyskPlatnoscDni.Name = "num_ZyskPlatnoscDni"
        Me.num_ZyskPlatnoscDni.Size = New System.Drawing.Size(50, 20)
        Me.num_ZyskPlatnoscDni.TabIndex = 5
        Me.num_ZyskPlatnoscDni.Visible = False
        '
        'lb_DokPlatnosc
        '
        Me.lb_DokPlatnosc.AutoSize = True
        Me.lb_DokPlatnosc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_DokPlatnosc.Location = New System.Drawing.Point(3, 0)
        Me.lb_DokPlatnosc.Name = "lb_DokPlatnosc"
        Me.lb_DokPlatnosc.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lb_DokPlatnosc.Size = New System.Drawing.Size(122, 19)
        Me.lb_DokPlatnosc.TabIndex = 0
        Me.lb_DokPlatnosc.Text = "Płatność za dokumenty:"
        '
        'Pnl_Platnosci
        '
        Me.Pnl_Platnosci.AutoSize = True
        Me.Pnl_Platnosci.Controls.Add(Me.lb_DokPlatnosc)
        Me.Pnl_Platnosci.Controls.Add(Me.lk_DokPlatnosc)
        Me.Pnl_Platnosci.Controls.Add(Me.num_PominPlatnoscDni)
        Me.Pnl_Platnosci.Controls.Add(Me.lb_ZyskPlatnosc)
        Me.Pnl_Platnosci.Controls.Add(Me.lk_ZyskPlatnosc)
        Me.Pnl_Platnosci.Controls.Add(Me.num_ZyskPlatnoscDni)
        Me.Pnl_Platnosci.Controls.Add(Me.ch_PominUslJedn)
        Me.Pnl_Platnosci.Controls.Add(Me.ch_PominZyskTransport)
        Me.Pnl_Platnosci.Dock = System.Windows.Forms.DockStyle.Top
        Me.Pnl_Platnosci.Location = New System.Drawing.Point(0, 195)
        Me.Pnl_Platnosci.Name = "Pnl_Platnosci"
        Me.Pnl_Platnosci.Size = New System.Drawing.Size(1168, 26)
        Me.Pnl_Platnosci.TabIndex = 1
        '
        'lb_ZyskPlatnosc
        '
        Me.lb_ZyskPlatnosc.AutoSize = True
        Me.lb_ZyskPlatnosc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_ZyskPlatnosc.Location = New System.Drawing.Point(303, 0)
        Me.lb_ZyskPlatnosc.Name = "lb_ZyskPlatnosc"
        Me.lb_ZyskPlatnosc.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.lb_ZyskPlatnosc.Size = New System.Drawing.Size(89, 19)
        Me.lb_ZyskPlatnosc.TabIndex = 3
        Me.lb_ZyskPlatnosc.Text = "Naliczanie zysku:"
        Me.lb_ZyskPlatnosc.Visible = False
        '
        'Pnl_Prowizja
        '
        Me.Pnl_Prowizja.Controls.Add(Me.lb_Prow_Jaka)
        Me.Pnl_Prowizja.Controls.Add(Me.lk_ProwJaka)
        Me.Pnl_Prowizja.Controls.Add(Me.lb_ProwPrc)
        Me.Pnl_Prowizja.Controls.Add(Me.num_ProwPrc)
        Me.Pnl_Prowizja.Controls.Add(Me.ch_PominProwizjeObrot)
        Me.Pnl_Prowizja.Controls.Add(Me.num_PominProwizjeObrot)
        Me.Pnl_Prowizja.Dock = System.Windows.Forms.DockStyle.Top
        Me.Pnl_Prowizja.Location = New System.Drawing.Point(0, 221)
        Me.Pnl_Prowizja.Name = "Pnl_Prowizja"
        Me.Pnl_Prowizja.Size = New System.Drawing.Size(1168, 26)
        Me.Pnl_Prowizja.TabIndex = 2
        Me.Pnl_Prowizja.Visible = False
        '
        'ch_PominProwizjeObrot
        '
        Me.ch_PominProwizjeObrot.AutoSize = True
        Me.ch_PominProwizjeObrot.Location = New System.Drawing.Point(299, 3)
        Me.ch_PominProwizjeObrot.Name = "ch_PominProwizjeObrot"
        Me.ch_PominProwizjeObrot.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.ch_PominProwizjeObrot.Size = New System.Drawing.Size(239, 19)
        Me.ch_PominProwizjeObrot.TabIndex = 8
        Me.ch_PominProwizjeObrot.Text = "Licz prowizję powyżej obrotu netto (za okres):"
        Me.ch_PominProwizjeObrot.UseVisualStyleBackColor = True
        Me.ch_PominProwizjeObrot.Visible = False
        '
        'num_PominProwizjeObrot
        '
        Me.num_PominProwizjeObrot.DecimalPlaces = 2
        Me.num_PominProwizjeObrot.Enabled = False
        Me.num_PominProwizjeObrot.Location = New System.Drawing.Point(544, 3)
        Me.num_PominProwizjeObrot.Maximum = New Decimal(New Integer() {99999999, 0, 0, 0})
        Me.num_PominProwizjeObrot.Name = "num_PominProwizjeObrot"
        Me.num_PominProwizjeObrot.Size = New System.Drawing.Size(83, 20)
        Me.num_PominProwizjeObrot.TabIndex = 9
        Me.num_PominProwizjeObrot.ThousandsSeparator = True
        Me.num_PominProwizjeObrot.Visible = False
        '
        'pic_NewVersion
        '
        Me.pic_NewVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic_NewVersion.Image = My.Resources.Resources.NowaWersjaPlaska
        Me.pic_NewVersion.Location = New System.Drawing.Point(902, 0)
        Me.pic_NewVersion.Name = "pic_NewVersion"
        Me.pic_NewVersion.Size = New System.Drawing.Size(266, 24)
        Me.pic_NewVersion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_NewVersion.TabIndex = 7
        Me.pic_NewVersion.TabStop = False
        Me.pic_NewVersion.Visible = False
        '
        'lb_TwRodzaj
        '
        Me.lb_TwRodzaj.AutoSize = True
        Me.lb_TwRodzaj.Location = New System.Drawing.Point(882, 76)
        Me.lb_TwRodzaj.Name = "lb_TwRodzaj"
        Me.lb_TwRodzaj.Size = New System.Drawing.Size(86, 13)
        Me.lb_TwRodzaj.TabIndex = 41
        Me.lb_TwRodzaj.Text = "Rodzaj towarów:"
        '
        'lk_TwRodzaj
        '
        Me.lk_TwRodzaj.AutoSize = True
        Me.lk_TwRodzaj.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwRodzaj.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lk_TwRodzaj.Location = New System.Drawing.Point(968, 76)
        Me.lk_TwRodzaj.MaximumSize = New System.Drawing.Size(143, 15)
        Me.lk_TwRodzaj.Name = "lk_TwRodzaj"
        Me.lk_TwRodzaj.Size = New System.Drawing.Size(45, 13)
        Me.lk_TwRodzaj.TabIndex = 42
        Me.lk_TwRodzaj.TabStop = True
        Me.lk_TwRodzaj.Text = "Wybierz"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1168, 749)
        Me.Controls.Add(Me.pic_NewVersion)
        Me.Controls.Add(Me.PanelDane)
        Me.Controls.Add(Me.lk_WerDemo)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Pnl_Prowizja)
        Me.Controls.Add(Me.Pnl_Platnosci)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.MenuStrip1)
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(1172, 787)
        Me.Name = "Form1"
        Me.Text = "Zestawienie Sprzedaży dla Subiekta GT"
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.dgvTmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_PominPlatnoscDni, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        CType(Me.pb_przeczytaj, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_ProwPrc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelDane.ResumeLayout(False)
        CType(Me.num_ZyskPlatnoscDni, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pnl_Platnosci.ResumeLayout(False)
        Me.Pnl_Platnosci.PerformLayout()
        Me.Pnl_Prowizja.ResumeLayout(False)
        Me.Pnl_Prowizja.PerformLayout()
        CType(Me.num_PominProwizjeObrot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_NewVersion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents KopujGridMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lb_mag As System.Windows.Forms.Label
    Friend WithEvents lb_Sumowanie As System.Windows.Forms.Label
    Friend WithEvents lb_TwGrupa As System.Windows.Forms.Label
    Friend WithEvents lb_miasto As System.Windows.Forms.Label
    Friend WithEvents lb_Wojewodztwo As System.Windows.Forms.Label
    Friend WithEvents cmb_miasto As System.Windows.Forms.ComboBox
    Friend WithEvents lb_KhGrupa As System.Windows.Forms.Label
    Friend WithEvents lb_KhCecha As System.Windows.Forms.Label
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents bt_zamknij As System.Windows.Forms.Button
    Friend WithEvents lb_Waluta As System.Windows.Forms.Label
    Friend WithEvents ch_ilosci As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents pg1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lb_Dokumenty As System.Windows.Forms.Label
    Friend WithEvents dgv2 As System.Windows.Forms.DataGridView
    Friend WithEvents bt_wylicz As System.Windows.Forms.Button
    Friend WithEvents lb_TwCecha As System.Windows.Forms.Label
    Friend WithEvents lk_KhGrupa As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_KhCecha As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_mag As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_TwGrupa As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_TwCecha As System.Windows.Forms.LinkLabel
    Friend WithEvents bt_drukuj As System.Windows.Forms.Button
    Friend WithEvents lk_kopiuj As System.Windows.Forms.LinkLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DrukujToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PodgladWydrukuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ProgramToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KonfiguracjaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WyjścieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PomocToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OProgramieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ch_Netto As System.Windows.Forms.CheckBox
    Friend WithEvents bt_przerwij As System.Windows.Forms.Button
    Friend WithEvents ch_StanMag As System.Windows.Forms.CheckBox
    Friend WithEvents lk_OpiekunKh As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_opiekun As System.Windows.Forms.Label
    Friend WithEvents pg_txt As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents bt_left_filtr_cancel As System.Windows.Forms.Button
    Friend WithEvents tx_left_filtr As System.Windows.Forms.TextBox
    Friend WithEvents lb_left_filtr As System.Windows.Forms.Label
    Friend WithEvents bt_left_filtr_ok As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents F8FiltrDanychToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lk_Kontrahent As System.Windows.Forms.LinkLabel
    Friend WithEvents bt_kh_add As System.Windows.Forms.Button
    Friend WithEvents sb_nazwa As System.Windows.Forms.Label
    Friend WithEvents bt_kh_clear As System.Windows.Forms.Button
    Friend WithEvents lk_Dokumenty As System.Windows.Forms.LinkLabel

    Friend WithEvents lk_Wojewodztwo As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_Waluta As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_sumowanie As System.Windows.Forms.LinkLabel
    Friend WithEvents ch_PusteWiersze As System.Windows.Forms.CheckBox
    Friend WithEvents lk_WerDemo As System.Windows.Forms.Label
    Friend WithEvents lk_Firma As System.Windows.Forms.LinkLabel
    Friend WithEvents bt_zapisz As System.Windows.Forms.Button
    Friend WithEvents bt_otworz As System.Windows.Forms.Button
    Friend WithEvents ch_koloruj As System.Windows.Forms.CheckBox
    Friend WithEvents ch_marza As System.Windows.Forms.CheckBox
    Friend WithEvents ch_zysk As System.Windows.Forms.CheckBox
    Friend WithEvents ch_koszt As System.Windows.Forms.CheckBox
    Friend WithEvents dgvTmp As System.Windows.Forms.DataGridView
    Friend WithEvents bt_SaveExcel As System.Windows.Forms.Button
    Friend WithEvents ch_rok_rok As System.Windows.Forms.CheckBox
    Friend WithEvents ch_PominUslJedn As System.Windows.Forms.CheckBox
    Friend WithEvents ch_PominZyskTransport As System.Windows.Forms.CheckBox
    Friend WithEvents num_PominPlatnoscDni As System.Windows.Forms.NumericUpDown
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelDane As System.Windows.Forms.Panel
    Friend WithEvents lb_TwModel As System.Windows.Forms.Label
    Friend WithEvents lk_TwModel As System.Windows.Forms.LinkLabel
    Friend WithEvents WybierzKolumnyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lk_Okres As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_ZyskPlatnosc As System.Windows.Forms.LinkLabel
    Friend WithEvents num_ZyskPlatnoscDni As System.Windows.Forms.NumericUpDown
    Friend WithEvents lb_DokPlatnosc As System.Windows.Forms.Label
    Friend WithEvents Pnl_Platnosci As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lb_ZyskPlatnosc As System.Windows.Forms.Label
    Friend WithEvents InstrukcjaObsługiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lk_DokPlatnosc As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_Platnosc As System.Windows.Forms.LinkLabel
    Friend WithEvents pb_przeczytaj As System.Windows.Forms.PictureBox
    Friend WithEvents lb_Pokaz As System.Windows.Forms.Label
    Friend WithEvents ch_prowizja As System.Windows.Forms.CheckBox
    Friend WithEvents lb_ProwPrc As System.Windows.Forms.Label
    Friend WithEvents lb_Prow_Jaka As System.Windows.Forms.Label
    Friend WithEvents lk_ProwJaka As System.Windows.Forms.LinkLabel
    Friend WithEvents num_ProwPrc As System.Windows.Forms.NumericUpDown
    Friend WithEvents lb_WystawilDok As System.Windows.Forms.Label
    Friend WithEvents lk_WystawilDok As System.Windows.Forms.LinkLabel
    Friend WithEvents Pnl_Prowizja As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lb_KhAktywny As System.Windows.Forms.Label
    Friend WithEvents lk_KhAktywny As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_TwAktywny As System.Windows.Forms.Label
    Friend WithEvents lk_TwAktywny As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_CoLiczyc As System.Windows.Forms.LinkLabel
    Friend WithEvents ch_Zdjecie As System.Windows.Forms.CheckBox
    Friend WithEvents KopujRowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KopujCellMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ch_PominProwizjeObrot As System.Windows.Forms.CheckBox
    Friend WithEvents num_PominProwizjeObrot As System.Windows.Forms.NumericUpDown
    Friend WithEvents pic_NewVersion As System.Windows.Forms.PictureBox
    Friend WithEvents lk_Kategoria As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Kategoria As System.Windows.Forms.Label
    Friend WithEvents lb_TwRodzaj As System.Windows.Forms.Label
    Friend WithEvents lk_TwRodzaj As System.Windows.Forms.LinkLabel
    Private WithEvents LbgwLogResult As System.ComponentModel.BackgroundWorker
End Class
