Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A Const is built into every place that uses it, so changing this text changes every use at
    ''' once.
    ''' </summary>
    Public Const reg_proj As String = "Zestawienia Sprzedaży/Zakupu dla Subiekta GT"
    Public Const Reg_Proj_XML As String = "ZestawienieSprzedazy"

    ''' <summary>
    ''' Shared, so one count serves every Form1 instance, and it stays 0 until something sets it.
    ''' </summary>
    Public Shared Liczba_Stanowisk As Integer
    ''' <summary>
    ''' Both dates hold DateTime.MinValue until set, so a comparison made before then sees the
    ''' earliest possible date.
    ''' </summary>
    Public dto As DateTime
    Public dtd As DateTime

    Public Const Reg_Proj_Update_Url As String = "https://www.aktualizacje.example/dane/AktualneWersje/ZestawienieSprzedazy.xml"

    Public cmbM_sumowanie As ComboMenuBox
    Public cmbM_firma As ComboMenuBox
    Public cmbM_PlatnoscDok As ComboMenuBox
    Public cmbM_ZyskDok As ComboMenuBox
    Public cmbM_Prowizja As ComboMenuBox
    Public cmbM_TwAkt As ComboMenuBox
    Public cmbM_KhAkt As ComboMenuBox
    Public cmbM_CoLiczyc As ComboMenuBox

    Public column1 As DataColumn

    ''' <summary>
    ''' Also Shared: every form reads the same configuration object, which is Nothing until
    ''' assigned.
    ''' </summary>
    Public Shared konf As Konfiguracja_RALSAZA


    Public Liczone As Boolean

    Public fmZdj As fm_zdjecie

    Public dgvClickedCell As DataGridViewCell


    Public DtF8Off As Date

End Class
