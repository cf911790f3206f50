Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Shared ProgramNumer As Byte = 13
    Public Shared WersjaUprawenien As Integer = 440
    Public Shared MinWersjaUprawenien As Integer = 440
    Public Shared WersjaProgramu As Integer = 446
    Public Shared reg_proj_Wersja As String = "4.46 18.12.2023"
    ''' <summary>
    ''' Shared fields are initialised before instance fields, so ProgramNumer and
    ''' MinWersjaUprawenien already hold their values here.
    ''' </summary>
    Public LicInfo As New RALSAZALicense(ProgramNumer, MinWersjaUprawenien, Nothing, Nothing, -1)
    Public NowaWersja As New UpdateProgramVersion("", "", -1)
    Public PrgInit As Boolean = False

    Public Shared okNip As String = "111-11-11-111"
    Public Shared licNazwa As String = "Wersja Demonstracyjna"
    Public Shared miasta As New DataTable
    Public Shared Demo As Boolean = False
    ''' <summary>
    ''' CDate parses this text under the current culture when the class is first initialised.
    ''' </summary>
    Public Shared DemoData As Date = CDate("2024/11/15")
    Public Shared DemoDataMax As Date = CDate("2024/11/15")
    Public Shared Licencja_Numer As Integer = 0
    ''' <summary>
    ''' Each name gets its own DataTable. Because they are Shared, every Form1 instance works on the
    ''' same two tables.
    ''' </summary>
    Public Shared DTwynik, razem As New DataTable
    Public Shared DTDokDef As New DataTable
    Public Shared TwPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared KhPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared GTwPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared CTwPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared RemPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared GKhPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared BKhPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared RKhPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared DokPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared OkrPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared OpkPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared ProdPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared WystPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared OdebPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared MagPola As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared TwPolaWlasne As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared KhPolaWlasne As New List(Of Wspolne_RALSAZA.PolaWlasne)

    Public Shared CzyJestModel As Boolean = True

    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String = ""

    Public Shared Myconn As New Wspolne_RALSAZA.StructBazaSQL_NonCOM
    Friend Shared WersjaDoPisania As Boolean = False

    ''' <summary>
    ''' With "As New" on a list of names, each Opc* field gets a separate Wybor_Opcji instance, not
    ''' one shared object.
    ''' </summary>
    Public OpcMag, OpcKhGrupa, OpcKhCecha, OpcTwGrupa, OpcTwCecha, OpcTwModel As New Wybor_Opcji
    Public OpcOpiekun, OpcWojewodztwo, OpcWystawil, OpcKategoria, OpcTwRodzaj As New Wybor_Opcji
    Public OpcDokWybor As New Wybor_Opcji_Dok
    Public OpcFirma As New Wybor_OpcjiKhTw
    Public cmbM_Okres As New ComboMenuBox
    ''' <summary>
    ''' Each ComboMenuBox field here is a distinct instance.
    ''' </summary>
    Public cmbM_waluta, cmbM_sumowanie, cmbM_firma, cmbM_PlatnoscDok, cmbM_ZyskDok, cmbM_Prowizja, cmbM_TwAkt,
        cmbM_KhAkt, cmbM_CoLiczyc As New ComboMenuBox
    ''' <summary>
    ''' A one-element array (upper bound 0) whose single slot stays Nothing until assigned.
    ''' </summary>
    Public pmk1(0) As DataColumn
    Public LOkres As New GT_WyborDatyZst

    Public okresy As New List(Of OkresyStructure)

    Friend cmb_co_liczyc_ID As Integer = -1
    Friend WyliczoneDane_ID As Integer = -1

    Public left_filtr_f8 As String = ""

    Dim LbgwLogResult_work As Boolean = False
    Dim fmZdjTopMost As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base Dispose still runs if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

#End Region

    ''' <summary>
    ''' Each list copies its array literal, so changes to one form's list do not affect another
    ''' instance.
    ''' </summary>
    Public ListDokSp As New List(Of Integer)({2, 4, 6, 14, 21, 62})
    Public ListDokZak As New List(Of Integer)({1, 3, 5})
    Public ListDokWz As New List(Of Integer)({11, 36})
    Public ListDokPz As New List(Of Integer)({10, 35})

    Public DokSp As New List(Of Wybor_Opcji.StrDaneOpcjiPozycje)

    Public RodzajF8 As Integer = -1

End Class
