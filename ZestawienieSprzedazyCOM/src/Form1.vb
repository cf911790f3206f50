' Holds program-wide settings as public shared fields of Form1: the project title and version
' text, licence and demo data, and service login fields, with no methods of its own.
Imports ADODB


Public Class Form1
    Public Const reg_proj = "Zestawienie Sprzedaży dla Subiekt GT"
    Public Shared reg_proj_Wersja As String = "1.0 07.05.2013"
    Public Shared oknip As String = "111-11-11-111"
    Public Shared licnazwa As String = "Wersja Demonstracyjna"
    Public Shared demo As Boolean = False
    Public Shared demodata As Date = "2011/09/30"
    Public Shared Licencja_Numer As Integer = 0
    Public Shared WersjaUprawenien As Integer = 100
    Public Shared Data_Waznosci_Hasla As Date
    Public Shared Liczba_Stanowisk As Integer
    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String
    Public Shared Master_Haslo_Serwis As String
    Public Shared ProgramNumer As Byte = 13
End Class
