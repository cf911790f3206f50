Imports System.Xml
Imports System.Net
Imports System.IO


Public Class UpdateProgramVersion

    ''' <summary>
    ''' Inited takes the result of Init and of every UpdateInfoVersion call. DownloadUpdateFiles and
    ''' UpdateMainProgram do nothing while it is False, so a version check must succeed before any
    ''' download.
    ''' </summary>
    Private Inited As Boolean = False
    ''' <summary>
    ''' Downloaded holds the result of the last DownloadUpdateFiles call, and UpdateMainProgram
    ''' requires it to be True.
    ''' </summary>
    Private Downloaded As Boolean = False
    Private XMLUrl As String = ""
    Private XMLNodeProject As String = ""
    ''' <summary>
    ''' Filled from the URLmd5 node of the version XML. The downloaded package is accepted only when
    ''' this value is 32 characters long and equals the hash computed from the file.
    ''' </summary>
    Private ProgramUrlMD5 As String = ""
    ''' <summary>
    ''' Stores the date of the last successful check under the key LastUpdateCheck as eight digits
    ''' (year, month, day). Init initialises it with the project node name before reading it.
    ''' </summary>
    Private ReadOnly RegUpd As New RegistryConfiguration("", False)
    ''' <summary>
    ''' Set once in the constructor to a temp-folder path named after the default update file. A
    ''' leftover file there is deleted, and DownloadUpdateFiles only requires the path to be
    ''' non-empty.
    ''' </summary>
    Private ReadOnly UpdateProgramFile As String = ""
    ''' <summary>
    ''' DownloadUpdateFiles fills three slots: 0 is the package named by the XML, 1 is the updater
    ''' program from AktualizacjaRALSAZAUrl, and 2 is 7z.exe, which is fetched only when the package
    ''' is a .zip or .7z archive.
    ''' </summary>
    Private ReadOnly DownloadedFileToUpdate(2) As cFileDownloaded
    ''' <summary>
    ''' Link do pliku aktualizacji w XML
    ''' </summary>
    Public Property ProgramUrlUpdateFile As String = "http://www.vendor.example/dane/AktualneWersje/AktualizacjaRALSAZA.exe"
    ''' <summary>
    ''' Link do programu 7z.exe
    ''' </summary>
    Public Property ProgramUrlUpdate7z As String = "https://www.vendor.example/dane/AktualneWersje/7z.exe"
    Public Property ProgramUrlWWW As String = "http://www.vendor.example"
    ''' <summary>
    ''' Result of one download: the source URL, a random temp file name, the uppercase hex MD5 of
    ''' the file contents, and Status, which is True only when both the download and the hashing
    ''' finished.
    ''' </summary>
    Private Class cFileDownloaded
        Public URL As String = ""
        Public LocalFileName As String = ""
        Public FileMD5 As String = ""
        Public Status As Boolean = False
    End Class
    ''' <summary>
    ''' The updater executable always comes from this fixed address, whatever the version XML names
    ''' as the package URL.
    ''' </summary>
    Private Const AktualizacjaRALSAZAUrl As String = "https://www.vendor.example/dane/AktualneWersje/AktualizacjaRALSAZA.exe"
    ''' <summary>
    ''' Zakładka aktualizacja
    ''' </summary>
    Private LProgresBar As ToolStripProgressBar = Nothing
    Private LPicNowaWersja As PictureBox = Nothing
    Private LStatusBarLabel As ToolStripStatusLabel
    ''' <summary>
    ''' Rights version of the running copy, passed to Init and compared with WersjaUprawnien from
    ''' the XML.
    ''' </summary>
    Private LAktualnaWersjaUprawenien As Integer = 0
    ''' <summary>
    ''' Program version of the running copy, passed to Init; a newer version exists only when
    ''' NewProgramVersion is greater than this.
    ''' </summary>
    Private LAktualnaWersjaProgramu As Integer = 0
    ''' <summary>
    ''' Names of processes, separated by "|", that UpdateMainProgram kills before it starts the
    ''' updater.
    ''' </summary>
    Private LProgramToKillUpdate As String = ""
    Private LLicInfo As RALSAZALicense = Nothing

    Private UpdateStripSeparator1 As ToolStripSeparator = Nothing
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on
    ''' SprawdzCzyNowaWersjaToolStripMenuItem_Click reacts to the item Init creates.
    ''' </summary>
    Private WithEvents UpdateToolStripMenuItem As ToolStripMenuItem = Nothing

    ''' <summary>
    ''' Wersja nowego programu do instalacji
    ''' </summary>
    Property NewProgramVersion As Integer = -1
    ''' <summary>
    ''' Wersja uprawnień nowego programu do instalacji (aktualizacja)
    ''' (jeżeli niższa lub taka sama, to nie ma potrzeby dokupywania aktualizacji na -1 rok)
    ''' </summary>
    Property NewProgramVersionRightsRequired As Integer = -1
    ''' <summary>
    ''' Opis wersji nowego programu do instalacji
    ''' </summary>
    Property NewProgramVersionDescription As String = ""
    ''' <summary>
    ''' Minimalna wersja programu RALSAZA którą można używać jest na plikach z GT
    ''' </summary>
    Property NewGTVersionMin As Integer = -1
    ''' <summary>
    ''' Maksymalna wersja programu RALSAZA którą można używać jest na plikach z GT
    ''' </summary>
    Property NewGTVersionMax As Integer = -1

    ''' <summary>
    ''' Data sprawdzania nowej wersji
    ''' </summary>
    Property LastCheckDate As Date = New Date(1980, 1, 1)
    ''' <summary>
    ''' Liczba dni od ostatniego sprawdzania wersji
    ''' 0 - sprawdzane dziś
    ''' 1 - sprawdzane wczoraj
    ''' n - sprawdzane n dni temu
    ''' Ustawione na -1 oznacza, że sprawdzanie się nie udało i nie zapisano daty aktualizacji w rejestrze
    ''' </summary>
    Property DaysFromLastCheck As Integer

    Public Sub New(Optional ByVal UpdateXMLUrl As String = "", Optional ProjectNameXML As String = "", Optional HowManyDaysToCheck As Integer = -1)
        Try
            ' A failure to build or delete this path is swallowed, so construction never throws
            ' here.
            UpdateProgramFile = Path.Combine(Path.GetTempPath, Path.GetFileName(ProgramUrlUpdateFile))
            If File.Exists(UpdateProgramFile) Then File.Delete(UpdateProgramFile)
        Catch ex As Exception
        End Try
        ' Init runs only when both strings are non-blank, and then with its default arguments
        ' only, so no menu item, picture or progress bar is attached.
        If UpdateXMLUrl.Trim.Length > 0 And ProjectNameXML.Trim.Length > 0 Then
            Init(UpdateXMLUrl, ProjectNameXML, HowManyDaysToCheck)
        End If
    End Sub

    ''' <summary>
    ''' Shows the passed picture box, or else the one stored by Init, only when the XML version is
    ''' newer. NewProgramVersion starts at -1, so before a successful check this returns False.
    ''' Example: 105 against a current version of 104 shows the picture and returns True.
    ''' </summary>
    Public Function SetUpPictureNewVersion(Optional ByVal picNewVersion As PictureBox = Nothing) As Boolean
        Dim RetVal As Boolean = False
        If NewProgramVersion > LAktualnaWersjaProgramu Then
            If picNewVersion IsNot Nothing Then
                picNewVersion.Visible = True
                RetVal = True
            ElseIf LPicNowaWersja IsNot Nothing Then
                LPicNowaWersja.Visible = True
                RetVal = True
            End If
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Runs a fresh version check and then sets the picture. It returns False when either the check
    ''' fails or no newer version exists.
    ''' </summary>
    Public Function CheckSetNewVersion(Optional ByVal picNewVersion As PictureBox = Nothing) As Boolean
        Dim RetVal As Boolean = UpdateInfoVersion()
        If RetVal Then RetVal = SetUpPictureNewVersion(picNewVersion)
        Return RetVal
    End Function

    Public Sub HideUpdateMenu()
        UpdateStripSeparator1.Visible = False
        UpdateToolStripMenuItem.Visible = False
        ' HideUpdateMenu uses the separator, menu item and stored picture without null checks, so
        ' Init must have received a menu item and a picture box first. After the picture is
        ' cleared, SetUpPictureNewVersion without an argument no longer shows anything.
        LPicNowaWersja.Visible = False
        LPicNowaWersja = Nothing
    End Sub

    Public Function Init(ByVal UpdateXMLUrl As String, ByVal ProjectNameXML As String, Optional ByVal CoIleDniSprawdzacUpd As Integer = -1, Optional ByVal AsThread As Boolean = False, Optional ByVal UpdateMenuItem As ToolStripMenuItem = Nothing, Optional ByVal ToolStripProgresBar As ToolStripProgressBar = Nothing, Optional ByVal PicNowaWersja As PictureBox = Nothing, Optional ByVal ToolStripStatusLabel As ToolStripStatusLabel = Nothing, Optional ByVal iAktualnaWersjaUprawenien As Integer = 0, Optional ByVal iAktualnaWersjaProgramu As Integer = 0, Optional ByVal KillProcessBeforeUpdate As String = "", Optional ByRef LicInfo As RALSAZALicense = Nothing) As Boolean
        Dim RetVal As Boolean = False
        Dim dataczas As String = ""
        Dim AutoUpdateDate As New Date(1980, 1, 1)
        ' With a blank URL or project name, nothing is stored and no check runs, yet the menu item
        ' and click handler below are still added and Inited becomes False.
        If UpdateXMLUrl.Trim.Length > 0 And ProjectNameXML.Trim.Length > 0 Then
            XMLUrl = UpdateXMLUrl.Trim
            XMLNodeProject = ProjectNameXML
            LProgresBar = ToolStripProgresBar
            LPicNowaWersja = PicNowaWersja
            ' The picture stays hidden until SetUpPictureNewVersion or an update attempt finds a
            ' newer version.
            If PicNowaWersja IsNot Nothing Then PicNowaWersja.Visible = False
            LStatusBarLabel = ToolStripStatusLabel
            LAktualnaWersjaUprawenien = iAktualnaWersjaUprawenien
            LAktualnaWersjaProgramu = iAktualnaWersjaProgramu
            LProgramToKillUpdate = KillProcessBeforeUpdate
            LLicInfo = LicInfo

            RegUpd.Init(XMLNodeProject, False)
            ' The default "19800101" parses to a very old date, so a first run always exceeds any
            ' day interval and triggers a check.
            dataczas = RegUpd.ReadRegConfigKey("LastUpdateCheck", "19800101")
            If Not dataczas Is Nothing Then
                ' Only eight-digit numeric text is parsed: characters 0-3 are the year, 4-5 the
                ' month and 6-7 the day. A digit group that does not form a valid date throws
                ' inside the Try and falls back to the old default date.
                If IsNumeric(dataczas) AndAlso dataczas.Trim.Length = 8 Then
                    Dim DM As Integer = 1
                    Dim DY As Integer = 1980
                    Dim DD As Integer = 1
                    Try
                        DD = CInt(dataczas.Substring(6, 2))
                        DM = CInt(dataczas.Substring(4, 2))
                        DY = CInt(dataczas.Substring(0, 4))
                        AutoUpdateDate = New Date(DY, DM, DD)

                    Catch ex As Exception
                        AutoUpdateDate = New Date(1980, 1, 1)
                    End Try
                End If
            End If
            ' Counts whole days from the stored date to today. Example: a check three days ago
            ' with CoIleDniSprawdzacUpd = 7 gives 3, which is less than 7, so no check runs,
            ' RetVal stays False and Inited becomes False.
            DaysFromLastCheck = DateAndTime.DateDiff(DateInterval.Day, AutoUpdateDate, Date.Today)
            If DaysFromLastCheck >= CoIleDniSprawdzacUpd Then
                If AsThread Then
                    ' In thread mode Init returns True at once, before the check has finished. The
                    ' worker then sets Inited and the New* properties itself when
                    ' UpdateInfoVersion completes.
                    Call (New Threading.Thread(Sub()
                                                   UpdateInfoVersion()
                                               End Sub) With {.IsBackground = True}).Start()
                    RetVal = True
                Else
                    RetVal = UpdateInfoVersion()
                End If
            End If
        End If
        If UpdateMenuItem IsNot Nothing Then
            ' The Contains test stops a second Init call on the same menu from inserting the item
            ' and separator again.
            If Not UpdateMenuItem.DropDownItems.Contains(UpdateStripSeparator1) Then
                Dim iOProgramieNr As Integer = -1
                For i As Integer = 0 To UpdateMenuItem.DropDownItems.Count - 1
                    ' Looks for the "O programie" entry, ignoring access-key ampersands and letter
                    ' case.
                    If UpdateMenuItem.DropDownItems(i).Text.Replace("&", "").ToUpper = "O PROGRAMIE" Then
                        iOProgramieNr = i
                        Exit For
                    End If
                Next
                UpdateStripSeparator1 = New ToolStripSeparator
                UpdateToolStripMenuItem = New ToolStripMenuItem With {
                    .Name = "UpdateToolStripMenuItem",
                    .Size = New Size(283, 22),
                    .Text = "&Sprawdź czy jest nowa wersja programu"
                }
                ' If that entry is missing, the separator and item are appended at the end.
                ' Otherwise the item is inserted at its index and the separator right after, so
                ' both appear above that entry.
                If iOProgramieNr < 0 Then
                    UpdateMenuItem.DropDownItems.AddRange(New ToolStripItem() {UpdateStripSeparator1, UpdateToolStripMenuItem})
                Else
                    UpdateMenuItem.DropDownItems.Insert(iOProgramieNr, UpdateToolStripMenuItem)
                    UpdateMenuItem.DropDownItems.Insert(iOProgramieNr + 1, UpdateStripSeparator1)
                End If
            End If
        End If
        If PicNowaWersja IsNot Nothing Then
            AddHandler PicNowaWersja.Click, AddressOf pic_nowaWersja_Click
        End If
        ' In thread mode this True is later overwritten by the result of the background check.
        Inited = RetVal
        Return RetVal
    End Function

    Private Sub pic_nowaWersja_Click(sender As Object, e As EventArgs)
        ' Clicking the "new version" picture takes the same path as the menu command, including
        ' the confirmation question.
        SprawdzCzyNowaWersjaToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Public Sub SprawdzCzyNowaWersjaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateToolStripMenuItem.Click
        LSprawdzCzyNowaWersjaWWWUpdate(True)
    End Sub

    ''' <summary>
    ''' Checks the XML, verifies rights through the licence object, then downloads and hands over to
    ''' the updater. When PytajSieCzyAktualizowacProgram is False, the Yes/No question is skipped,
    ''' as OldProgramStarted does after the user has already agreed.
    ''' </summary>
    Private Sub LSprawdzCzyNowaWersjaWWWUpdate(ByVal PytajSieCzyAktualizowacProgram As Boolean)
        If UpdateInfoVersion() Then
            If NewProgramVersion > LAktualnaWersjaProgramu Then
                Dim ProgramMogeZaktualizowac As Boolean = True
                ' Rights are checked only for a non-demo licence object; without a licence object
                ' every newer version may be installed.
                If LLicInfo IsNot Nothing Then
                    If Not LLicInfo.WersjaDemo Then
                        ' Needed rights above either the rights passed to Init or the licence's
                        ' own rights trigger a reload of the licence from the internet. The update
                        ' is allowed only if that reload succeeds and the reloaded rights now
                        ' cover the requirement.
                        If NewProgramVersionRightsRequired > LAktualnaWersjaUprawenien OrElse (LLicInfo IsNot Nothing AndAlso NewProgramVersionRightsRequired > LLicInfo.WersjaUprawnien) Then
                            'wersja licencji jest starsza niż ostatnia
                            If LLicInfo.WczytajInternetLicenseDB(Nothing, False) AndAlso NewProgramVersionRightsRequired <= LLicInfo.WersjaUprawnien Then
                                ProgramMogeZaktualizowac = True
                            Else
                                ProgramMogeZaktualizowac = False
                                MsgBox("Jest dostępna nowa wersja programu." & NewLine(1) & NewProgramVersionDescription & NewLine(1) & NewLine(1) & "NIE MASZ UPRAWNIEŃ DO TEJ WERSJI PROGRAMU." & NewLine(1) & "NALEŻY WYKUPIĆ AKTUALIZACJĘ!", vbOKOnly, "Informacja")
                            End If
                        End If
                    End If
                End If
                If ProgramMogeZaktualizowac Then
                    If LPicNowaWersja IsNot Nothing Then LPicNowaWersja.Visible = True
                    ' Lets the picture repaint before the modal question blocks the message loop.
                    Application.DoEvents()
                    If PytajSieCzyAktualizowacProgram = False OrElse MsgBox("Jest dostępna nowa wersja programu." & NewLine(1) & NewProgramVersionDescription & NewLine(1) & NewLine(1) & "Czy zaktualizować program ?", vbYesNo Or vbQuestion Or vbDefaultButton2, "Informacja") = MsgBoxResult.Yes Then
                        If LStatusBarLabel IsNot Nothing Then
                            LStatusBarLabel.Text = "Aktualizacja programu"
                        End If
                        Application.DoEvents()
                        ' Downloads with no credentials and with the progress bar given to Init.
                        If DownloadUpdateFiles("", "", LProgresBar) Then
                            ' UpdateMainProgram ends the application after launching the updater;
                            ' the End that follows also terminates the program if it returns
                            ' without doing so.
                            UpdateMainProgram(LProgramToKillUpdate)
                            Application.DoEvents()
                            End
                        Else
                            MsgBox("Błąd pobierania pliku aktualizacji", vbExclamation, "Błąd")
                        End If
                    End If
                End If
            Else
                MsgBox("Posiadasz aktualną wersję programu.", vbOKOnly, "Informacja")
            End If
        Else
            MsgBox("Bład sprawdzania nowej wersji programu !", vbExclamation, "Błąd")
        End If
    End Sub

    ''' <summary>
    ''' Loads the XML from XMLUrl, takes the first element whose tag is the project name, and reads
    ''' its child values through FindDataXml. Any exception while loading or reading makes it return
    ''' False and leaves the stored properties unchanged.
    ''' </summary>
    Public Function UpdateInfoVersion() As Boolean
        Dim RetVal As Boolean = True
        Dim Doc As New XmlDocument()
        Dim Vers As String
        Dim VersDesc As String
        Dim WersjaGTmin As String
        Dim WersjaGTmax As String
        Dim WersjaUprawnien As String
        Dim LNewUrl As String
        Dim LNewUrlMd5 As String
        Dim LWWW As String
        Dim VersGTmin As Integer = -1
        Dim VersGTmax As Integer = -1
        Dim VersObj As Integer = -1
        Dim VersUprawnien As Integer
        VersDesc = ""
        LNewUrl = ""
        LNewUrlMd5 = ""
        LWWW = "http://www.vendor.example"
        Try
            ' Loading XmlDocument object from XML file.
            Doc.Load(XMLUrl)
            ' Creating XmlNodeList object.
            Dim tmp As XmlNodeList = Doc.GetElementsByTagName(XMLNodeProject)
            ' Reading data from XML file using XmlNode object.
            Vers = FindDataXml(tmp(0), "Wersja").Trim
            VersDesc = FindDataXml(tmp(0), "WersjaStr").Trim
            WersjaGTmin = FindDataXml(tmp(0), "WersjaGTmin").Trim
            WersjaGTmax = FindDataXml(tmp(0), "WersjaGTmax").Trim
            WersjaUprawnien = FindDataXml(tmp(0), "WersjaUprawnien").Trim
            LNewUrl = FindDataXml(tmp(0), "URL").Trim
            LWWW = FindDataXml(tmp(0), "WWW").Trim
            LNewUrlMd5 = FindDataXml(tmp(0), "URLmd5").Trim
            ' Values that are not numeric keep their starting numbers: -1 for the versions and 0
            ' for the rights, which the test below rejects.
            If IsNumeric(WersjaGTmin) Then VersGTmin = CInt(WersjaGTmin)
            If IsNumeric(WersjaGTmax) Then VersGTmax = CInt(WersjaGTmax)
            If IsNumeric(Vers) Then VersObj = CInt(Vers)
            If IsNumeric(WersjaUprawnien) Then VersUprawnien = CInt(WersjaUprawnien)
        Catch ex As Exception
            RetVal = False
        End Try
        ' All version numbers and the rights must be positive and the description non-empty.
        ' Otherwise nothing is stored and no date is written, yet the method still returns True
        ' because the document itself loaded.
        If RetVal AndAlso VersObj > 0 And VersGTmin > 0 And VersGTmax > 0 And RetVal And VersDesc.Trim.Length > 0 And VersUprawnien > 0 Then
            NewGTVersionMax = VersGTmax
            NewGTVersionMin = VersGTmin
            NewProgramVersion = VersObj
            NewProgramVersionRightsRequired = VersUprawnien
            NewProgramVersionDescription = VersDesc
            ProgramUrlWWW = LWWW
            ' The package URL now comes from the XML and may be empty, in which case
            ' DownloadUpdateFiles does nothing and returns False.
            ProgramUrlUpdateFile = LNewUrl
            ProgramUrlMD5 = LNewUrlMd5
            ' Written in the same eight-digit year-month-day form that Init parses.
            RegUpd.WriteRegConfigKey("LastUpdateCheck", Today.Year.ToString("0000") & Today.Month.ToString("00") & Today.Day.ToString("00"))
            LastCheckDate = Date.Today
            DaysFromLastCheck = 0
        End If
        Inited = RetVal
        Return RetVal
    End Function

    Private Function DownloadFileWWW(ByVal urlDownload As String, Optional ByVal WWWLogin As String = "", Optional ByVal WWWPassword As String = "") As cFileDownloaded
        Dim downinfo As New cFileDownloaded
        Dim wc As WebClient
        Try
            ' The random temp name keeps the extension of the URL, which lets DownloadUpdateFiles
            ' recognise archives by their extension.
            downinfo.LocalFileName = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & Path.GetExtension(urlDownload))
            downinfo.URL = urlDownload
            If File.Exists(downinfo.LocalFileName) Then File.Delete(downinfo.LocalFileName)
            wc = New WebClient
            ' Credentials are set only when both login and password are non-empty.
            If Not String.IsNullOrEmpty(WWWLogin) AndAlso Not String.IsNullOrEmpty(WWWPassword) Then
                wc.UseDefaultCredentials = True
                wc.Credentials = New NetworkCredential(WWWLogin, WWWPassword)
            End If
            wc.DownloadFile(urlDownload, downinfo.LocalFileName)
            Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim fileBytes As Byte() = File.ReadAllBytes(downinfo.LocalFileName)
            Dim md5Data As Byte() = md5.ComputeHash(fileBytes)
            downinfo.FileMD5 = ""
            For i As Integer = 0 To md5Data.Length - 1
                ' Hex drops leading zeros, so bytes below 16 get a "0" prefix. Byte 10 becomes
                ' "0A" and byte 171 becomes "AB", so the 16-byte hash always yields 32 uppercase
                ' characters.
                downinfo.FileMD5 &= If(md5Data(i) < 16, "0", "") & Hex(md5Data(i))
            Next
            wc.Dispose()
            downinfo.Status = True
        Catch ex As Exception
            If wc IsNot Nothing Then wc.Dispose()
            downinfo.Status = False
        End Try
        Return downinfo
    End Function

    Public Function DownloadUpdateFiles(Optional ByVal WWWLogin As String = "", Optional ByVal WWWPassword As String = "", Optional ByVal StatusProgressBar As ToolStripProgressBar = Nothing) As Boolean
        Dim RetVal As Boolean = False
        Dim iProgresBarVis As Boolean = False
        ' Clearing the slots first keeps UpdateMainProgram from using files left by an earlier
        ' call.
        DownloadedFileToUpdate(0) = Nothing
        DownloadedFileToUpdate(1) = Nothing
        DownloadedFileToUpdate(2) = Nothing
        ' Requires a successful version check, a package URL and the temp path.
        If Inited And ProgramUrlUpdateFile.Trim.Length > 0 And UpdateProgramFile.Trim.Length > 0 Then
            Try
                If StatusProgressBar IsNot Nothing Then
                    iProgresBarVis = StatusProgressBar.Visible
                    StatusProgressBar.Visible = True
                    StatusProgressBar.Value = 0
                    StatusProgressBar.GetCurrentParent.Refresh()
                    Application.DoEvents()
                End If
                DownloadedFileToUpdate(0) = DownloadFileWWW(ProgramUrlUpdateFile, WWWLogin, WWWPassword)
                If StatusProgressBar IsNot Nothing Then
                    ' The bar moves in fixed steps of 0, 33, 66 and 100; it does not follow bytes
                    ' received.
                    StatusProgressBar.Value = 33
                    StatusProgressBar.GetCurrentParent.Refresh()
                    Application.DoEvents()
                End If
                RetVal = DownloadedFileToUpdate(0).Status
                If StatusProgressBar IsNot Nothing Then
                    StatusProgressBar.Value = 66
                    StatusProgressBar.GetCurrentParent.Refresh()
                    Application.DoEvents()
                End If
                If RetVal Then
                    ' The downloaded file is run only when the version file gives its MD5 and it matches.
                    If (ProgramUrlMD5.Length = 32 AndAlso
                                                DownloadedFileToUpdate(0).FileMD5.ToUpper.Trim.Length = 32 AndAlso
                                                StrComp(DownloadedFileToUpdate(0).FileMD5.ToUpper.Trim, ProgramUrlMD5.ToUpper.Trim) = 0) Then
                        'jeżeli pobrany plik jest archiwum, trzeba pobrać jeszcze program 7z.exe
                        '27-04-2020 - aktualizator sam się aktualizuje i pobiera 7-zip z innego linku
                        DownloadedFileToUpdate(1) = DownloadFileWWW(AktualizacjaRALSAZAUrl, "", "")
                        RetVal = DownloadedFileToUpdate(1).Status
                        If RetVal Then
                            ' The extension test uses the local name, which carries the extension
                            ' taken from the package URL.
                            If Path.GetExtension(DownloadedFileToUpdate(0).LocalFileName).ToUpper = ".ZIP" OrElse
                               Path.GetExtension(DownloadedFileToUpdate(0).LocalFileName).ToUpper = ".7Z" Then
                                DownloadedFileToUpdate(2) = DownloadFileWWW(ProgramUrlUpdate7z, "", "")
                                RetVal = DownloadedFileToUpdate(2).Status
                            End If
                        End If
                    Else
                        MsgBox("Błąd sprawdzania sumy MD5 pobranego pliku", vbExclamation, "Błąd pobrania pliku")
                        RetVal = False
                        Try
                            If File.Exists(DownloadedFileToUpdate(0).LocalFileName) Then File.Delete(DownloadedFileToUpdate(0).LocalFileName)
                        Catch ex As Exception

                        End Try
                    End If
                End If
                If StatusProgressBar IsNot Nothing Then
                    StatusProgressBar.Value = 100
                    StatusProgressBar.GetCurrentParent.Refresh()
                    Application.DoEvents()
                End If
            Catch ex As Exception
                ' Any exception, including one from the progress bar updates, discards all three
                ' downloads.
                RetVal = False
                DownloadedFileToUpdate(0) = Nothing
                DownloadedFileToUpdate(1) = Nothing
                DownloadedFileToUpdate(2) = Nothing
            End Try
        End If
        If StatusProgressBar IsNot Nothing Then
            ' Restores the visibility the bar had before the call.
            StatusProgressBar.Visible = iProgresBarVis
            StatusProgressBar.GetCurrentParent.Refresh()
            Application.DoEvents()
        End If
        Downloaded = RetVal
        Return RetVal
    End Function

    ''' <summary>
    ''' Requires the package and updater slots from a successful DownloadUpdateFiles. It ends the
    ''' current application after trying to start the updater, so it returns only, with False, when
    ''' those preconditions fail.
    ''' </summary>
    Public Function UpdateMainProgram(Optional ByVal KillOtherProcesName As String = "") As Boolean
        Dim RetVal As Boolean = False
        If Inited AndAlso Downloaded AndAlso DownloadedFileToUpdate(1) IsNot Nothing AndAlso DownloadedFileToUpdate(0) IsNot Nothing Then
            Try
                ' An empty string splits into one empty name, which is skipped. Names are compared
                ' exactly and case-sensitively with ProcessName, which has no ".exe".
                For Each s In KillOtherProcesName.Split("|"c)
                    If Not String.IsNullOrEmpty(s) Then
                        For Each p As Process In Process.GetProcesses
                            If p.ProcessName = s Then
                                ' A process that has already ended or cannot be stopped does not stop the update.
                                Try
                                    p.Kill()
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    End If
                Next
                ' The current process name, its executable path, the package path and the 7z path
                ' (empty when not downloaded) are joined with Chr(253). Str2Hex(…, 2) turns this
                ' into the single argument passed to the updater.
                Dim lParamString = Str2Hex(Process.GetCurrentProcess.ProcessName &
                                       Chr(253) & Application.ExecutablePath &
                                       Chr(253) & DownloadedFileToUpdate(0).LocalFileName &
                                       Chr(253) & If(DownloadedFileToUpdate(2) Is Nothing, "", DownloadedFileToUpdate(2).LocalFileName), 2)
                Try
                    Dim MyProc = New Process()
                    MyProc.StartInfo.UseShellExecute = True
                    MyProc.StartInfo.WorkingDirectory = System.Environment.CurrentDirectory
                    MyProc.StartInfo.FileName = DownloadedFileToUpdate(1).LocalFileName
                    MyProc.StartInfo.Arguments = lParamString
                    MyProc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    ' With shell execute, the "runas" verb asks Windows to run the updater
                    ' elevated. If the user declines or the start fails, the message is shown and
                    ' the application still ends.
                    MyProc.StartInfo.Verb = "runas"
                    MyProc.Start()
                Catch ex As Exception
                    MsgBox("Bład startu procesu Aktualizacji. Opis błędu: " & ex.Message, vbCritical, "Błąd")
                End Try
                Application.DoEvents()
                End
            Catch ex As Exception

            End Try
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Shown when an older version is started than the one recorded by the licence. It offers an
    ''' automatic update when the check succeeds and the XML version is not lower than the current
    ''' one; otherwise it offers the website. The application ends whatever the answer.
    ''' </summary>
    Public Sub OldProgramStarted()
        Dim UpdateSprawdzono As Boolean = False
        Dim LastStarted As Integer = -1
        ' The last version started elsewhere is shown in the message only when the licence reports
        ' a positive number.
        If LLicInfo IsNot Nothing AndAlso LLicInfo.WersjaProgramuUruchomiona > 0 Then LastStarted = LLicInfo.WersjaProgramuUruchomiona
        If UpdateInfoVersion() Then
            If NewProgramVersion >= LAktualnaWersjaProgramu Then
                UpdateSprawdzono = True
            End If
        End If
        If MsgBox("Uwaga !!!" & Environment.NewLine &
               "Uruchomiono starszą wersję programu, niż ostatnio uruchamiana na innych stanowiskach" &
               If(LastStarted > 0, " (wersja: " & LastStarted.ToString & ")", "") & "." & Environment.NewLine &
               "Proszę dokonać aktualizacji programu. " & Environment.NewLine &
               If(UpdateSprawdzono, "Czy dokonać automatycznej aktualizacji ?", "Czy otworzyć stronę WWW do pobrania najnowszej wersji programu ?"),
               vbYesNo Or vbQuestion Or vbDefaultButton2, "Pytanie aktualizacja programu") = vbYes Then
            If UpdateSprawdzono Then
                ' Passes False because the user has just agreed here, so no second question is
                ' asked.
                LSprawdzCzyNowaWersjaWWWUpdate(False)
            Else
                ' ProgramUrlWWW is either the default or the WWW value from the last accepted XML,
                ' and is opened through the shell in the default browser.
                Process.Start(ProgramUrlWWW)
            End If
        End If
        Application.DoEvents()
        End
    End Sub

End Class
