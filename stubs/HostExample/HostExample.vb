' A stand-in for the host program (not the real ERP): it plays only the host's part for the plug-in.
' Arguments: [user identifier, default Szef] [OLE DB connection string]. Run with MONO_IOMAP=all under Mono.
Imports Microsoft.Win32
Imports ZestManLib

Module HostExample

    Class DaneHosta
        Implements IZestawienieComDane
        Public Cnn As ADODB.Connection
        Public Uzytkownik As String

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
                Return 1
            End Get
        End Property
        Public ReadOnly Property Program As ProgramType Implements IZestawienieComDane.Program
            Get
                Return ProgramType.pGTSubiekt
            End Get
        End Property
        Public ReadOnly Property WersjaBazyDanych As String Implements IZestawienieComDane.WersjaBazyDanych
            Get
                Return "4310"
            End Get
        End Property
    End Class

    Sub Main(args As String())
        Dim lDane As New DaneHosta
        lDane.Uzytkownik = If(args.Length > 0, args(0), "Szef")
        lDane.Cnn = New ADODB.Connection
        lDane.Cnn.Open(If(args.Length > 1, args(1), "Provider=SQLOLEDB.1;Persist Security Info=True;Data Source=127.0.0.1;Initial Catalog=firma_demo;User ID=sa;Password=StandIn_1"))

        ' what the installer does: the plug-in is found through this key
        Dim lKlucz As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\InsERT Sp. z o.o.\WlasneCOM\ZestawienieSprzedazy_COM.ZestawienieSprzedazGT")
        lKlucz.SetValue("Plik", GetType(ZestawienieSprzedazy_COM.ZestawienieSprzedazGT).Assembly.Location)
        lKlucz.Close()

        Dim lZest As IZestawienieWlasne = New ZestawienieSprzedazy_COM.ZestawienieSprzedazGT
        Console.WriteLine("Nazwa: " & lZest.Nazwa)
        Console.WriteLine("Opis: " & lZest.Opis)
        Console.WriteLine("Programy: " & lZest.Programy)
        lZest.Wykonaj(lDane)
    End Sub

End Module
