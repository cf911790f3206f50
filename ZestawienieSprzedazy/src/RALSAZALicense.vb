Imports System.Data.SqlClient

''' <summary>
''' Stan licencji programu. Klucze są czytane z dbo.ralsaza_licencja, ale żaden klucz nie jest tu uznawany
''' za ważny: program działa jako wersja demonstracyjna opisana w Form1 (okNip, licNazwa).
''' </summary>
Public Class RALSAZALicense

    Private LProgramId As Integer
    Private LLiczbaKluczy As Integer = 0

    ''' <summary>Bez dostępu do bazy: obiekt powstaje razem z Form1. Argumenty 2-5 nie są używane.</summary>
    Public Sub New(ProgramId As Byte, MinWersjaUprawnien As Integer, Opcja3 As Object, Opcja4 As Object, Opcja5 As Integer)
        LProgramId = ProgramId
    End Sub

    Public ReadOnly Property WersjaDemo As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property WersjaUprawnien As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>0: wersja ostatnio uruchomionego programu nie jest znana.</summary>
    Public ReadOnly Property WersjaProgramuUruchomiona As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Czyta zapisane klucze licencji programu. False tylko wtedy, gdy nie udało się odczytać bazy.
    ''' </summary>
    Public Function ReadLicenseDB(conn As SqlConnection, Opcja2 As Boolean, Opcja3 As String, Opcja4 As Boolean) As Boolean
        Dim dt As New DataTable
        If Not sql_Select(conn, True, dt, "SELECT lic_Klucz FROM dbo.ralsaza_licencja WHERE lic_PrgId=@prg", "Błąd odczytania licencji programu", Nothing, 30,
                          New SqlParameter() {New SqlParameter("@prg", LProgramId)}) Then Return False
        LLiczbaKluczy = dt.Rows.Count
        Return True
    End Function

    ''' <summary>Serwer licencji producenta nie jest dostępny: licencja nie zostaje pobrana.</summary>
    Public Function WczytajInternetLicenseDB(conn As SqlConnection, PokazKomunikat As Boolean) As Boolean
        If PokazKomunikat Then blad("Pobranie licencji z serwera producenta nie jest dostępne.", Nothing, Nothing, Nothing)
        Return False
    End Function

    ''' <summary>Dodaje do menu Pomoc pozycję z informacją o licencji.</summary>
    Public Sub SetUpMenu(menu As ToolStripMenuItem)
        Dim mnu As New ToolStripMenuItem("Informacja o licencji")
        AddHandler mnu.Click, Sub()
                                  info("Program nr " & LProgramId.ToString & ": brak ważnej licencji" &
                                       If(LLiczbaKluczy > 0, " (zapisany klucz nie został uznany)", "") & "." & Environment.NewLine &
                                       "Program działa jako wersja demonstracyjna.")
                              End Sub
        menu.DropDownItems.Add(New ToolStripSeparator)
        menu.DropDownItems.Add(mnu)
    End Sub

End Class

''' <summary>
''' Okno z informacją o wersji próbnej; znaczniki &lt;c&gt;, &lt;b&gt;, &lt;cr&gt; rysuje FlexibleMessageBox.
''' </summary>
Public Class RALSAZADemoInfo

    ''' <summary>
    ''' TylkoOK = False dodaje przycisk Anuluj; wynik to wybrany przycisk. Argumenty 5-7 nie są używane.
    ''' </summary>
    Public Shared Function DemoInfoMsgBox(conn As SqlConnection, ProgramId As Integer, Tekst As String, TylkoOK As Boolean,
                                          Opcja5 As Boolean, Opcja6 As Boolean, Opcja7 As Boolean) As DialogResult
        Return JR.Utils.GUI.Forms.FlexibleMessageBox.Show(Tekst, "Informacja", If(TylkoOK, MessageBoxButtons.OK, MessageBoxButtons.OKCancel),
                                                          MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Function

End Class
