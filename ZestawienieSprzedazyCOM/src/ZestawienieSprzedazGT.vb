' Implements the host's report interface by passing the work to a separate executable. Wykonaj
' gets the connection state from GTConnection and packs the user and SQL login details into one
' argument encoded through Str2Hex. It then starts the program found in the folder of the
' registered COM file, unless a process of that name is already running. The shared GTStruct keeps
' the last connection state between calls.
Imports System.IO
Imports ZestawienieSprzedazy_COM.GT_COM
Imports ZestManLib

Public Class ZestawienieSprzedazGT
    Implements IZestawienieWlasne

    Public Shared GTStruct As StructBazaSQL


    Public ReadOnly Property Nazwa() As String Implements IZestawienieWlasne.Nazwa
        Get
            Nazwa = "Zestawienie Sprzedaży dla Subiekta GT w podziale na okresy"
        End Get
    End Property

    Public ReadOnly Property Opis() As String Implements IZestawienieWlasne.Opis
        Get
            Opis = "Zestawienie Sprzedaży/Zakupu dla Subiekta GT w podziale na okresy, z możliwością wyboru waluty. RALSAZA Jan Nowak 2021 http://www.producent.example"
        End Get
    End Property

    Public ReadOnly Property Programy() As Integer Implements IZestawienieWlasne.Programy
        Get
            Programy = 4097
        End Get
    End Property

    Public Sub Wykonaj(ByVal pZestawienieComDane As IZestawienieComDane) Implements IZestawienieWlasne.Wykonaj
        Dim lparamsArr(9) As String
        Dim lIp As Short
        Dim oParamStr As String
        Dim lProgName As String = "ZestawienieSprzedazy.exe"

        Try

            ' GTStruct is shared, so each run overwrites the previous state; if InitOK is False,
            ' the run stops here.
            GTStruct = GTConnection(pZestawienieComDane)
            If GTStruct.InitOK = False Then
                Wspolne_RALSAZA.blad("Bład uruchomienia połączenia z bazą Insert GT", Nothing, Nothing, Nothing)
                Exit Sub
            End If
            ' Slots 0 to 8 are filled in the fixed order joined below; the array has ten slots,
            ' but only nine are sent.
            lparamsArr(0) = pZestawienieComDane.MagazynId.ToString '  0
            lparamsArr(1) = GTStruct.GTUserId.ToString '  1
            lparamsArr(2) = pZestawienieComDane.PersonelIdentyfikator '  2
            lparamsArr(3) = GTStruct.GTUserHaslo '  3
            lparamsArr(4) = IIf(GTStruct.WinAuth, "1", "0") '  4
            lparamsArr(5) = GTStruct.SqlBaza '  5
            lparamsArr(6) = GTStruct.SqlSrv '  6
            lparamsArr(7) = GTStruct.SqlLogin '  7
            lparamsArr(8) = Wspolne_RALSAZA.PassCode(GTStruct.SqlHaslo) ' 8

            oParamStr = ""
            For lIp = 0 To 8
                ' Each field is followed by Chr(254), so nine fields give nine separators,
                ' including one after the last field.
                oParamStr = oParamStr & lparamsArr(lIp) + Chr(254)
            Next lIp
            oParamStr = Wspolne_RALSAZA.Str2Hex(oParamStr, 2)


            Dim lpath As String

            ' instalacja pod 64
            lpath = DllFileName("ZestawienieSprzedazy_COM.ZestawienieSprzedazGT")
            ' The executable is looked for in the same folder as the registered COM file.
            lpath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(lpath), lProgName)

            ' sprawdzenie, czy uruchomiony program
            For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
                ' Matches a process of that name in any letter case and stops before a second copy
                ' is started.
                If p.ProcessName.Trim.ToUpper = "ZestawienieSprzedazy".ToUpper Then
                    Wspolne_RALSAZA.blad("Jest już uruchomiony program na tym stanowisku", Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            Next


            If File.Exists(lpath) Then
                ' The encoded string is passed as a single quoted argument with the fixed suffix
                ' appended.
                System.Diagnostics.Process.Start(lpath, """" & oParamStr & "TzG3""")
            Else
                Wspolne_RALSAZA.blad("Brak pliku z programem głównym", Nothing, Nothing, Nothing)
            End If


        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd w pliku COM", ex, Nothing, Nothing)
        End Try
    End Sub

End Class
