Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports ZestManLib
Imports ZestawienieSprzedazy_COM

''' <summary>
''' Tests of the plug-in. GTConnection needs the SQL Server stand-in (stubs/start-standin).
''' </summary>
Public Class PluginTests

    ''' <summary>
    ''' Uses a SQL login with a password and no Trusted_Connection key, so GTConnection has to take
    ''' the server, database, login and password from this string; the first test checks each of
    ''' them.
    ''' </summary>
    Private Const PolaczenieADO As String = "Provider=SQLOLEDB.1;Persist Security Info=True;Data Source=127.0.0.1;Initial Catalog=firma_demo;User ID=sa;Password=StandIn_1"

    ''' <summary>
    ''' Host data handed to GT_COM.GTConnection: every property except MagazynId returns what Polacz
    ''' set.
    ''' </summary>
    Private Class Dane
        Implements IZestawienieComDane
        Public Cnn As ADODB.Connection
        Public Uzytkownik As String
        Public Prg As ProgramType
        Public Wersja As String

        Public ReadOnly Property Connection As ADODB.Connection Implements IZestawienieComDane.Connection
            Get
                Return Cnn
            End Get
        End Property
        Public ReadOnly Property PersonelIdentyfikator As String Implements IZestawienieComDane.PersonelIdentyfikator
            Get
                Return Uzytkownik
            End Get
        End Property
        Public ReadOnly Property MagazynId As Integer Implements IZestawienieComDane.MagazynId
            Get
                ' Fixed at 1: the tests expect GTMagazynId 1 only for the web-page program and 0
                ' for pGTSubiekt, so the result shows whether the host's warehouse was kept.
                Return 1
            End Get
        End Property
        Public ReadOnly Property Program As ProgramType Implements IZestawienieComDane.Program
            Get
                Return Prg
            End Get
        End Property
        Public ReadOnly Property WersjaBazyDanych As String Implements IZestawienieComDane.WersjaBazyDanych
            Get
                Return Wersja
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Runs GTConnection; the message boxes it shows are closed and their texts (Mono's MessageBox) returned in pKomunikaty.
    ''' </summary>
    Private Shared Function Polacz(pCnn As ADODB.Connection, pUzytkownik As String, pPrg As ProgramType, pWersja As String, ByRef pKomunikaty As String) As GT_COM.StructBazaSQL
        Dim lTeksty As String = ""
        Dim lKoniec As Boolean = False
        ' Runs on its own thread because GTConnection blocks the test thread while a modal box is
        ' open; every 100 ms it reads the private msgbox_text of each visible MessageBoxForm and
        ' closes the box on the UI thread.
        Dim lWatek As New Thread(Sub()
                                     While Not lKoniec
                                         Thread.Sleep(100)
                                         Try
                                             ' OpenForms is copied before the loop; if it changes
                                             ' during the copy, the InvalidOperationException is
                                             ' swallowed and the scan is tried again on the next
                                             ' round.
                                             For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                                 If f.GetType.Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
                                                 lTeksty &= f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f) & "|"
                                                 ' The Visible check and the 300 ms pause give the
                                                 ' posted Close time to run before the next scan, so
                                                 ' one box is not read twice.
                                                 f.BeginInvoke(Sub() f.Close())
                                                 Thread.Sleep(300)
                                             Next
                                         Catch ex As InvalidOperationException
                                         End Try
                                     End While
                                 End Sub)
        ' As a background thread it cannot keep the test process alive if Join is never reached.
        lWatek.IsBackground = True
        Komunikaty.Clear() ' the start fixture's timer, once started by another test, may close a box first
        lWatek.Start()
        Try
            Return GT_COM.GTConnection(New Dane With {.Cnn = pCnn, .Uzytkownik = pUzytkownik, .Prg = pPrg, .Wersja = pWersja})
        Finally
            ' Set in Finally so the watcher stops even when GTConnection throws; Join then waits
            ' out its current round, so lTeksty is complete before it is read.
            lKoniec = True
            lWatek.Join()
            ' A box closed by the fixture's timer instead of the watcher arrives through
            ' Komunikaty, so both sources are joined.
            pKomunikaty = lTeksty & String.Join("|", Komunikaty)
        End Try
    End Function

    <Fact>
    Public Sub GTConnection_ZPolaczeniaGospodarza()
        Dim lKom As String = ""
        Dim lCnn As New ADODB.Connection
        lCnn.Open(PolaczenieADO)

        ' Version "1.46.2" yields GTWersja 46, its middle part; the SQL settings are expected
        ' exactly as written in PolaczenieADO.
        Dim s = Polacz(lCnn, "Szef", ProgramType.pGTSubiekt, "1.46.2", lKom)
        Assert.True(s.InitOK, lKom)
        Assert.Equal(1, s.GTUserId)
        Assert.Equal("szef1", s.GTUserHaslo)
        Assert.Equal("Kowalski Jan", s.GTUserNazwiskoImie)
        Assert.Equal("127.0.0.1", s.SqlSrv)
        Assert.Equal("firma_demo", s.SqlBaza)
        Assert.Equal("sa", s.SqlLogin)
        Assert.Equal("StandIn_1", s.SqlHaslo)
        Assert.False(s.WinAuth)
        Assert.Equal(ConnectionState.Open, s.SqlConn.State)
        Assert.Equal(0, s.GTMagazynId)
        Assert.Equal(46, s.GTWersja)
        Assert.True(GT_COM.Czy_Jest_Szef(s))
        s.SqlConn.Close()

        ' only the web-page program keeps the warehouse; a version without three parts gives -1
        s = Polacz(lCnn, "Handlowiec", ProgramType.pGTStronaWWW, "4310", lKom)
        Assert.True(s.InitOK, lKom)
        Assert.Equal(2, s.GTUserId)
        Assert.Equal(1, s.GTMagazynId)
        Assert.Equal(-1, s.GTWersja)
        Assert.False(GT_COM.Czy_Jest_Szef(s))
        s.SqlConn.Close()

        ' The name carries a quote and an OR condition; the expected no-such-user refusal shows
        ' that it does not widen the user lookup.
        s = Polacz(lCnn, "Nieznany' OR '1'='1", ProgramType.pGTSubiekt, "1.46.2", lKom)
        Assert.False(s.InitOK)
        Assert.Contains("Brak podanego użytkownika w bazie danych", lKom)
    End Sub

    <Fact>
    Public Sub GTConnection_OdmowaBezPolaczeniaIWindowsAuth()
        Dim lKom As String = ""
        Dim lCnn As New ADODB.Connection
        ' lCnn was never opened: the expected result is a refusal with the not-opened message.
        Dim s = Polacz(lCnn, "Szef", ProgramType.pGTSubiekt, "1.46.2", lKom)
        Assert.False(s.InitOK)
        Assert.Contains("Nie otwarte połączenie z bazą danych", lKom)

        ' With Trusted_Connection=Yes the login and password in the string are not used, and Windows
        ' authentication cannot work against the stand-in, so the connection is refused.
        lCnn.Open(PolaczenieADO)
        ' InitStringValue matches keys regardless of case (see InitStringValue_WartosciKluczy), so
        ' this lower-case key still counts.
        lCnn.ConnectionString = PolaczenieADO & ";trusted_connection=YES"
        s = Polacz(lCnn, "Szef", ProgramType.pGTSubiekt, "1.46.2", lKom)
        Assert.False(s.InitOK)
        Assert.Contains("Błąd połączenia z bazą danych", lKom)
    End Sub

    <Fact>
    Public Sub InitStringValue_WartosciKluczy()
        ' The key is found anywhere, here inside "Data Source=", and its value runs to the next
        ' ';' with the spaces trimmed: " SRV " gives "SRV".
        Assert.Equal("SRV", GT_COM.InitStringValue("Provider=SQLOLEDB.1;Data Source= SRV ;x=1", "Source="))
        ' A lower-case key still matches; with no ';' after it, the value runs to the end of the
        ' string.
        Assert.Equal("firma_demo", GT_COM.InitStringValue("initial catalog=firma_demo", "Initial Catalog="))
        ' A key absent from the string, or one with nothing after '=', gives an empty string.
        Assert.Equal("", GT_COM.InitStringValue(PolaczenieADO, "Trusted_Connection="))
        Assert.Equal("", GT_COM.InitStringValue("User ID=", "User ID="))
        Assert.Equal("StandIn_1", GT_COM.InitStringValue(PolaczenieADO, "Password="))
    End Sub

    <Fact>
    Public Sub DllFileName_ZKluczemIBez()
        Const Klucz As String = "SOFTWARE\InsERT Sp. z o.o.\WlasneCOM\Testy.Wtyczki"
        ' With False, no error is raised when the key is missing; this clears whatever an earlier
        ' run left.
        Registry.CurrentUser.DeleteSubKeyTree(Klucz, False)
        ' DllFileName reads the value Plik of the key named after the plug-in; a missing key and a
        ' key without Plik both give an empty string.
        Assert.Equal("", GT_COM.DllFileName("Testy.Wtyczki"))
        Dim k As RegistryKey = Registry.CurrentUser.CreateSubKey(Klucz)
        Assert.Equal("", GT_COM.DllFileName("Testy.Wtyczki"))
        k.SetValue("Plik", "/opt/wtyczka/ZestawienieSprzedazy_COM.dll")
        k.Close()
        Assert.Equal("/opt/wtyczka/ZestawienieSprzedazy_COM.dll", GT_COM.DllFileName("Testy.Wtyczki"))
        Registry.CurrentUser.DeleteSubKeyTree(Klucz, False)
    End Sub

    <Fact>
    Public Sub RegistryConfiguration_ZapisOdczytDomyslne()
        Const Klucz As String = "Software\RALSAZA\TestyWtyczki"
        Registry.CurrentUser.DeleteSubKeyTree(Klucz, False)

        ' A blank name gives no key: writes return False, and reads return an empty string or 0
        ' rather than the default passed.
        Dim lBez As New ZestawienieSprzedazy_COM.RegistryConfiguration("  ")
        Assert.False(lBez.WriteRegConfigKey("A", "x"))
        Assert.Equal("", lBez.ReadRegConfigKey("A", "dom"))
        Assert.Equal(0, lBez.ReadRegConfigKey("N", 5))

        Dim r As New ZestawienieSprzedazy_COM.RegistryConfiguration("TestyWtyczki")
        ' A missing number returns its default without creating the key, as the False from
        ' CheckRegKey shows.
        Assert.Equal(7, r.ReadRegConfigKey("N", 7))
        Assert.False(r.CheckRegKey(Klucz))
        ' the first read of a missing value stores the default
        Assert.Equal("dom", r.ReadRegConfigKey("A", "dom"))
        Assert.True(r.CheckRegKey(Klucz))
        Assert.Equal("dom", r.ReadRegConfigKey("A", "inna"))
        ' The key now exists, so this read stores 5: the next read, with default 9, still returns
        ' 5.
        Assert.Equal(5, r.ReadRegConfigKey("N", 5))
        Assert.Equal(5, r.ReadRegConfigKey("N", 9))

        ' Writes overwrite the stored values, and each keeps its type when read back.
        Assert.True(r.WriteRegConfigKey("A", "x"))
        Assert.True(r.WriteRegConfigKey("N", 12))
        Assert.Equal("x", r.ReadRegConfigKey("A", "dom"))
        Assert.Equal(12, r.ReadRegConfigKey("N", 5))
        Registry.CurrentUser.DeleteSubKeyTree(Klucz, False)
    End Sub

    <Fact>
    Public Sub ComboBoxData_WierszeIWybor()
        Using f As New Form, c As New ComboBox
            f.Controls.Add(c)
            f.CreateControl()
            Dim d As New ZestawienieSprzedazy_COM.ComboBoxData(c)
            ' SelectedId is -1999999999 while nothing is selected, and again after Clear.
            Assert.Equal(-1999999999, d.SelectedId)

            d.Add("Pierwszy", 10)
            d.Add("Drugi", 20)
            Dim t As New DataTable
            t.Columns.Add("id", GetType(Integer))
            t.Columns.Add("nazwa", GetType(String))
            t.Columns.Add("typ", GetType(Integer))
            t.Rows.Add(30, "Trzeci", 1)
            t.Rows.Add(40, "Czwarty", 2)
            ' The filter keeps only rows with typ=2, so of ids 30 and 40 only Czwarty is added; a
            ' Nothing table adds no items.
            d.Add(t, "id", "nazwa", "typ=2")
            d.Add(Nothing, "id", "nazwa")
            Assert.Equal({"Pierwszy", "Drugi", "Czwarty"}, c.Items.Cast(Of Object).Select(Function(o) c.GetItemText(o)).ToArray)
            ' Without a filter both rows are added again, duplicates included: 3 + 2 = 5 items.
            d.Add(t, "id", "nazwa")
            Assert.Equal(5, c.Items.Count)

            ' Id 40 sits at index 2 and again at index 4; the first match, index 2, is the one
            ' selected.
            d.SetSelectedID(40)
            Assert.Equal(2, d.SelectedIndex)
            Assert.Equal(40, d.SelectedId)
            Assert.Equal("Czwarty", c.Text)
            d.SetSelectedID(30)
            Assert.Equal(30, d.SelectedId)
            d.Clear()
            Assert.Equal(0, c.Items.Count)
            Assert.Equal(-1999999999, d.SelectedId)
        End Using
    End Sub

End Class
