''' <summary>
''' Turns a WinForms LinkLabel into a date-range picker. Init builds a context menu of preset and
''' custom periods, hooks the label so a click opens that menu, and applies a starting period. Each
''' menu handler computes LDataOd and LDataDo and the two mode flags, then calls MenuCheck.
''' MenuCheck moves the check mark, rewrites the caption with a trailing arrow, records
''' AktualnyWybor, raises PoZmianieDaty and runs the optional registered delegate. Custom periods
''' come from modal dialogs, and ZmienOkresWyswietlany sets a period from code through the same
''' handlers or with given dates. Init must run before the other members, and Zakoncz undoes it.
''' </summary>
Public Class GT_WyborDatyZst

    ''' <summary>
    ''' The LinkLabel handed to Init. It is Nothing until then, so Visible, MenuCheck and Zakoncz
    ''' depend on Init having run.
    ''' </summary>
    Private Llnk As LinkLabel = Nothing
    ''' <summary>
    ''' Context menu rebuilt on each Init. Its Tag holds the currently checked item, which MenuCheck
    ''' reads to clear the previous check mark.
    ''' </summary>
    Private LMnu As ContextMenuStrip = Nothing
    ''' <summary>
    ''' Inclusive bounds of the selected range, exposed through DataOd and DataDo. Every handler
    ''' assigns both except the date-range-list path, which leaves them as they were.
    ''' </summary>
    Private LDataOd As Date
    Private LDataDo As Date
    ''' <summary>
    ''' Mode flags: at most one of this and LDataPrzedzialDat is True, because every path that sets
    ''' one True sets the other False. While this one is True, the month, year and period dialogs
    ''' are not seeded from the current bounds.
    ''' </summary>
    Private LDataNieokreslona As Boolean = False
    Private LDataPrzedzialDat As Boolean = False
    ''' <summary>
    ''' Remembers Init's flag, so that ZmienOkresWyswietlany and Zakoncz treat MnuDownPrzedzial as
    ''' absent when it was left out of the menu.
    ''' </summary>
    Private LUkryjPrzedzial As Boolean = False
    ''' <summary>
    ''' Set only by an Init whose start period was accepted; Zakoncz does nothing while it is False.
    ''' </summary>
    Private LInited As Boolean = False
    ''' <summary>
    ''' Optional. When it is Nothing, the per-period description built for the date-range-list mode
    ''' is never shown.
    ''' </summary>
    Private LToolTip As ToolTip
    ''' <summary>
    ''' Caption the label had before Init, put back by Zakoncz.
    ''' </summary>
    Private LPierwotnyTekstLinka As String = ""
    Private MnuNieokreslony As ToolStripMenuItem
    Private MnuBiezDzien As ToolStripMenuItem
    Private MnuBiezTyg As ToolStripMenuItem
    Private MnuBiezMc As ToolStripMenuItem
    Private MnuPoprzMc As ToolStripMenuItem
    Private MnuBiezRok As ToolStripMenuItem
    Private MnuBiezKw As ToolStripMenuItem
    Private MnuOst7dni As ToolStripMenuItem
    Private MnuOst30dni As ToolStripMenuItem
    Private MnuOst60dni As ToolStripMenuItem
    Private MnuDownMc As ToolStripMenuItem
    Private MnuDownRok As ToolStripMenuItem
    Private MnuDownOkres As ToolStripMenuItem
    Private MnuDownPrzedzial As ToolStripMenuItem
    Private ToolStripSeparator1 As ToolStripSeparator
    Private ToolStripSeparator2 As ToolStripSeparator
    Private ToolStripSeparator3 As ToolStripSeparator
    Private ToolStripSeparator4 As ToolStripSeparator
    ''' <summary>
    ''' Kind of the current selection. MenuCheck sets it from the chosen item's Tag.
    ''' </summary>
    Private AktualnyWybor As enumWyborDatyOkresyZst = enumWyborDatyOkresyZst.BrakWyboru
    ''' <summary>
    ''' Single delegate registered through DodajUruchomienieProceduryPoZmianieDaty and called right
    ''' after PoZmianieDaty.
    ''' </summary>
    Private ProcToRunAfterClick As EventHandler = Nothing
    ''' <summary>
    ''' Periods for the date-range-list mode. MnuDownPrzedzial_Click replaces the list with the
    ''' dialog's result, and both that handler and ZmienOkresWyswietlany build the tooltip text from
    ''' it.
    ''' </summary>
    Public PrzedzialDatLst As New List(Of strPrzedzialDat)

    Public ReadOnly Property DataOd() As Date
        Get
            DataOd = LDataOd
        End Get
    End Property
    Public ReadOnly Property DataDo() As Date
        Get
            DataDo = LDataDo
        End Get
    End Property
    Public ReadOnly Property WybranyRodzajOkresu() As enumWyborDatyOkresyZst
        Get
            WybranyRodzajOkresu = AktualnyWybor
        End Get
    End Property
    Public ReadOnly Property DataDowolna() As Boolean
        Get
            DataDowolna = LDataNieokreslona
        End Get
    End Property
    Public ReadOnly Property PrzedzialDat() As Boolean
        Get
            PrzedzialDat = LDataPrzedzialDat
        End Get
    End Property
    ''' <summary>
    ''' Forwards to the label, so it can be used only after Init has set Llnk.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Visible = Llnk.Visible
        End Get
        Set(ByVal m As Boolean)
            Llnk.Visible = m
        End Set
    End Property

    ''' <summary>
    ''' Raised from MenuCheck after each selection, including those made by Init and
    ''' ZmienOkresWyswietlany. Handlers attached before Init therefore already see the starting
    ''' period.
    ''' </summary>
    Public Event PoZmianieDaty()

    ''' <summary>
    ''' Stores one delegate: a second call replaces the first rather than adding to it. It is
    ''' invoked with Me as sender and Nothing as event arguments.
    ''' </summary>
    Public Sub DodajUruchomienieProceduryPoZmianieDaty(ByVal AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure
    End Sub

    ''' <summary>
    ''' Binds the picker to a label and applies OkresStartowy, returning False when the start period
    ''' is not one of the ten fixed presets. UkryjPrzedzial leaves the date-range-list item and its
    ''' separator out of the menu.
    ''' </summary>
    Public Function Init(ByVal LinkLabelWinForm As LinkLabel, ByVal OkresStartowy As enumWyborDatyOkresyZst, Optional ByVal TTToolTip As ToolTip = Nothing, Optional ByVal UkryjPrzedzial As Boolean = False) As Boolean
        Dim wynik As Boolean = True

        LToolTip = TTToolTip

        ' A repeated Init first undoes the earlier one: its menu goes and the first caption returns.
        If LInited Then Zakoncz()
        ' Each Init works on a fresh menu and fresh items, replacing the references the previous
        ' Init left behind.
        LMnu = New ContextMenuStrip

        Llnk = LinkLabelWinForm
        ' Read after Zakoncz has run, so a repeated Init captures the restored caption and not one
        ' carrying the trailing arrow.
        LPierwotnyTekstLinka = Llnk.Text
        Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline

        MnuNieokreslony = New ToolStripMenuItem
        ToolStripSeparator1 = New ToolStripSeparator
        MnuBiezDzien = New ToolStripMenuItem
        MnuBiezTyg = New ToolStripMenuItem
        MnuBiezMc = New ToolStripMenuItem
        MnuPoprzMc = New ToolStripMenuItem
        MnuBiezRok = New ToolStripMenuItem
        MnuBiezKw = New ToolStripMenuItem
        ToolStripSeparator2 = New ToolStripSeparator
        MnuOst7dni = New ToolStripMenuItem
        MnuOst30dni = New ToolStripMenuItem
        MnuOst60dni = New ToolStripMenuItem
        ToolStripSeparator3 = New ToolStripSeparator
        MnuDownMc = New ToolStripMenuItem
        MnuDownRok = New ToolStripMenuItem
        MnuDownOkres = New ToolStripMenuItem
        ToolStripSeparator4 = New ToolStripSeparator
        MnuDownPrzedzial = New ToolStripMenuItem

        Llnk.ActiveLinkColor = System.Drawing.SystemColors.Highlight
        Llnk.AutoSize = True
        Llnk.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Llnk.LinkColor = System.Drawing.SystemColors.WindowText
        Llnk.MinimumSize = New System.Drawing.Size(0, 20)
        '
        'LMnu
        '
        LMnu.SuspendLayout()
        LMnu.Items.Clear()

        ' The two lists differ only in the last separator and MnuDownPrzedzial. When hidden, that
        ' item is still created but never placed in a menu, so it has no owner; this is why
        ' MenuCheck is never called for it while LUkryjPrzedzial is set.
        If UkryjPrzedzial Then
            LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() _
                                {MnuNieokreslony,
                                ToolStripSeparator1,
                                MnuBiezDzien,
                                MnuBiezTyg,
                                MnuBiezMc,
                                MnuPoprzMc,
                                MnuBiezKw,
                                MnuBiezRok,
                                ToolStripSeparator2,
                                MnuOst7dni,
                                MnuOst30dni,
                                MnuOst60dni,
                                ToolStripSeparator3,
                                MnuDownMc,
                                MnuDownRok,
                                MnuDownOkres
                                })
        Else
            LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() _
                                {MnuNieokreslony,
                                ToolStripSeparator1,
                                    MnuBiezDzien,
                                    MnuBiezTyg,
                                    MnuBiezMc,
                                    MnuPoprzMc,
                                    MnuBiezKw,
                                    MnuBiezRok,
                                ToolStripSeparator2,
                                    MnuOst7dni,
                                    MnuOst30dni,
                                    MnuOst60dni,
                                ToolStripSeparator3,
                                    MnuDownMc,
                                    MnuDownRok,
                                    MnuDownOkres,
                                ToolStripSeparator4,
                                    MnuDownPrzedzial
                                    })
        End If

        LUkryjPrzedzial = UkryjPrzedzial

        LMnu.Name = "LMnu"
        LMnu.Size = New System.Drawing.Size(164, 286)
        '
        'MnuNieokreslony
        '
        MnuNieokreslony.Name = "MnuNieokreslony"
        MnuNieokreslony.Size = New System.Drawing.Size(163, 22)
        MnuNieokreslony.Text = "(nieokreślony)"
        ' Each item's Tag carries its enum value. MenuCheck copies it into AktualnyWybor, so
        ' changing a Tag changes what WybranyRodzajOkresu reports.
        MnuNieokreslony.Tag = enumWyborDatyOkresyZst.Nieokreslony
        '
        'ToolStripSeparator1
        '
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
        '
        'MnuBiezDzien
        '
        MnuBiezDzien.Name = "MnuBiezDzien"
        MnuBiezDzien.Size = New System.Drawing.Size(163, 22)
        MnuBiezDzien.Text = "bieżący dzień"
        MnuBiezDzien.Tag = enumWyborDatyOkresyZst.BiezacyDzien
        '
        'MnuBiezTyg
        '
        MnuBiezTyg.Name = "MnuBiezTyg"
        MnuBiezTyg.Size = New System.Drawing.Size(163, 22)
        MnuBiezTyg.Text = "bieżący tydzień"
        MnuBiezTyg.Tag = enumWyborDatyOkresyZst.BiezacyTydzien
        '
        'MnuBiezMc
        '
        MnuBiezMc.Name = "MnuBiezMc"
        MnuBiezMc.Size = New System.Drawing.Size(163, 22)
        MnuBiezMc.Text = "bieżący miesiąc"
        MnuBiezMc.Tag = enumWyborDatyOkresyZst.BiezacyMiesiac
        '
        'MnuPoprzMc
        '
        MnuPoprzMc.Name = "MnuPoprzMc"
        MnuPoprzMc.Size = New System.Drawing.Size(163, 22)
        MnuPoprzMc.Text = "poprzedni miesiąc"
        MnuPoprzMc.Tag = enumWyborDatyOkresyZst.PoprzedniMiesiac
        '
        'MnuBiezRok
        '
        MnuBiezRok.Name = "MnuBiezRok"
        MnuBiezRok.Size = New System.Drawing.Size(163, 22)
        MnuBiezRok.Text = "bieżący rok"
        MnuBiezRok.Tag = enumWyborDatyOkresyZst.BiezacyRok
        '
        'MnuBiezKw
        '
        MnuBiezKw.Name = "MnuBiezKw"
        MnuBiezKw.Size = New System.Drawing.Size(163, 22)
        MnuBiezKw.Text = "bieżący kwartał"
        MnuBiezKw.Tag = enumWyborDatyOkresyZst.BiezacyKwartal
        '
        'ToolStripSeparator2
        '
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New System.Drawing.Size(160, 6)
        '
        'MnuOst7dni
        '
        MnuOst7dni.Name = "MnuOst7dni"
        MnuOst7dni.Size = New System.Drawing.Size(163, 22)
        MnuOst7dni.Text = "ostatnie 7 dni"
        MnuOst7dni.Tag = enumWyborDatyOkresyZst.Ostatnie7Dni
        '
        'MnuOst30dni
        '
        MnuOst30dni.Name = "MnuOst30dni"
        MnuOst30dni.Size = New System.Drawing.Size(163, 22)
        MnuOst30dni.Text = "ostatnie 30 dni"
        MnuOst30dni.Tag = enumWyborDatyOkresyZst.Ostatnie30Dni
        '
        'MnuOst60dni
        '
        MnuOst60dni.Name = "MnuOst60dni"
        MnuOst60dni.Size = New System.Drawing.Size(163, 22)
        MnuOst60dni.Text = "ostatnie 60 dni"
        MnuOst60dni.Tag = enumWyborDatyOkresyZst.Ostatnie60Dni
        '
        'ToolStripSeparator3
        '
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'MnuDownMc
        '
        MnuDownMc.Name = "MnuDownMc"
        MnuDownMc.Size = New System.Drawing.Size(163, 22)
        MnuDownMc.Text = "dowolny miesiąc"
        MnuDownMc.Tag = enumWyborDatyOkresyZst.DowolnyMiesiac
        '
        'MnuDownRok
        '
        MnuDownRok.Name = "MnuDownRok"
        MnuDownRok.Size = New System.Drawing.Size(163, 22)
        MnuDownRok.Text = "dowolny rok"
        MnuDownRok.Tag = enumWyborDatyOkresyZst.DowolnyRok
        '
        'MnuDownOkres
        '
        MnuDownOkres.Name = "MnuDownOkres"
        MnuDownOkres.Size = New System.Drawing.Size(163, 22)
        MnuDownOkres.Text = "dowolny okres"
        MnuDownOkres.Tag = enumWyborDatyOkresyZst.DowolnyOkres

        If Not UkryjPrzedzial Then
            '
            'ToolStripSeparator4
            '
            ToolStripSeparator4.Name = "ToolStripSeparator4"
            ToolStripSeparator4.Size = New System.Drawing.Size(160, 6)
            '
            'MnuDownPrzedzial
            '
            MnuDownPrzedzial.Name = "MnuDownPrzedzial"
            MnuDownPrzedzial.Size = New System.Drawing.Size(163, 22)
            MnuDownPrzedzial.Text = "przedział dat"
            MnuDownPrzedzial.Tag = enumWyborDatyOkresyZst.PrzedzialDat
        End If

        LMnu.ResumeLayout(False)

        ' MenuCheck treats the Tag as the previously checked item. Clearing it means the first
        ' selection has nothing to uncheck.
        LMnu.Tag = Nothing

        ' Removing before adding keeps each handler attached once. This matters for the LinkLabel,
        ' because the same label may be passed to Init again.
        RemoveHandler MnuBiezDzien.Click, AddressOf MnuBiezDzien_Click
        AddHandler MnuBiezDzien.Click, AddressOf MnuBiezDzien_Click
        RemoveHandler MnuBiezTyg.Click, AddressOf MnuBiezTyg_Click
        AddHandler MnuBiezTyg.Click, AddressOf MnuBiezTyg_Click
        RemoveHandler MnuBiezMc.Click, AddressOf MnuBiezMc_Click
        AddHandler MnuBiezMc.Click, AddressOf MnuBiezMc_Click
        RemoveHandler MnuPoprzMc.Click, AddressOf MnuPoprzMc_Click
        AddHandler MnuPoprzMc.Click, AddressOf MnuPoprzMc_Click
        RemoveHandler MnuBiezKw.Click, AddressOf MnuBiezKw_Click
        AddHandler MnuBiezKw.Click, AddressOf MnuBiezKw_Click
        RemoveHandler MnuBiezRok.Click, AddressOf MnuBiezRok_Click
        AddHandler MnuBiezRok.Click, AddressOf MnuBiezRok_Click
        RemoveHandler MnuNieokreslony.Click, AddressOf MnuNieokreslony_Click
        AddHandler MnuNieokreslony.Click, AddressOf MnuNieokreslony_Click
        RemoveHandler MnuOst7dni.Click, AddressOf MnuOst7dni_Click
        AddHandler MnuOst7dni.Click, AddressOf MnuOst7dni_Click
        RemoveHandler MnuOst30dni.Click, AddressOf MnuOst30dni_Click
        AddHandler MnuOst30dni.Click, AddressOf MnuOst30dni_Click
        RemoveHandler MnuOst60dni.Click, AddressOf MnuOst60dni_Click
        AddHandler MnuOst60dni.Click, AddressOf MnuOst60dni_Click
        RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
        AddHandler Llnk.LinkClicked, AddressOf lnk_click
        RemoveHandler MnuDownMc.Click, AddressOf MnuDownMc_Click
        AddHandler MnuDownMc.Click, AddressOf MnuDownMc_Click
        RemoveHandler MnuDownRok.Click, AddressOf MnuDownRok_Click
        AddHandler MnuDownRok.Click, AddressOf MnuDownRok_Click
        RemoveHandler MnuDownOkres.Click, AddressOf MnuDownOkres_Click
        AddHandler MnuDownOkres.Click, AddressOf MnuDownOkres_Click
        If Not UkryjPrzedzial Then
            RemoveHandler MnuDownPrzedzial.Click, AddressOf MnuDownPrzedzial_Click
            AddHandler MnuDownPrzedzial.Click, AddressOf MnuDownPrzedzial_Click
        End If

        ' Runs the matching handler directly, so the start period goes through MenuCheck: the
        ' caption, the check mark, PoZmianieDaty and the registered delegate all fire during Init.
        ' Only the fixed presets are accepted here; the dialog-based kinds and BrakWyboru fall to
        ' Case Else.
        Select Case OkresStartowy
            Case enumWyborDatyOkresyZst.Nieokreslony
                MnuNieokreslony_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyDzien
                MnuBiezDzien_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyTydzien
                MnuBiezTyg_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyMiesiac
                MnuBiezMc_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.PoprzedniMiesiac
                MnuPoprzMc_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyKwartal
                MnuBiezKw_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyRok
                MnuBiezRok_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.Ostatnie30Dni
                MnuOst30dni_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.Ostatnie60Dni
                MnuOst60dni_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.Ostatnie7Dni
                MnuOst7dni_Click(Nothing, Nothing)
            Case Else
                blad("Błedny okres startowy", Nothing, Nothing, Nothing)
                wynik = False
        End Select

        If wynik Then
            AktualnyWybor = OkresStartowy
        End If

        ' LInited follows the result, so after a rejected start period Zakoncz skips its teardown.
        LInited = wynik

        Return wynik
    End Function

    ''' <summary>
    ''' Applies a period from code. Fixed presets ignore DataOd and DataDo and behave like a menu
    ''' click, while the other kinds take their bounds from the arguments. It returns False and
    ''' leaves the state unchanged for an unknown kind, or for reversed dates under DowolnyOkres.
    ''' </summary>
    Public Function ZmienOkresWyswietlany(ByVal Okres As enumWyborDatyOkresyZst, Optional ByVal DataOd As Date = Nothing, Optional ByVal DataDo As Date = Nothing) As Boolean
        Dim wynik As Boolean = True
        ' Month names for the DowolnyMiesiac caption come from the current culture.
        Dim foInfo As System.Globalization.DateTimeFormatInfo = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
        Dim OpisPrzedzialow As String

        Select Case Okres
            Case enumWyborDatyOkresyZst.Nieokreslony
                MnuNieokreslony_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyDzien
                MnuBiezDzien_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyTydzien
                MnuBiezTyg_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyMiesiac
                MnuBiezMc_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.PoprzedniMiesiac
                MnuPoprzMc_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyKwartal
                MnuBiezKw_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.BiezacyRok
                MnuBiezRok_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.Ostatnie30Dni
                MnuOst30dni_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.Ostatnie60Dni
                MnuOst60dni_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.Ostatnie7Dni
                MnuOst7dni_Click(Nothing, Nothing)
            Case enumWyborDatyOkresyZst.DowolnyMiesiac
                ' Only the year and month of DataOd count. For example, 2024-02-17 gives
                ' 2024-02-01 to 2024-02-29, the first of the next month minus one day. An omitted
                ' DataOd is Date's default value, giving January of year 1.
                LDataOd = New Date(DataOd.Year, DataOd.Month, 1)
                LDataDo = LDataOd.AddMonths(1).AddDays(-1)
                LDataNieokreslona = False
                LDataPrzedzialDat = False
                MenuCheck(MnuDownMc, foInfo.GetMonthName(LDataOd.Month) & " " & LDataOd.Year.ToString, "")
            ' Uses PrzedzialDatLst as it stands and does not touch LDataOd or LDataDo; each period
            ' becomes one line of the tooltip text.
            Case enumWyborDatyOkresyZst.PrzedzialDat
                LDataNieokreslona = False
                LDataPrzedzialDat = True
                OpisPrzedzialow = ""
                For Each pd As strPrzedzialDat In PrzedzialDatLst
                    OpisPrzedzialow &= dt2str(pd.DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(pd.DataDo, Daty2StrEnum.Dt2StrPolska) & NewLine(1)
                Next
                ' When the item was hidden at Init it has no owner menu, so only the flags change
                ' here: there is no caption update and no PoZmianieDaty.
                If Not LUkryjPrzedzial Then
                    MenuCheck(MnuDownPrzedzial, "Przedział dat", OpisPrzedzialow)
                End If
            Case enumWyborDatyOkresyZst.DowolnyOkres
                ' Equal dates are accepted and give a one-day period. On reversed dates nothing is
                ' changed and the error is reported through blad.
                If DataOd <= DataDo Then
                    LDataOd = DataOd
                    LDataDo = DataDo
                    LDataNieokreslona = False
                    LDataPrzedzialDat = False
                    MenuCheck(MnuDownOkres, dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska), "")
                Else
                    blad("Błędne daty do ustawienia okresu: " & dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska), Nothing, Nothing, Nothing)
                    wynik = False
                End If
            Case enumWyborDatyOkresyZst.DowolnyRok
                ' Only DataOd's year is used. For example, 2023-06-10 gives 2023-01-01 to
                ' 2023-12-31.
                LDataOd = New Date(DataOd.Year, 1, 1)
                LDataDo = LDataOd.AddYears(1).AddDays(-1)
                LDataNieokreslona = False
                LDataPrzedzialDat = False
                MenuCheck(MnuDownRok, "Rok: " & LDataOd.Year.ToString, "")
            Case Else
                blad("Błedny parametr: okres startowy", Nothing, Nothing, Nothing)
                wynik = False
        End Select

        Return wynik
    End Function

    ''' <summary>
    ''' Undoes Init by restoring the original caption, detaching the click handlers and disposing
    ''' the menu. The date fields and flags keep their last values.
    ''' </summary>
    Public Sub Zakoncz()
        If LInited Then
            Llnk.Text = LPierwotnyTekstLinka

            RemoveHandler MnuBiezDzien.Click, AddressOf MnuBiezDzien_Click
            RemoveHandler MnuBiezTyg.Click, AddressOf MnuBiezTyg_Click
            RemoveHandler MnuBiezMc.Click, AddressOf MnuBiezMc_Click
            RemoveHandler MnuPoprzMc.Click, AddressOf MnuPoprzMc_Click
            RemoveHandler MnuBiezKw.Click, AddressOf MnuBiezKw_Click
            RemoveHandler MnuBiezRok.Click, AddressOf MnuBiezRok_Click
            RemoveHandler MnuNieokreslony.Click, AddressOf MnuNieokreslony_Click
            RemoveHandler MnuOst7dni.Click, AddressOf MnuOst7dni_Click
            RemoveHandler MnuOst30dni.Click, AddressOf MnuOst30dni_Click
            RemoveHandler MnuOst60dni.Click, AddressOf MnuOst60dni_Click
            RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
            RemoveHandler MnuDownMc.Click, AddressOf MnuDownMc_Click
            RemoveHandler MnuDownRok.Click, AddressOf MnuDownRok_Click
            RemoveHandler MnuDownOkres.Click, AddressOf MnuDownOkres_Click

            ' MnuDownPrzedzial had its handler attached only when the item was shown.
            If Not LUkryjPrzedzial Then
                RemoveHandler MnuDownPrzedzial.Click, AddressOf MnuDownPrzedzial_Click
            End If
            LMnu.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Opens the menu at the label's left edge, offset downward by the label's height, so it drops
    ''' just below the caption.
    ''' </summary>
    Private Sub lnk_click(ByVal sender As System.Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Dim lnk As LinkLabel = DirectCast(sender, LinkLabel)
        LMnu.Show(lnk, 0, lnk.Height)
    End Sub

    ''' <summary>
    ''' Common final step of every selection. It moves the check mark from the item held in the
    ''' menu's Tag to MenuPoz and sets the caption to text, or to the item's own text when text is
    ''' Nothing or empty, plus a trailing arrow. It then records the item's Tag as AktualnyWybor.
    ''' Callers must set dates and flags first, because the event and the delegate run at the end
    ''' and read them.
    ''' </summary>
    Private Sub MenuCheck(ByVal MenuPoz As ToolStripMenuItem, ByVal text As String, Optional ByVal TipInfo As String = "")
        Dim Menu As ContextMenuStrip = DirectCast(MenuPoz.Owner, ContextMenuStrip)
        If Not Menu.Tag Is Nothing Then
            DirectCast(Menu.Tag, ToolStripMenuItem).Checked = False
        End If
        MenuPoz.Checked = True
        Menu.Tag = MenuPoz
        If Not text Is Nothing AndAlso Not String.IsNullOrEmpty(text) Then
            Llnk.Text = text & " ▼"
        Else
            Llnk.Text = MenuPoz.Text & " ▼"
        End If
        AktualnyWybor = DirectCast(MenuPoz.Tag, enumWyborDatyOkresyZst)
        ' The tooltip is set only when both a ToolTip and text are present, so an earlier tooltip
        ' stays on the label after a choice that passes no text.
        If Not LToolTip Is Nothing AndAlso Not String.IsNullOrEmpty(TipInfo) Then
            LToolTip.SetToolTip(Llnk, TipInfo)
        End If

        ' The event fires first and the delegate second, both after all state has been updated.
        RaiseEvent PoZmianieDaty()

        If Not ProcToRunAfterClick Is Nothing Then
            ProcToRunAfterClick(Me, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Sets the fixed range 1901-01-01 to 2099-12-31 together with the flag. DataOd and DataDo stay
    ''' usable for filtering, while DataDowolna reports that no limit was picked.
    ''' </summary>
    Private Sub MnuNieokreslony_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = New Date(1901, 1, 1)
        LDataDo = New Date(2099, 12, 31)
        LDataNieokreslona = True
        LDataPrzedzialDat = False
        MenuCheck(MnuNieokreslony, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the month dialog seeded with today when no limit is set, otherwise with the end of the
    ''' current range; for example, a range ending 2024-06-30 opens at June 2024. On OK, the picked
    ''' month becomes its first-to-last-day range, and on cancel nothing changes. The dialog's
    ''' NazwaLink becomes the caption, falling back to the item text when it is empty.
    ''' </summary>
    Private Sub MnuDownMc_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim f As New fm_FormFiltrDowolnyMiesiacRok

        If LDataNieokreslona Then
            f.WybranyMiesiac = Date.Now.Date
        Else
            f.WybranyMiesiac = LDataDo
        End If
        f.InitForm(True)
        f.ShowDialog()

        If f.CzyOK Then
            LDataOd = New Date(f.WybranyMiesiac.Year, f.WybranyMiesiac.Month, 1)
            LDataDo = LDataOd.AddMonths(1).AddDays(-1)
            LDataNieokreslona = False
            LDataPrzedzialDat = False
            MenuCheck(MnuDownMc, f.NazwaLink)
        End If
        f.Close()
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same dialog, seeded the same way as for a month. Only the year of the result is
    ''' kept, giving 1 January to 31 December.
    ''' </summary>
    Private Sub MnuDownRok_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim f As New fm_FormFiltrDowolnyMiesiacRok

        If LDataNieokreslona Then
            f.WybranyMiesiac = Date.Now.Date
        Else
            f.WybranyMiesiac = LDataDo
        End If
        f.InitForm(False)
        f.ShowDialog()

        If f.CzyOK Then
            LDataOd = New Date(f.WybranyMiesiac.Year, 1, 1)
            LDataDo = New Date(f.WybranyMiesiac.Year, 12, 31)
            LDataNieokreslona = False
            LDataPrzedzialDat = False
            MenuCheck(MnuDownRok, f.NazwaLink)
        End If
        f.Close()
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Hands the current list to the dialog and, unless it was cancelled, takes the dialog's list
    ''' back as PrzedzialDatLst. The overall bounds LDataOd and LDataDo are not changed, and the
    ''' periods appear one per line in the tooltip.
    ''' </summary>
    Private Sub MnuDownPrzedzial_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim fo As New fm_OkresyDat
        Dim OpisPrzedzialow As String = ""

        fo.Okresy = PrzedzialDatLst

        fo.ShowDialog()

        If Not fo.Anulowano Then
            PrzedzialDatLst = fo.Okresy
            LDataNieokreslona = False
            LDataPrzedzialDat = True

            For Each pd As strPrzedzialDat In PrzedzialDatLst
                OpisPrzedzialow &= dt2str(pd.DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(pd.DataDo, Daty2StrEnum.Dt2StrPolska) & NewLine(1)
            Next
            MenuCheck(MnuDownPrzedzial, "Przedział dat", OpisPrzedzialow)
        End If
        fo.Close()
        fo.Dispose()
    End Sub

    ''' <summary>
    ''' Seeds the dialog with the current bounds unless the period is indeterminate, in which case
    ''' the dialog's own defaults apply. On OK, its dates are taken as they are.
    ''' </summary>
    Private Sub MnuDownOkres_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim fo As New fm_FormFiltrDowolnyOkres

        If LDataNieokreslona = False Then
            fo.DataOd = LDataOd
            fo.DataDo = LDataDo
        End If
        fo.InitForm(False)
        fo.ShowDialog()

        If fo.CzyOK Then
            LDataOd = fo.DataOd
            LDataDo = fo.DataDo
            LDataNieokreslona = False
            LDataPrzedzialDat = False
            MenuCheck(MnuDownOkres, fo.NazwaLink)
        End If
        fo.Close()
        fo.Dispose()

    End Sub

    ''' <summary>
    ''' Counts back from today with both ends included, so the range spans 31 calendar days: on
    ''' 2024-03-15 it is 2024-02-14 to 2024-03-15.
    ''' </summary>
    Private Sub MnuOst30dni_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = Date.Now.Date.AddDays(-30)
        LDataDo = Date.Now.Date
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuOst30dni, Nothing)
    End Sub

    ''' <summary>
    ''' By the same rule this spans 61 calendar days, ending today.
    ''' </summary>
    Private Sub MnuOst60dni_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = Date.Now.Date.AddDays(-60)
        LDataDo = Date.Now.Date
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuOst60dni, Nothing)
    End Sub

    ''' <summary>
    ''' On 2024-03-15 this gives 2024-03-08 to 2024-03-15, eight calendar days.
    ''' </summary>
    Private Sub MnuOst7dni_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = Date.Now.Date.AddDays(-7)
        LDataDo = Date.Now.Date
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuOst7dni, Nothing)
    End Sub

    ''' <summary>
    ''' Both bounds are today's date with no time part.
    ''' </summary>
    Private Sub MnuBiezDzien_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = Date.Now.Date
        LDataDo = Date.Now.Date
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuBiezDzien, Nothing)
    End Sub

    ''' <summary>
    ''' The week start follows the current culture's FirstDayOfWeek. dni is how many days today lies
    ''' after that start, and a negative difference wraps by 7. For example, a Sunday (0) with
    ''' Monday (1) as first day gives -1, then 6, so the range runs from the previous Monday to this
    ''' Sunday.
    ''' </summary>
    Private Sub MnuBiezTyg_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim dni As Integer
        dni = CInt(Date.Now.Date.DayOfWeek) - CInt(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek)
        If dni < 0 Then
            dni += 7
        End If
        LDataOd = Date.Now.Date.AddDays(-1 * dni)
        LDataDo = LDataOd.AddDays(6)
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuBiezTyg, Nothing)
    End Sub

    ''' <summary>
    ''' AddMonths clamps the day: on 2024-03-31 it yields 2024-02-29, and the range becomes
    ''' 2024-02-01 to 2024-02-29. In January it steps back to December of the previous year.
    ''' </summary>
    Private Sub MnuPoprzMc_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim poprzmc As Date
        poprzmc = Date.Now.Date.AddMonths(-1)
        LDataOd = New Date(poprzmc.Year, poprzmc.Month, 1)
        LDataDo = LDataOd.AddMonths(1).AddDays(-1)
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuPoprzMc, Nothing)
    End Sub

    ''' <summary>
    ''' In April 2024 this gives 2024-04-01 to 2024-04-30, the last day being the first of the next
    ''' month minus one day.
    ''' </summary>
    Private Sub MnuBiezMc_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = New Date(Date.Now.Date.Year, Date.Now.Month, 1)
        LDataDo = LDataOd.AddMonths(1).AddDays(-1)
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuBiezMc, Nothing)
    End Sub

    ''' <summary>
    ''' Quarters are fixed three-month calendar blocks chosen by the current month; in May, for
    ''' example, the range is 1 April to 30 June of this year.
    ''' </summary>
    Private Sub MnuBiezKw_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Select Case Date.Now.Month
            Case 1, 2, 3
                LDataOd = New Date(Date.Now.Year, 1, 1)
                LDataDo = New Date(Date.Now.Year, 3, 31)
            Case 4, 5, 6
                LDataOd = New Date(Date.Now.Year, 4, 1)
                LDataDo = New Date(Date.Now.Year, 6, 30)
            Case 7, 8, 9
                LDataOd = New Date(Date.Now.Year, 7, 1)
                LDataDo = New Date(Date.Now.Year, 9, 30)
            Case 10, 11, 12
                LDataOd = New Date(Date.Now.Year, 10, 1)
                LDataDo = New Date(Date.Now.Year, 12, 31)
        End Select
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuBiezKw, Nothing)
    End Sub

    ''' <summary>
    ''' The whole calendar year containing today.
    ''' </summary>
    Private Sub MnuBiezRok_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        LDataOd = New Date(Date.Now.Date.Year, 1, 1)
        LDataDo = New Date(Date.Now.Date.Year, 12, 31)
        LDataNieokreslona = False
        LDataPrzedzialDat = False
        MenuCheck(MnuBiezRok, Nothing)
    End Sub


End Class
