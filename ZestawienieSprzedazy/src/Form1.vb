' Builds sales, purchase, order and stock summaries from the ERP's SQL Server database in a
' Windows Forms window, then prints, copies or exports them. Form1_Shown connects, checks the
' licence and user rights, and calls init_form, which fills the field lists (KhPola, TwPola and
' the rest) and the filter pickers. bt_wylicz_Click turns the chosen mode, periods and filters
' into one SQL query per period and merges the results by dok_PlatnikId into DTwynik. The one-row
' razem table, shown in dgv2, holds the totals. The grid, its colours and the row filter then feed
' printing, clipboard copy, Excel export and saved templates (bt_zapisz / bt_otworz).
Option Explicit On
Imports System.ComponentModel
Imports Wspolne_RALSAZA
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB
Imports System.Math
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports System.Drawing.Printing
Imports System.Threading
Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Program title. It is passed to the database setup dialog, to UstawSQL and to the demo-period
    ''' check in Form1_Shown.
    ''' </summary>
    Public Const reg_proj As String = "Zestawienia Sprzedaży/Zakupu dla Subiekta GT"
    ''' <summary>
    ''' Key shared by the registry settings (GetRegData/SetRegData), the update check, the login
    ''' dialog and the database setup dialog.
    ''' </summary>
    Public Const Reg_Proj_XML As String = "ZestawienieSprzedazy"

    Public Shared Liczba_Stanowisk As Integer
    Public dto As DateTime
    Public dtd As DateTime

    ''' <summary>
    ''' Address of the version manifest. Form1_Shown hands it to NowaWersja.Init.
    ''' </summary>
    Public Const Reg_Proj_Update_Url As String = "https://www.aktualizacje.example/dane/AktualneWersje/ZestawienieSprzedazy.xml"


    ''' <summary>
    ''' Holds the dok_PlatnikId column of DTwynik. bt_wylicz_Click puts it into pmk1 so that it
    ''' becomes the table's primary key.
    ''' </summary>
    Public column1 As DataColumn

    ''' <summary>
    ''' Configuration record 0 of this program, loaded in Form1_Shown. VStr6 lists users allowed to
    ''' run the program, VStr7 those who may filter by issuer, VStrL8 those who may see costs and
    ''' VStrL9 those who may choose any account manager. VStrL10 holds the visible-column lists,
    ''' VInt1 the item feature used to skip transport, VInt10 the highest program version run so
    ''' far, and VBool1 the default for colouring.
    ''' </summary>
    Public Shared konf As Konfiguracja_RALSAZA


    ''' <summary>
    ''' True while bt_wylicz_Click is computing. The abort button clears it, and the period loop
    ''' checks it after each DoEvents so the loop can stop early.
    ''' </summary>
    Public Liczone As Boolean

    ''' <summary>
    ''' Photo window. bw_DoWork creates and runs it on a worker thread, so calls from the UI thread
    ''' go through Invoke.
    ''' </summary>
    Public fmZdj As fm_zdjecie

    ''' <summary>
    ''' Cell under the mouse at the last MouseDown in dgv. The copy-cell menu item reads it; it is
    ''' Nothing when the click missed a cell.
    ''' </summary>
    Public dgvClickedCell As DataGridViewCell


    ''' <summary>
    ''' Time, in UTC, at which F8_OFF last closed the filter bar. F8_ON refuses to reopen the bar
    ''' within one second of it.
    ''' </summary>
    Public DtF8Off As Date


    ''' <summary>
    ''' Program number. It keys the configuration records, the licence check and saved templates,
    ''' and UpdateTo3_20 repeats it literally as konf_prgId=13.
    ''' </summary>
    Public Shared ProgramNumer As Byte = 13
    Public Shared WersjaUprawenien As Integer = 440
    Public Shared MinWersjaUprawenien As Integer = 440
    ''' <summary>
    ''' Current program version. Form1_Shown compares it with konf.VInt10 to detect older or newer
    ''' copies running on other workstations.
    ''' </summary>
    Public Shared WersjaProgramu As Integer = 446
    Public Shared reg_proj_Wersja As String = "4.46 18.12.2023"
    Public LicInfo As New RALSAZALicense(ProgramNumer, MinWersjaUprawenien, Nothing, Nothing, -1)
    Public NowaWersja As New UpdateProgramVersion("", "", -1)
    ''' <summary>
    ''' False while init_form is setting up controls. dgv_AfterSort ignores sorts until it becomes
    ''' True.
    ''' </summary>
    Public PrgInit As Boolean = False

    ''' <summary>
    ''' Tax number passed to SprawdzNip. When the check fails the program runs as a demo, limited by
    ''' DemoDataMax.
    ''' </summary>
    Public Shared okNip As String = "111-11-11-111"
    Public Shared licNazwa As String = "Wersja Demonstracyjna"
    ''' <summary>
    ''' Distinct town names of counterparties. init_form loads them to fill cmb_miasto.
    ''' </summary>
    Public Shared miasta As New DataTable
    Public Shared Demo As Boolean = False
    Public Shared DemoData As Date = CDate("2024/11/15")
    ''' <summary>
    ''' Latest date a demo may compute. bt_wylicz_Click rejects a range whose start or end lies
    ''' after it unless SprawdzNip passes.
    ''' </summary>
    Public Shared DemoDataMax As Date = CDate("2024/11/15")
    Public Shared Licencja_Numer As Integer = 0
    ''' <summary>
    ''' DTwynik holds one row per grouping key (dok_PlatnikId). razem is the single summary row
    ''' shown in dgv2, and DTwynik is cloned from it, so their columns always match. KolorujGrid,
    ''' printing, copying and export all read both tables.
    ''' </summary>
    Public Shared DTwynik, razem As New DataTable
    ''' <summary>
    ''' Definable document types (id, name, short name, type, subtype). init_form loads them before
    ''' DokumentDefNavireo reads them.
    ''' </summary>
    Public Shared DTDokDef As New DataTable
    ''' <summary>
    ''' Each list describes the columns one summary mode can show. IDPola is the field number and
    ''' NazwaPola the header. PoleSQL is the column alias, SlownikSelect the SQL expression behind
    ''' it, and TypPola the width, whose sign is the visibility: below zero the column is hidden.
    ''' </summary>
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
    ''' <summary>
    ''' User-defined fields of items and counterparties read from the database. DodajPolaWlasneCol
    ''' appends them to TwPola and KhPola.
    ''' </summary>
    Public Shared TwPolaWlasne As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Public Shared KhPolaWlasne As New List(Of Wspolne_RALSAZA.PolaWlasne)

    ''' <summary>
    ''' True when the database version is 4300 or later. It decides whether the item-model field,
    ''' picker, filters and joins are used.
    ''' </summary>
    Public Shared CzyJestModel As Boolean = True

    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String = ""

    ''' <summary>
    ''' Shared connection settings: server, database, login, current user id, name and default
    ''' warehouse. Every query in this file runs through Myconn.SqlConn.
    ''' </summary>
    Public Shared Myconn As New Wspolne_RALSAZA.StructBazaSQL_NonCOM
    Friend Shared WersjaDoPisania As Boolean = False

    ''' <summary>
    ''' Multi-choice pickers bound to link labels. Their ZaznaczoneIdSQLStr text goes straight into
    ''' the IN (...) clauses of the queries.
    ''' </summary>
    Public OpcMag, OpcKhGrupa, OpcKhCecha, OpcTwGrupa, OpcTwCecha, OpcTwModel As New Wybor_Opcji
    Public OpcOpiekun, OpcWojewodztwo, OpcWystawil, OpcKategoria, OpcTwRodzaj As New Wybor_Opcji
    Public OpcDokWybor As New Wybor_Opcji_Dok
    Public OpcFirma As New Wybor_OpcjiKhTw
    ''' <summary>
    ''' Single-choice menus. WybraneId of each one drives branches in bt_wylicz_Click and the change
    ''' handlers.
    ''' </summary>
    Public cmbM_Okres As New ComboMenuBox
    Public cmbM_waluta, cmbM_sumowanie, cmbM_firma, cmbM_PlatnoscDok, cmbM_ZyskDok, cmbM_Prowizja, cmbM_TwAkt,
        cmbM_KhAkt, cmbM_CoLiczyc As New ComboMenuBox
    ''' <summary>
    ''' One-element key array assigned to DTwynik.PrimaryKey, so that Rows.Find can merge rows
    ''' across periods.
    ''' </summary>
    Public pmk1(0) As DataColumn
    ''' <summary>
    ''' Period picker. It gives either one date range (DataOd/DataDo) or, when PrzedzialDat is set,
    ''' a list of custom ranges in PrzedzialDatLst.
    ''' </summary>
    Public LOkres As New GT_WyborDatyZst

    ''' <summary>
    ''' Periods of the current computation. Index i names the columns netto{i}, ilosc{i} and so on,
    ''' and entry 0 is the whole-range or whole-list summary.
    ''' </summary>
    Public okresy As New List(Of OkresyStructure)

    ''' <summary>
    ''' Current summary mode, 0 to 14, set as the menu's WybraneId minus one. For example 0 is
    ''' counterparties, 1 items, 5 documents, 6 periods only, 7 account managers, 10 and 11 stock
    ''' states.
    ''' </summary>
    Friend cmb_co_liczyc_ID As Integer = -1
    ''' <summary>
    ''' Mode of the last finished computation. The photo option works only when it is 1 (items),
    ''' because only then is dok_PlatnikId an item id.
    ''' </summary>
    Friend WyliczoneDane_ID As Integer = -1

    ''' <summary>
    ''' Current grid filter pattern, wrapped in % signs by left_szukaj_filtr. Empty means no filter.
    ''' </summary>
    Public left_filtr_f8 As String = ""

    ''' <summary>
    ''' True while the photo window's worker thread is alive. Window-state handlers and row-change
    ''' handlers check it before calling into fmZdj.
    ''' </summary>
    Dim LbgwLogResult_work As Boolean = False
    ''' <summary>
    ''' Whether the photo window was last set to stay on top. Form_SizeChange uses it to avoid
    ''' re-raising the window repeatedly.
    ''' </summary>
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
    ''' Document type numbers, taken from the high 16 bits of a picker id by GTTypDokumentu. They
    ''' sort the selected documents into sales, purchases, external issues (WZ) and external
    ''' receipts (PZ), and only one family may be chosen at a time.
    ''' </summary>
    Public ListDokSp As New List(Of Integer)({2, 4, 6, 14, 21, 62})
    Public ListDokZak As New List(Of Integer)({1, 3, 5})
    Public ListDokWz As New List(Of Integer)({11, 36})
    Public ListDokPz As New List(Of Integer)({10, 35})

    ''' <summary>
    ''' Document choices for OpcDokWybor. Each OpcId packs type, subtype and definable-document id
    ''' the same way as fnMAKE_DOKPARAM_EXT, so the SQL function of the same name can match them.
    ''' </summary>
    Public DokSp As New List(Of Wybor_Opcji.StrDaneOpcjiPozycje)

    ''' <summary>
    ''' Purpose of the F8 bar: 1 filters grid rows, 2 searches a counterparty to add to the firm
    ''' picker, -1 means unset.
    ''' </summary>
    Public RodzajF8 As Integer = -1



    ''' <summary>
    ''' Copies the whole result, including the summary row, to the clipboard. It fills the hidden
    ''' grid dgvTmp with a copy of DTwynik plus the razem row and gives it dgv's column layout and
    ''' colours.
    ''' </summary>
    Private Sub KopiujDoSchowka()
        Dim DTnoweRazem As DataTable
        Dim CurrentFilter As String = ""

        If dgv.DataSource IsNot Nothing And dgv2.DataSource IsNot Nothing And DTwynik.Rows.Count > 0 And razem.Rows.Count > 0 Then


            ' The row filter is lifted for the duration, so the copy holds every row; it is put
            ' back at the end.
            If Not String.IsNullOrEmpty(DTwynik.DefaultView.RowFilter) Then
                CurrentFilter = DTwynik.DefaultView.RowFilter
                DTwynik.DefaultView.RowFilter = Nothing
            End If

            DTnoweRazem = DTwynik.Copy

            ' ImportRow needs matching columns. That holds because DTwynik was created as
            ' razem.Clone.
            DTnoweRazem.ImportRow(razem.Rows(0))

            dgvTmp.DataSource = DTnoweRazem

            ' True copies cell colours row by row, matched by row index.
            KopiujUstawieniaDataGridView(True)

            If Not kopiuj_grid_do_schowka(dgvTmp, False) Then
                TipShowUni(Me.dgv, Me.ToolTip1, "Błąd kopiowania do schowka", True, 1.5D)
            End If

            DTnoweRazem.Dispose()

            If Not String.IsNullOrEmpty(CurrentFilter) Then
                DTwynik.DefaultView.RowFilter = CurrentFilter
            End If
        Else
            TipShowUni(Me.dgv, Me.ToolTip1, "Nie ma co kopiować", True, 1.5D)
        End If
    End Sub
    ''' <summary>
    ''' Gives dgvTmp the layout of dgv: only columns visible in dgv stay visible, with the same
    ''' header, width, format and alignment. It relies on dgvTmp being bound to a table with the
    ''' same column names.
    ''' </summary>
    Private Sub KopiujUstawieniaDataGridView(ByVal Koloruj As Boolean)
        Dim nazwaKol As String
        ' Everything is hidden first, so columns dgv does not show (ids, hidden fields) stay out
        ' of the copy or printout.
        For Each col As DataGridViewColumn In dgvTmp.Columns
            col.Visible = False
        Next

        For Each col As DataGridViewColumn In dgv.Columns
            If col.Visible Then
                nazwaKol = col.Name

                dgvTmp.Columns(nazwaKol).Visible = True

                dgvTmp.Columns(nazwaKol).HeaderText = col.HeaderText
                dgvTmp.Columns(nazwaKol).Width = col.Width
                dgvTmp.Columns(nazwaKol).DefaultCellStyle.Format = col.DefaultCellStyle.Format
                dgvTmp.Columns(nazwaKol).DefaultCellStyle.Alignment = col.DefaultCellStyle.Alignment

                If Koloruj Then
                    ' Colours are copied for each row of dgv by index. Extra rows in dgvTmp, such
                    ' as the appended summary row, keep the default look.
                    For ir As Integer = 0 To dgv.Rows.Count - 1
                        dgvTmp.Rows(ir).Cells(nazwaKol).Style.BackColor = dgv.Rows(ir).Cells(nazwaKol).Style.BackColor
                        dgvTmp.Rows(ir).Cells(nazwaKol).Style.ForeColor = dgv.Rows(ir).Cells(nazwaKol).Style.ForeColor
                    Next
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Rebuilds the firm picker whenever the counterparty-group choice changes, limiting the list
    ''' to the chosen groups. The previous firm selection is re-applied when possible.
    ''' </summary>
    Private Sub ReloadKhGrupa()
        Dim wyb() As Integer
        wyb = Me.OpcFirma.ZaznaczoneID

        ' The old picker is finished before Init runs again on the same link label.
        Me.OpcFirma.Zakoncz()

        ' When specific groups are chosen, the list is limited with ISNULL(kh_IdGrupa,0) IN (...).
        ' With "any" no extra condition is passed.
        If Me.OpcFirma.Init(Me.lk_Kontrahent, Me, "Wybierz Firmę", Myconn.SqlConn, Wybor_OpcjiKhTw.enumRodzajListy.Kontrahenci, Wybor_OpcjiKhTw.enumAktywnosc.Dowolny, IIf(Not Me.OpcKhGrupa.IsDowolneChecked AndAlso Me.OpcKhGrupa.ZaznaczoneID.Length > 0, " ISNULL (kh_IdGrupa,0) IN (" & Me.OpcKhGrupa.ZaznaczoneIdSQLStr & ")", ""), True, True, "dowlony", True, Me.ToolTip1, Nothing) Then
            If wyb.Length > 0 Then
                Me.OpcFirma.ZaznaczID(wyb)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs when the payer/recipient menu changes. Id 1 gets counterparty captions; any other id
    ''' gets recipient captions. The mode menu is refilled with matching wording.
    ''' </summary>
    Private Sub OdbiorcaPlatnik()

        If Me.cmbM_firma.WybraneId = 1 Then
            Me.lb_opiekun.Text = "Opiekun kontrahenta: "
            Me.lb_KhGrupa.Text = "Grupa kontr."
            Me.lb_KhCecha.Text = "Cecha kontr."
            Me.lb_KhAktywny.Text = "Status kontr."

            WypelnijCoLiczyc(False)
        Else
            Me.lb_opiekun.Text = "Opiekun odbiorcy: "
            Me.lb_KhGrupa.Text = "Grupa odbio."
            Me.lb_KhCecha.Text = "Cecha odbio."
            Me.lb_KhAktywny.Text = "Status odbio."


            WypelnijCoLiczyc(True)
        End If

    End Sub
    ''' <summary>
    ''' Turns user-defined fields into column descriptors and appends them to LCol, which is also
    ''' returned. Date fields get width 90, all others 150. The SQL expression wraps the value in
    ''' ISNULL, and a field with a negative IDPola is read from the pw_Dane row joined as PW.
    ''' </summary>
    Friend Function DodajPolaWlasneCol(ByVal LPW As List(Of PolaWlasne), ByVal LCol As List(Of PolaWlasne)) As List(Of PolaWlasne)
        Dim txt As String
        For Each pw As PolaWlasne In LPW

            ' Text fields fall back to an empty string. Date, number and amount fields fall back
            ' to NULL, so the typed column does not get text in it.
            txt = "''"
            If pw.PoleSQL.Contains("pwd_Data") OrElse pw.PoleSQL.Contains("pwd_Liczba") OrElse pw.PoleSQL.Contains("pwd_Kwota") Then
                txt = "NULL"
            End If

            LCol.Add(New PolaWlasne(pw.IDPola, pw.NazwaPola, pw.PoleSQL, If(pw.PoleSQL.Contains("pwd_Data"), 90, 150),
                                   "ISNULL (" & If(pw.IDPola < 0, "PW.", "") & pw.PoleSQL & "," & txt & ")", True))
        Next

        Return LCol
    End Function
    ''' <summary>
    ''' Parses a comma list into an array of non-zero integers. Non-numeric parts and zeros are
    ''' dropped, so "10,11,0,x,14" gives {10,11,14}.
    ''' </summary>
    Friend Function TstrItbl(ByVal strPar As String) As Integer()
        Dim tbl(-1) As Integer
        Dim tmpInt As Integer = 0
        Dim idx As Integer

        Dim TE() As String = strPar.Split(","c)
        For Each Czesc As String In TE
            tmpInt = 0
            If Integer.TryParse(Czesc, tmpInt) AndAlso tmpInt <> 0 Then
                idx = tbl.Length
                ' The array grows by one element for each accepted number.
                ReDim Preserve tbl(idx)
                tbl(idx) = tmpInt
            End If
        Next

        Return tbl
    End Function
    ''' <summary>
    ''' Refills the mode menu with captions worded for counterparties or recipients. Each Dodaj call
    ''' adds captions from the given id on, and the chain stops at the first failure. With Przywroc
    ''' the previously chosen id is re-selected, and the result is the success flag.
    ''' </summary>
    Private Function WypelnijCoLiczyc(ByVal Odbiorca As Boolean, Optional ByVal Przywroc As Boolean = True)
        ' The current choice is read before Czysc empties the menu, so it can be restored
        ' afterwards.
        Dim IDZap As Integer = Me.cmbM_CoLiczyc.WybraneId
        Dim ret As Boolean
        Me.cmbM_CoLiczyc.Czysc()

        ret = Me.cmbM_CoLiczyc.Dodaj(If(Odbiorca, {"Zestawienie liczone dla odbiorców"}, {"Zestawienie liczone dla kontrahentów"}), 1, -2)

        If ret Then ret = Me.cmbM_CoLiczyc.Dodaj({"Zestawienie liczone dla towarów"}, 2, -2)

        If ret Then ret = Me.cmbM_CoLiczyc.Dodaj(If(Odbiorca, {"Zestawienie liczone dla odbiorców (pogrupopowane w.g. grupy odbiorcy)"}, {"Zestawienie liczone dla kontrah. (pogrupopowane w.g. grupy kontrah.)"}), 3, -2)

        If ret Then ret = Me.cmbM_CoLiczyc.Dodaj({"Zestawienie liczone dla towarów (pogrupowane w.g. grupy towarów)", "Zestawienie liczone dla towarów (pogrupowane w.g. cechy towarów)", "Zestawienie dokumentów (bez podziału na okresy)", "Zestawienie okresów (tylko podsumowanie)",
                                                  "Zestawienie liczone dla opiekunów", "Zestawienie liczone dla wystawców dokumentów", "Zestawienie liczone dla magazynów", "Zestawienie remanentów (w podziale na towary)", "Zestawienie remanentów (Suma)", "Zestawienie liczone dla producentów towarów", "Zestawienie liczone dla kontrah. (pogrupopowane w.g. branż kontrah.)", "Zestawienie liczone dla kontrah. (pogrupopowane w.g. regionów kontrah.)"}, 4, -2)

        If ret Then
            If Przywroc Then ret = Me.cmbM_CoLiczyc.WybierzOpcjeID(IDZap)
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Applies the visible-column lists stored in konf.VStrL10. The text before Chr(253) lists
    ''' counterparty field ids and the text after it item field ids. A listed field gets a positive
    ''' TypPola (shown); every other field gets a negative one (hidden), and the absolute value
    ''' keeps the width.
    ''' </summary>
    Friend Sub UstalCoWidacKolumny()
        ' A missing or one-part setting is replaced by the default and saved, so the split below
        ' normally yields two parts.
        If String.IsNullOrEmpty(konf.VStrL10) OrElse Not konf.VStrL10.Contains(Chr(253)) Then
            konf.VStrL10 = "10,11,12" & Chr(253) & "10,11,14"
            konf.WriteConfig(Nothing, Nothing)
        End If

        Dim TE() As String = konf.VStrL10.Split(Chr(253))

        ' Still guards the split result: anything other than exactly two parts falls back to the
        ' defaults in memory only.
        If TE.Length <> 2 Then
            ReDim TE(1)
            TE(0) = "10,11,12"
            TE(1) = "10,11,14"
        End If

        ' Every field is hidden first by forcing TypPola negative; Abs keeps the width, so 130
        ' becomes -130.
        For Each kpol As PolaWlasne In KhPola
            kpol.TypPola = Math.Abs(kpol.TypPola) * -1
        Next
        For Each kpol As PolaWlasne In TwPola
            kpol.TypPola = Math.Abs(kpol.TypPola) * -1
        Next


        'kh
        Dim ikh() As Integer = TstrItbl(TE(0))

        ' Each listed id turns its field visible again. Field 11 with TypPola -230 becomes 230,
        ' and an id with no matching field changes nothing.
        For Each aidKh As Integer In ikh
            For Each kpol As PolaWlasne In KhPola
                If kpol.IDPola = aidKh Then
                    kpol.TypPola = Math.Abs(kpol.TypPola)
                End If
            Next
        Next


        'tw
        Dim itw() As Integer = TstrItbl(TE(1))

        For Each aidT As Integer In itw
            For Each kpol As PolaWlasne In TwPola
                If kpol.IDPola = aidT Then
                    kpol.TypPola = Math.Abs(kpol.TypPola)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' True when Kol holds a visible field (TypPola &gt; 0) with that id. Queries use it to add a
    ''' join only when its column is shown.
    ''' </summary>
    Private Function JestWybranePole(ByVal IdPola As Integer, ByVal Kol As List(Of PolaWlasne)) As Boolean
        Dim ret As Boolean = False
        For Each kh As PolaWlasne In Kol
            If kh.TypPola > 0 AndAlso IdPola = kh.IDPola Then
                ret = True
                Exit For
            End If
        Next
        Return ret
    End Function


    ''' <summary>
    ''' Sets up the form after login: defaults in konf, the field lists, the document list, every
    ''' picker and menu, and the default selections. It returns False as soon as a picker or menu
    ''' fails to initialise, and the later If init_form steps are then skipped. Form1_Shown ends the
    ''' program on False.
    ''' </summary>
    Friend Function init_form() As Boolean
        init_form = True

        ' "-1" in these permission lists means every user. An empty list would otherwise block
        ' everyone except user 1.
        If String.IsNullOrEmpty(konf.VStrL8) Then
            konf.VStrL8 = "-1"
            konf.WriteConfig(Nothing, Nothing)
        End If

        If String.IsNullOrEmpty(konf.VStrL9) Then
            konf.VStrL9 = "-1"
            konf.WriteConfig(Nothing, Nothing)
        End If

        If Myconn.GTWersja >= 4300 Then
            CzyJestModel = True
        Else
            CzyJestModel = False
        End If

        If String.IsNullOrEmpty(konf.VStrL10) OrElse Not konf.VStrL10.Contains(Chr(253)) Then
            konf.VStrL10 = "10,11,12" & Chr(253) & "10,11,14"
            konf.WriteConfig(Nothing, Nothing)
        End If


        ' User-defined fields for object types -12 (counterparties) and -14 (items). The pw_Dane
        ' joins in bt_wylicz_Click use the same type codes.
        KhPolaWlasne = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci,
                                           {PolaWlasneTypEnum.Tekst, PolaWlasneTypEnum.Data, PolaWlasneTypEnum.Liczba, PolaWlasneTypEnum.Kwota}, -12, "", Nothing)

        TwPolaWlasne = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweTowary,
                                           {PolaWlasneTypEnum.Tekst, PolaWlasneTypEnum.Data, PolaWlasneTypEnum.Liczba, PolaWlasneTypEnum.Kwota}, -14, "", Nothing)

        ' Definable document types must be loaded before the DokumentDefNavireo calls below, which
        ' read DTDokDef.
        sql_Select(Myconn.SqlConn, True, DTDokDef,
                  "SELECT dd_id,dd_Nazwa, dd_Skrot,dd_DokTyp,dd_DokPodtyp FROM dbo.dok_DokumentDefiniowalny ORDER BY dd_DokTyp, dd_DokPodtyp, dd_Skrot",
                  "Błąd ładowania listy dokumentów definiowalnych Navireo", Nothing, 1500, Nothing)

        ' Fixed counterparty fields. Their SQL uses the aliases A, K, GK, KC, UO, BR and RG, so
        ' every query that selects them must join those tables. Ids 10 to 19 are selected even
        ' when hidden.
        KhPola.Add(New PolaWlasne(10, "Symbol Kontrahenta", "adr_Symbol", 130, "A.adr_Symbol", True))
        KhPola.Add(New PolaWlasne(11, "Nazwa Kontrahenta", "adr_Nazwa", 230, "A.adr_Nazwa", True))
        KhPola.Add(New PolaWlasne(17, "Nazwa Pełna Kontrahenta", "adr_NazwaPelna", 230, "Replace (A.adr_NazwaPelna,char (10),' ')", True))
        KhPola.Add(New PolaWlasne(12, "Adres (ulica,miasto)", "adr_Adres", 300, "RTRIM (A.adr_Adres+' '+A.adr_Miejscowosc)", True))
        KhPola.Add(New PolaWlasne(13, "NIP", "adr_Opis", 120, "ISNULL (A.adr_NIP,'')", True))
        KhPola.Add(New PolaWlasne(14, "Ulica", "adr_ulica", 120, "ISNULL (A.adr_adres,'')", True))
        KhPola.Add(New PolaWlasne(15, "Miasto", "adr_Miejscowosc", 120, "ISNULL (A.adr_Miejscowosc,'')", True))
        KhPola.Add(New PolaWlasne(16, "Kod Pocztowy", "adr_Kod", 120, "ISNULL (A.adr_Kod,'')", True))
        KhPola.Add(New PolaWlasne(20, "Uwagi", "kh_Uwagi", 230, "ISNULL (K.kh_Uwagi,'')", True))
        KhPola.Add(New PolaWlasne(21, "Telefon", "adr_Telefon", 120, "ISNULL (A.adr_Telefon,'')", True))
        KhPola.Add(New PolaWlasne(22, "E-mail", "kh_EMail", 150, "ISNULL (K.kh_Email,'')", True))
        KhPola.Add(New PolaWlasne(23, "Grupa", "grk_Nazwa", 100, "ISNULL (GK.grk_Nazwa,'')", True))
        KhPola.Add(New PolaWlasne(24, "Cechy", "kh_Cechy", 150, "ISNULL (KC.kh_Cechy,'')", True))
        KhPola.Add(New PolaWlasne(25, "Opiekun", "kh_OpiekunNz", 150, "LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'')))", True))
        KhPola.Add(New PolaWlasne(26, "Branża", "bra_Nazwa", 100, "ISNULL (BR.bra_Nazwa,'')", True))
        KhPola.Add(New PolaWlasne(27, "Region", "reg_Nazwa", 100, "ISNULL (RG.reg_Nazwa,'')", True))

        ' User-defined counterparty fields are appended after the fixed ones, so the fixed ones
        ' keep indexes 0 to 3, which bt_wylicz_Click reads when choosing the sort column.
        KhPola = DodajPolaWlasneCol(KhPolaWlasne, KhPola)


        ' Fixed item fields. The aliases T, P, GT, TC, MD and PR must be joined by the item
        ' queries. A line without an item falls back to a literal symbol and to a name taken from
        ' the position description.
        TwPola.Add(New PolaWlasne(10, "Symbol towaru", "adr_Symbol", 150, "ISNULL (T.tw_symbol,'Usl.Jednorazowa')", True))
        TwPola.Add(New PolaWlasne(11, "Nazwa towaru", "adr_Nazwa", 300, "ISNULL (T.tw_nazwa,dbo.fnElementUslugiJednorazowej (1,P.ob_Opis))", True))
        TwPola.Add(New PolaWlasne(12, "Opis towaru", "adr_Opis", 300, "ISNULL (T.tw_Opis,'')", True))
        TwPola.Add(New PolaWlasne(20, "Symbol dostawcy", "tw_DostSymbol", 150, "ISNULL (T.tw_DostSymbol,'')", True))
        TwPola.Add(New PolaWlasne(21, "JM", "tw_JednMiary", 40, "ISNULL (T.tw_JednMiary,'')", True))
        TwPola.Add(New PolaWlasne(13, "Kod Kreskowy", "adr_Adres", 150, "ISNULL (T.tw_PodstKodKresk,'')", True))
        TwPola.Add(New PolaWlasne(22, "Grupa", "grt_Nazwa", 100, "ISNULL (GT.grt_Nazwa,'')", True))
        TwPola.Add(New PolaWlasne(23, "Cechy", "tw_Cechy", 170, "ISNULL (TC.tw_Cechy,'')", True))
        ' The model field exists only on databases new enough to have the model tables
        ' (CzyJestModel).
        If CzyJestModel Then
            TwPola.Add(New PolaWlasne(24, "Model", "mdt_Nazwa", 100, "ISNULL (MD.mdt_Nazwa,'')", True))
        End If
        TwPola.Add(New PolaWlasne(25, "Uwagi", "tw_Uwagi", 200, "ISNULL (T.tw_Uwagi,'')", True))
        TwPola.Add(New PolaWlasne(26, "Producent", "tw_prod", 300, "LTRIM (RTRIM (ISNULL (PR.adr_Nazwa,'')+CASE WHEN PR.adr_IdObiektu IS NOT NULL THEN ' ('+PR.adr_Symbol+')' ELSE '' END))", True))

        TwPola = DodajPolaWlasneCol(TwPolaWlasne, TwPola)


        ' Grouped modes reuse the four standard column aliases adr_Symbol, adr_Nazwa, adr_Adres
        ' and adr_Opis. Negative widths hide three of them, but all four exist, so the F8 filter
        ' expression and the name sort work in every mode.
        GKhPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "ISNULL (GK.grk_Nazwa,'(brak)')", True))
        GKhPola.Add(New PolaWlasne(11, "Grupa kontrahentów", "adr_Nazwa", 230, "ISNULL (GK.grk_Nazwa,'(brak)')", True))
        GKhPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "ISNULL (GK.grk_Nazwa,'(brak)')", True))
        GKhPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "ISNULL (GK.grk_Nazwa,'(brak)')", True))
        BKhPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "ISNULL (BR.bra_Nazwa,'(brak)')", True))
        BKhPola.Add(New PolaWlasne(11, "Branża kontrahenta", "adr_Nazwa", 230, "ISNULL (BR.bra_Nazwa,'(brak)')", True))
        BKhPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "ISNULL (BR.bra_Nazwa,'(brak)')", True))
        BKhPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "ISNULL (BR.bra_Nazwa,'(brak)')", True))
        RKhPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "ISNULL (RG.reg_Nazwa,'(brak)')", True))
        RKhPola.Add(New PolaWlasne(11, "Region kontrahenta", "adr_Nazwa", 230, "ISNULL (RG.reg_Nazwa,'(brak)')", True))
        RKhPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "ISNULL (RG.reg_Nazwa,'(brak)')", True))
        RKhPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "ISNULL (RG.reg_Nazwa,'(brak)')", True))
        ' The periods-only mode has no grouping entity, so its columns are constants, with "Razem"
        ' as the single visible name.
        OkrPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "CAST ('' as varchar)", True))
        OkrPola.Add(New PolaWlasne(11, "Razem", "adr_Nazwa", 100, "CAST ('Razem' as varchar)", True))
        OkrPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "CAST ('' as varchar)", True))
        OkrPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "CAST ('' as varchar)", True))
        ' Account-manager columns are built from first and last name. A missing surname shows
        ' "(brak)" in the visible name column.
        OpkPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))", True))
        OpkPola.Add(New PolaWlasne(11, "Opiekun", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'(brak)')))", True))
        OpkPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))", True))
        OpkPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))", True))
        ProdPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", 150, "LTRIM (RTRIM (ISNULL (PR.adr_Symbol,'(brak)')))", True))
        ProdPola.Add(New PolaWlasne(11, "Producent", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (PR.adr_Nazwa,'(brak)')))", True))
        ProdPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", 300, "LTRIM (RTRIM (ISNULL (PR.adr_adres+' '+PR.adr_Miejscowosc,'(brak)')))", True))
        ProdPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (ISNULL (PR.adr_Nazwa,'(brak)')))", True))
        ' Issuer and receiver lists group by the free-text name on the document. bt_wylicz_Click
        ' picks OdebPola for purchases and receipts, WystPola otherwise.
        WystPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(11, "Dokument wystawił", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(11, "Dokument wystawił", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))

        ' Warehouse columns show "symbol - name". All four aliases use the same expression.
        MagPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "LTRIM (RTRIM (MG.mag_Symbol+' - '+MG.mag_Nazwa))", True))
        MagPola.Add(New PolaWlasne(11, "Magazyn", "adr_Nazwa", 200, "LTRIM (RTRIM (MG.mag_Symbol+' - '+MG.mag_Nazwa))", True))
        MagPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "LTRIM (RTRIM (MG.mag_Symbol+' - '+MG.mag_Nazwa))", True))
        MagPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (MG.mag_Symbol+' - '+MG.mag_Nazwa))", True))

        GTwPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "ISNULL (GT.grt_Nazwa,'(brak)')", True))
        GTwPola.Add(New PolaWlasne(11, "Grupa towarów", "adr_Nazwa", 230, "ISNULL (GT.grt_Nazwa,'(brak)')", True))
        GTwPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "ISNULL (GT.grt_Nazwa,'(brak)')", True))
        GTwPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "ISNULL (GT.grt_Nazwa,'(brak)')", True))

        CTwPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "ISNULL (CT.ctw_Nazwa,'(brak)')", True))
        CTwPola.Add(New PolaWlasne(11, "Cecha towarów", "adr_Nazwa", 230, "ISNULL (CT.ctw_Nazwa,'(brak)')", True))
        CTwPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "ISNULL (CT.ctw_Nazwa,'(brak)')", True))
        CTwPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "ISNULL (CT.ctw_Nazwa,'(brak)')", True))

        'Kolumny (pola), jakie można wyświetlić dla dokumentu
        DokPola.Add(New PolaWlasne(14, "Data", "dok_Data", 80, "V.dok_DataWyst", True))
        DokPola.Add(New PolaWlasne(15, "Numer", "adr_Numer", 160, "D.dok_NrPelny", True))
        DokPola.Add(New PolaWlasne(10, "Symbol Kontrahenta", "adr_Symbol", 130, "A.adr_Symbol", True))
        DokPola.Add(New PolaWlasne(11, "Nazwa Kontrahenta", "adr_Nazwa", 230, "A.adr_Nazwa", True))
        DokPola.Add(New PolaWlasne(21, "Nazwa Pełna Kontrahenta", "adr_NazwaPelna", 230, "Replace (A.adr_NazwaPelna,char (10),' ')", True))
        DokPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", 300, "RTRIM (A.adr_Adres+' '+A.adr_Miejscowosc)", True))
        DokPola.Add(New PolaWlasne(13, "NIP", "adr_Opis", 120, "ISNULL (A.adr_NIP,'')", True))
        DokPola.Add(New PolaWlasne(14, "Termin płatn.", "dok_DataPlatTermin", 80, "D.dok_PlatTermin", True))
        DokPola.Add(New PolaWlasne(15, "Kategoria", "kat_Nazwa", 150, "ISNULL (KT.kat_Nazwa,'')", True))
        DokPola.Add(New PolaWlasne(20, "Opiekun", "kh_OpiekunNz", 150, "LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'')))", True))
        ' Payment date: the last settlement date, or the issue date when the document value is
        ' zero and there is no settlement.
        DokPola.Add(New PolaWlasne(19, "Zapłacono", "dok_DataZapl", 80, "(CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END)", True))
        DokPola.Add(New PolaWlasne(16, "Mag", "dok_MagIdD", -120, "D.dok_MagId", True))
        DokPola.Add(New PolaWlasne(17, "DNR", "dok_NumR", -120, "D.dok_Nr", True))
        DokPola.Add(New PolaWlasne(18, "DT", "dok_TypD", -120, "D.dok_Typ", True))
        ' Must run after KhPola and TwPola are complete, since it sets their visibility from
        ' konf.VStrL10.
        UstalCoWidacKolumny()


        ' Built-in document ids are type × 65536 + subtype, so FS (type 2, subtype 0) is &H20000
        ' and FSd (subtype 1) is &H20001.
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20000, "FS - Faktura Sprzedaży", "FS"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20001, "FSd - Faktura Sprzedaży detaliczna", "FSd"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20002, "FSz - Faktura Sprzedaży zbiorcza", "FSz"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20003, "FSzal - Faktura Sprzedaży zaliczkowa", "FSzal"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20004, "FSzc - Faktura Sprzedaży zaliczkowa cząstkowa", "FSzc"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20005, "FSzk - Faktura Sprzedaży zaliczkowa końcowa", "FSzk"))

        ' After each built-in group, the definable documents of the same type from DTDokDef are
        ' appended, so they appear next to their base type in the picker.
        DokSp.AddRange(DokumentDefNavireo(2))

        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H40000, "RS - Rachunek Sprzedaży", "RS"))

        DokSp.AddRange(DokumentDefNavireo(4))

        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H3E0000, "FM - Faktura Sprzedaży Marża", "FM"))

        DokSp.AddRange(DokumentDefNavireo(62))

        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H60000, "KFS - Korekta Faktury Sprzedaży", "KFS"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H60001, "KFSn - Korekta Faktury Sprzedaży do nieistniejącego", "KFSn"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H60002, "KFSz - Korekta Faktury Sprzedaży zaliczkowej", "KFSz"))

        DokSp.AddRange(DokumentDefNavireo(6))

        'paragon
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H150000, "PA - Paragon", "PA"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H150002, "PAi - Paragon Imienny", "PAi"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H150001, "PAf - Paragon Fiskalny", "PAf"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H150003, "PAk - Paragon odebrany z kasy", "PAk"))

        DokSp.AddRange(DokumentDefNavireo(21))


        'zwr vs sp det 
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HE0000, "ZW - Zwrot ze sprzedaży detalicznej", "ZW"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HE0001, "ZWn - Zwrot ze sprzedaży detalicznej do nieistniejącego", "ZWn"))

        DokSp.AddRange(DokumentDefNavireo(14))

        'dodane przed 10 12 2019
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H100000, "ZK - Zamówienie od klienta", "ZK"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H100001, "ZKzal - Zamówienie zaliczkowe od klienta", "ZKzal"))

        DokSp.AddRange(DokumentDefNavireo(16))

        '-----------------------
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HF0000, "ZD - Zamówienie do dostawcy", "ZD"))

        DokSp.AddRange(DokumentDefNavireo(15))

        '-----------------------
        'dokumenty zakupu 
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H10000, "FZ - Faktura Zakupu", "FZ"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H10001, "FZr - Faktura Zakupu RR", "FZr"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H10002, "FZz - Faktura Zakupu zbiorcza", "FZz"))

        DokSp.AddRange(DokumentDefNavireo(1))

        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H30000, "RZ - Rachunek Zakupu", "RZ"))

        DokSp.AddRange(DokumentDefNavireo(3))

        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H50000, "KFZ - Korekta Faktury Zakupu", "KFZ"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H50001, "KFZn - Korekta Faktury Zakupu do nieistniejącego", "KFZn"))

        DokSp.AddRange(DokumentDefNavireo(5))

        'vs WZ 
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HB0000, "WZ - Wydanie zewnętrzne", "WZ"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HB0001, "WZa - Wydanie zewnętrzne automatyczne", "WZa"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HB0002, "WZv - Wydanie zewnętrzne z VAT", "WZv"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HB0003, "WZk - Korekta Wydania zewnętrznego", "WZk"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H240000, "ZWZ - Zwroty z wydań magazynowych", "ZWZ"))

        DokSp.AddRange(DokumentDefNavireo(11))

        DokSp.AddRange(DokumentDefNavireo(36))

        'vs PZ
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HA0000, "PZ - Przyjęcie zewnętrzne", "PZ"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HA0001, "PZa - Przyjęcie zewnętrzne automatyczne", "PZa"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HA0002, "PZv - Przyjęcie zewnętrzne z VAT", "PZv"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&HA0003, "PZk - Korekta Przyjęcia zewnętrznego", "PZk"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H230000, "ZPZ - Zwroty z przyjęć magazynowych", "ZPZ"))

        DokSp.AddRange(DokumentDefNavireo(10))

        DokSp.AddRange(DokumentDefNavireo(35))

        ' The period picker starts on the current year.
        LOkres.Init(lk_Okres, enumWyborDatyOkresyZst.BiezacyRok, ToolTip1, False)

        ' Keeps dgv_AfterSort idle while controls are being filled.
        PrgInit = False

        ' Lists active warehouses, leaving out any that have a profile row for the current user in
        ' sl_magazynprofil.
        init_form = OpcMag.Init(lk_mag, "Wybierz Magazyn", Myconn.SqlConn, "SELECT mag_Id, mag_Symbol +' - '+mag_Nazwa as mag_nazwa FROM dbo.sl_magazyn WHERE mag_Status=1 AND (NOT EXISTS (SELECT * FROM sl_magazynprofil WHERE pf_idObiektu = mag_id AND pf_idUzytkownika=" + Myconn.GTUserId.ToString + "))", True, True, "dowolny", False, ToolTip1, Nothing, False)

        If init_form Then init_form = OpcKhGrupa.Init(lk_KhGrupa, "Wybierz grupę kontrahentów", Myconn.SqlConn, "SELECT grk_id, grk_Nazwa FROM dbo.sl_GrupaKh", True, True, "dowlona", True, ToolTip1, Nothing, False)
        ' Changing the counterparty groups rebuilds the firm picker through ReloadKhGrupa.
        If init_form Then OpcKhGrupa.DodajUruchomienieProceduryPoKliknieciu(AddressOf ReloadKhGrupa)
        If init_form Then init_form = OpcTwGrupa.Init(lk_TwGrupa, "Wybierz grupę towarów", Myconn.SqlConn, "SELECT grt_id, grt_Nazwa FROM dbo.sl_GrupaTw", True, True, "dowlona", True, ToolTip1, Nothing, False)

        If init_form Then init_form = OpcKhCecha.Init(lk_KhCecha, "Wybierz cechę kontrahentów", Myconn.SqlConn, "SELECT ckh_id, ckh_Nazwa FROM dbo.sl_CechaKh", True, True, "dowlona", True, ToolTip1, Nothing, False)
        If init_form Then init_form = OpcTwCecha.Init(lk_TwCecha, "Wybierz cechę towarów", Myconn.SqlConn, "SELECT ctw_id, ctw_Nazwa FROM dbo.sl_CechaTw", True, True, "dowlona", True, ToolTip1, Nothing, False)

        If CzyJestModel Then
            If init_form Then init_form = OpcTwModel.Init(lk_TwModel, "Wybierz model towarów", Myconn.SqlConn, "SELECT mdt_id, mdt_Nazwa FROM dbo.sl_ModelTw", True, True, "dowlony", False, ToolTip1, Nothing, False)
        Else
            lk_TwModel.Visible = False
            lb_TwModel.Visible = False
        End If

        ' Item kinds are bit values 1, 2, 4, 8 and 16. The query filters compare them with
        ' ISNULL(tw_Rodzaj,2), so an item without a kind counts as 2.
        If init_form Then init_form = OpcTwRodzaj.Init(lk_TwRodzaj, "Wybierz rodzaj towarów",
                   New List(Of Wybor_Opcji.StrDaneOpcjiPozycje) From {
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(1, "Towar", "T"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(2, "Usługa", "U"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(4, "Opakowanie", "O"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(8, "Komplet", "K"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(16, "Opłata", "OP")},
                   True, "dowolny", False, ToolTip1, False)


        If init_form Then init_form = OpcOpiekun.Init(lk_OpiekunKh, "Wybierz opiekuna", Myconn.SqlConn, "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_Imie+' '+uz_Nazwisko)) as uz_nazwa FROM dbo.pd_Uzytkownik", True, True, "dowlony", True, ToolTip1, Nothing, False)

        If init_form Then init_form = OpcWystawil.Init(lk_WystawilDok, "Wybierz wystawiającego dokument", Myconn.SqlConn, "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_imie+' '+uz_Nazwisko)) as uz_nazwa FROM dbo.pd_Uzytkownik", True, True, "dowlony", False, ToolTip1, Nothing, False)
        If init_form Then init_form = OpcKategoria.Init(lk_Kategoria, "Wybierz kategorię dokumentu", Myconn.SqlConn, "SELECT TOP 10000 kat_id, kat_nazwa FROM dbo.sl_Kategoria", True, True, "dowlona", True, ToolTip1, Nothing, False)

        '----------- tylko do tej wersji dokumentow
        If init_form Then init_form = OpcWojewodztwo.Init(lk_Wojewodztwo, "Wybierz wojewodztwo", Myconn.SqlConn, "SELECT woj_id, woj_Nazwa FROM dbo.sl_Wojewodztwo", True, True, "dowlone", False, ToolTip1, Nothing, False)
        ' ZaznaczID(-1, True) is used throughout this file to reset a picker to its "any" choice.
        If init_form Then OpcWojewodztwo.ZaznaczID(-1, True)
        OpcDokWybor.TekstLinkaBezSpacji = True
        ' The document picker is fed from the DokSp list built above instead of an SQL query.
        If init_form Then init_form = OpcDokWybor.Init(lk_Dokumenty, "Wybierz dokumenty", DokSp, False, "dowolna", False, ToolTip1, False)

        ' The firm link may not grow wider than the form minus 150 pixels.
        lk_Kontrahent.MaximumSize = New Size(Width - 150, 15)
        If init_form Then init_form = OpcFirma.Init(lk_Kontrahent, Me, "Wybierz Firmę", Myconn.SqlConn, Wybor_OpcjiKhTw.enumRodzajListy.Kontrahenci, Wybor_OpcjiKhTw.enumAktywnosc.Dowolny, "",
                                       True, True, "dowlony", True,
                                       ToolTip1, Nothing)

        If init_form Then init_form = sql_Select(Myconn.SqlConn, True, miasta, "SELECT DISTINCT adr_Miejscowosc FROM dbo.kh__kontrahent INNER JOIN adr__Ewid ON kh_id=adr_IdObiektu and adr_TypAdresu=1 ORDER BY adr_Miejscowosc",
                  "Błąd odczytu danych miast", Nothing, 1500, Nothing)


        'GT
        If init_form Then init_form = cmbM_waluta.Init(lk_Waluta, True, "(dowolna)", False, "", False)
        If init_form Then init_form = cmbM_sumowanie.Init(lk_sumowanie, False, "", False, "", False)
        If init_form Then cmbM_sumowanie.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf SumowanieZmiana)

        If init_form Then init_form = cmbM_PlatnoscDok.Init(lk_DokPlatnosc, False, "", False, "", False)
        If init_form Then cmbM_PlatnoscDok.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf PlatnoscZmiana)
        ' Payment filter: 1 all documents, 2 paid only, 3 paid within the term plus the days in
        ' num_PominPlatnoscDni.
        If init_form Then init_form = cmbM_PlatnoscDok.Dodaj({"Wszystkie dokumenty",
                                                  "Tylko dokumenty opłacone (bez względu na termin)",
                                                  "Tylko dokumenty opłacone w terminie + dni:"}, 1, 1)

        If init_form Then init_form = cmbM_ZyskDok.Init(lk_ZyskPlatnosc, False, "", False, "", False)
        If init_form Then cmbM_ZyskDok.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf PlatnoscZyskZmiana)
        If init_form Then init_form = cmbM_ZyskDok.Dodaj({"Bez względu na płatność",
                                                 "Tylko dokumenty opłacone (bez względu na termin)",
                                                 "Tylko dokumenty opłacone w terminie + dni:"}, 1, 1)

        ' Item status menu: the "(wszystkie)" any-option or ids 1 (active) and 2 (blocked),
        ' matched against tw_Zablokowany 0 and 1.
        If init_form Then init_form = cmbM_TwAkt.Init(lk_TwAktywny, True, "(wszystkie)", False, "", False)
        If init_form Then init_form = cmbM_TwAkt.Dodaj({"aktywne", "nieaktywne"}, 1, -2)
        If init_form Then init_form = cmbM_TwAkt.WybierzDowolny

        'KH
        If init_form Then init_form = cmbM_KhAkt.Init(lk_KhAktywny, True, "(wszyscy)", False, "", False)
        If init_form Then init_form = cmbM_KhAkt.Dodaj({"aktywni", "nieaktywni"}, 1, -2)
        If init_form Then init_form = cmbM_KhAkt.WybierzDowolny
        If init_form Then init_form = cmbM_CoLiczyc.Init(lk_CoLiczyc, False, "", False, "", False)
        ' Filled with counterparty wording. No earlier choice exists to restore, so Przywroc is
        ' False.
        If init_form Then init_form = WypelnijCoLiczyc(False, False)

        ' Selecting an option happens before the change handler is registered, so the handler is
        ' called once by hand on the next line to set the dependent controls.
        If init_form Then init_form = cmbM_CoLiczyc.WybierzOpcjeID(1)
        If init_form Then cmbM_CoLiczyc.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf cmb_co_liczyc_SelectedIndexChanged)
        cmb_co_liczyc_SelectedIndexChanged()

        If init_form Then init_form = cmbM_Prowizja.Init(lk_ProwJaka, False, "", False, "", False)
        If init_form Then cmbM_Prowizja.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf ProwizjaJakaZmiana)
        If init_form Then init_form = cmbM_Prowizja.Dodaj({"Liczona od zysku", "Liczona od obrotu netto"}, 1, 1)

        ' Currency list. A chosen currency gives WybraneId > 0, which makes the queries convert
        ' amounts and filter on that currency.
        If init_form Then init_form = cmbM_waluta.Dodaj(Myconn.SqlConn, "SELECT wl_id, wl_Symbol+' - '+wl_nazwa as wl_nazwa FROM dbo.sl_Waluta", "wl_id", "wl_nazwa", -1, Nothing, "")
        If init_form Then init_form = cmbM_waluta.WybierzDowolny()


        If init_form Then init_form = cmbM_Okres.Init(lk_Platnosc, False, "", False, "", False)
        ' Date basis for periods: 1 issue date, 2 payment date, 3 completion date, applied in
        ' bt_wylicz_Click.
        If init_form Then init_form = cmbM_Okres.Dodaj({"Okres (Data wystawienia):", "Okres (Data Płatności):", "Okres (Data zak.dostawy):"}, 1, 1)

        If init_form Then init_form = cmbM_firma.Init(lk_Firma, False, "", False, "", False)
        If init_form Then init_form = cmbM_firma.Dodaj({"Kontrahent", "Odbiorca"}, 1, 1)
        If init_form Then cmbM_firma.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf OdbiorcaPlatnik)

        ' Period lengths. The ids match the OkresyEnum values that bt_wylicz_Click maps them to,
        ' and month is the default.
        If init_form Then
            cmbM_sumowanie.Dodaj("dzień", 6, False, Nothing, "")
            cmbM_sumowanie.Dodaj("tydzień", 1, False, Nothing, "")
            cmbM_sumowanie.Dodaj("miesiąc", 2, True, Nothing, "")
            cmbM_sumowanie.Dodaj("kwartał", 3, False, Nothing, "")
            cmbM_sumowanie.Dodaj("półrocze", 4, False, Nothing, "")
            cmbM_sumowanie.Dodaj("rok", 5, False, Nothing, "")
            cmbM_sumowanie.Dodaj("brak", -2, False, Nothing, "")
        End If

        cmb_miasto.Items.Clear()


        ' Default document choice: every document except FSd (type 2, subtype 1), orders (types 15
        ' and 16), purchases and stock documents. For example FS (&H20000) is selected, while FZ
        ' (&H10000, type 1 in ListDokZak) is not.
        For i = 0 To DokSp.Count - 1
            If Not ((GTTypDokumentu(DokSp(i).OpcId) = 2 And GTPodTypDokumentu((DokSp(i).OpcId)) = 1) _
           Or GTTypDokumentu(DokSp(i).OpcId) = 16 Or GTTypDokumentu(DokSp(i).OpcId) = 15 Or ListDokZak.Contains(GTTypDokumentu(DokSp(i).OpcId)) _
           Or ListDokWz.Contains(GTTypDokumentu(DokSp(i).OpcId)) Or ListDokPz.Contains(GTTypDokumentu(DokSp(i).OpcId))) Then
                OpcDokWybor.ZaznaczID(DokSp(i).OpcId, False)
            End If
        Next

        If init_form Then
            ' Starts with the user's default warehouse.
            OpcMag.ZaznaczID(New Integer() {Myconn.GTMagazynId})

            cmb_miasto.Items.Add("(dowolne)")
            For i = 0 To miasta.Rows.Count - 1
                cmb_miasto.Items.Add(miasta.Rows(i)("adr_Miejscowosc"))
            Next

            cmb_miasto.SelectedIndex = 0
            PrgInit = True
            dgv.Focus()
        End If

        ' Permission checks run last, because they enable, disable or preset controls that the
        ' steps above created.
        SprawdzUzytkownikKoszty()
        SprawdzUzytkownikOpiekun()
        SprawdzUzytkownikWystawca()

        PrgInit = True
    End Function


    ''' <summary>
    ''' Builds picker entries for the definable documents of one type. Each id is built by
    ''' fnMAKE_DOKPARAM_EXT from type, subtype and definition id. The picker link shows the short
    ''' name; the menu shows "short - full name". An empty array results when none match.
    ''' </summary>
    Private Function DokumentDefNavireo(ByVal Typ As Integer) As Wybor_Opcji.StrDaneOpcjiPozycje()
        Dim tblR As DataRow
        Dim tblRes() As Wybor_Opcji.StrDaneOpcjiPozycje = {}
        Dim rwBuf As Wybor_Opcji.StrDaneOpcjiPozycje
        Dim rozm As Integer
        For Each tblR In DTDokDef.Rows
            If tblR("dd_DokTyp") = Typ Then
                rwBuf = New Wybor_Opcji.StrDaneOpcjiPozycje(-9999999, "", "")
                rozm = tblRes.Length
                ' The array grows by one slot per matching row.
                ReDim Preserve tblRes(0 To rozm)
                rwBuf.OpcId = fnMAKE_DOKPARAM_EXT(tblR("dd_DokTyp"), tblR("dd_DokPodtyp"), tblR("dd_id"))
                rwBuf.OpcLinkNazwa = tblR("dd_Skrot")
                rwBuf.OpcNazwa = tblR("dd_Skrot") & " - " & tblR("dd_Nazwa")
                tblRes(rozm) = rwBuf
            End If
        Next
        Return tblRes
    End Function

    ''' <summary>
    ''' Packs type, subtype and definable-document id into one picker id: subtype in bits 0–15, type
    ''' from bit 16 up, definition id (low 8 bits) multiplied by 256. Type 2, subtype 1, definition
    ''' 5 gives 1 + 131072 + 1280 = 132353. The SQL function dbo.fnMAKE_DOKPARAM_EXT used in the
    ''' WHERE clause builds the same number.
    ''' </summary>
    Private Function fnMAKE_DOKPARAM_EXT(ByVal Typ As Integer, ByVal PodTyp As Integer, ByVal DokDef As Integer) As Integer
        Return ((PodTyp And 65535) + ((Typ And 65535)) * 65536 + ((DokDef And 255) * 256))
    End Function

    ''' <summary>
    ''' Type part of a picker id: 132353 \ 65536 = 2.
    ''' </summary>
    Private Function GTTypDokumentu(ByVal idtyp As Integer) As Integer
        Return (idtyp \ 65536)
    End Function

    ''' <summary>
    ''' Subtype part, taken as the low 8 bits. For 132353 this is 1, and the definition id held in
    ''' bits 8–15 is dropped.
    ''' </summary>
    Private Function GTPodTypDokumentu(ByVal idtyp As Integer) As Integer
        Return (idtyp Mod 256)
    End Function

    ''' <summary>
    ''' Brings the payment and profit controls to the front, since they share a panel and are shown
    ''' and hidden often.
    ''' </summary>
    Private Sub PanelZOrder()
        ch_PominZyskTransport.BringToFront()
        ch_PominUslJedn.BringToFront()
        num_ZyskPlatnoscDni.BringToFront()
        lk_ZyskPlatnosc.BringToFront()
        lb_ZyskPlatnosc.BringToFront()
        num_PominPlatnoscDni.BringToFront()
        lk_DokPlatnosc.BringToFront()
        lb_DokPlatnosc.BringToFront()
    End Sub

    ''' <summary>
    ''' The day count is visible only for option 3, "paid within term + days".
    ''' </summary>
    Private Sub PlatnoscZmiana()

        If cmbM_PlatnoscDok.WybraneId = 3 Then num_PominPlatnoscDni.Visible = True Else num_PominPlatnoscDni.Visible = False
        PanelZOrder()
    End Sub
    Private Sub PlatnoscZyskZmiana()

        If cmbM_ZyskDok.WybraneId = 3 Then num_ZyskPlatnoscDni.Visible = True Else num_ZyskPlatnoscDni.Visible = False
        PanelZOrder()
    End Sub
    ''' <summary>
    ''' Runs when commission is on or its basis changes. Basis 1 (profit) ticks profit if the user
    ''' may see it, and basis 2 ticks net value, because the commission is computed from those
    ''' columns. The turnover threshold controls show only for menu id 8, which is the
    ''' account-manager mode 7, the only mode that applies the threshold.
    ''' </summary>
    Private Sub ProwizjaJakaZmiana()
        If ch_prowizja.Checked Then
            Select Case cmbM_Prowizja.WybraneId
                Case 1
                    If ch_zysk.Enabled Then ch_zysk.Checked = True
                Case 2
                    ch_Netto.Checked = True
                Case 3
            End Select
            If cmbM_CoLiczyc.WybraneId = 8 Then
                num_PominProwizjeObrot.Visible = True
                ch_PominProwizjeObrot.Visible = True
            Else
                num_PominProwizjeObrot.Visible = False
                ch_PominProwizjeObrot.Visible = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Year-over-year grouping is offered only for month, quarter and half-year sums (ids 2, 3, 4).
    ''' Hiding the box also unticks it.
    ''' </summary>
    Private Sub SumowanieZmiana()
        If cmbM_sumowanie.WybraneId = 2 Or cmbM_sumowanie.WybraneId = 3 Or cmbM_sumowanie.WybraneId = 4 Then
            ch_rok_rok.Visible = True
        Else
            ch_rok_rok.Visible = False
            ch_rok_rok.Checked = False
        End If
    End Sub

    Private Sub bt_zamknij_Click(sender As Object, e As EventArgs) Handles bt_zamknij.Click
        If Liczone = True Then
            TipShowUni(Me.bt_zamknij, Me.ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Funkcja powinna rozpisać podany zakres dat na okresy
    ''' </summary>
    ''' <param name="DataOd"></param>
    ''' <param name="DataDo"></param>
    ''' <param name="Przedzial"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PodajOkresy(ByVal DataOd As Date, ByVal DataDo As Date, ByVal Przedzial As OkresyEnum, Optional ByVal Podsumowanie As OkresyPodsumowanie = OkresyPodsumowanie.BrakPodsumowania) As List(Of OkresyStructure)
        ' Splits DataOd..DataDo into consecutive periods of the given length, numbering Id from 0.
        ' The first period starts at DataOd and the last ends at DataDo, with the periods between
        ' aligned to calendar boundaries. An optional summary spanning the whole range goes first
        ' or last. Nothing is returned when the range is reversed, and the caller checks for it.
        Dim OutputList As New List(Of OkresyStructure)
        Dim Okres As OkresyStructure = Nothing
        If DataDo < DataOd Then
            Return Nothing
        End If

        Dim idx As Integer = 0

        ' A leading summary gets OkresId -10000, so it stays first when the list is sorted by
        ' OkresId for year-over-year views.
        If Podsumowanie = OkresyPodsumowanie.PodsumowanieNaPoczatku Then
            Okres.DataOd = DataOd
            Okres.DataDo = DataDo
            Okres.Nazwa = "Razem okres"
            Okres.Id = idx
            Okres.OkresId = -10000
            OutputList.Add(Okres)
            idx = idx + 1
        End If

        'OkresStart
        Dim od As DateTime = DataOd
        ' dot starts one day before DataOd so the loop runs at least once. Each pass sets dot to
        ' the end of od's bucket, clamps it to DataDo, and starts the next period the day after.
        Dim dot As DateTime = DataOd.AddDays(-1)
        Dim nz As String = ""
        ' OkresId is a sort key. For months, quarters and halves it is the bucket number plus year
        ' / 10000, so March 2024 gives 3.2024. Sorting then places the same month of different
        ' years side by side, and Int() of the key yields the bucket number.
        Dim id As Decimal = Nothing

        If Przedzial <> OkresyEnum.Brak Then
            While dot < DataDo


                Select Case Przedzial
                    Case OkresyEnum.Dzien
                        dot = od
                        nz = dt2str(dot, Daty2StrEnum.Dt2StrPolska)
                    ' Weeks end on Sunday. From Wednesday 3 January 2024 (DayOfWeek 3), dot = od +
                    ' 4 days = Sunday 7 January. The next week starts Monday the 8th.
                    Case OkresyEnum.Tydzien
                        If od.DayOfWeek = DayOfWeek.Sunday Then
                            dot = od
                        Else
                            dot = od.AddDays(7 - od.DayOfWeek)
                        End If
                        nz = dt2str(od, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(dot, Daty2StrEnum.Dt2StrPolska)
                    Case OkresyEnum.Miesiac
                        ' From 15 January 2024 the first period ends on 31 January. The next runs
                        ' from 1 February to the 29th, and the one after from 1 March to DataDo.
                        dot = New Date(od.Year, od.Month, Date.DaysInMonth(od.Year, od.Month))
                        nz = od.Year.ToString + "." + od.Month.ToString("00")
                        id = od.Month + ((od.Year / 10000))

                    Case OkresyEnum.Kwartal
                        ' Quarters end on 31 March, 30 June, 30 September or 31 December, and a
                        ' start in May gives "II kw." ending 30 June.
                        If od.Month >= 1 And od.Month <= 3 Then
                            dot = New Date(od.Year, 3, 31)
                            nz = "I kw. " & od.Year.ToString("0000")
                            id = 1 + ((od.Year / 10000))
                        End If

                        If od.Month >= 4 And od.Month <= 6 Then
                            dot = New Date(od.Year, 6, 30)
                            nz = "II kw. " & od.Year.ToString("0000")
                            id = 2 + ((od.Year / 10000))
                        End If

                        If od.Month >= 7 And od.Month <= 9 Then
                            dot = New Date(od.Year, 9, 30)
                            nz = "III kw. " & od.Year.ToString("0000")
                            id = 3 + ((od.Year / 10000))
                        End If

                        If od.Month >= 10 And od.Month <= 12 Then
                            dot = New Date(od.Year, 12, 31)
                            nz = "IV kw. " & od.Year.ToString("0000")
                            id = 4 + ((od.Year / 10000))
                        End If
                    Case OkresyEnum.PolRocze
                        If od.Month <= 6 Then
                            dot = New Date(od.Year, 6, 30)
                            nz = "I pol." & od.Year.ToString
                            id = 1 + ((od.Year / 10000))
                        Else
                            dot = New Date(od.Year, 12, 31)
                            nz = "II pol." & od.Year.ToString
                            id = 2 + ((od.Year / 10000))
                        End If
                    Case OkresyEnum.Rok
                        dot = New Date(od.Year, 12, 31)
                        nz = "Rok " & od.Year.ToString
                End Select

                ' The last period is cut at DataDo, which also ends the While loop.
                If dot > DataDo Then dot = DataDo
                With Okres
                    .Id = idx
                    .DataOd = od
                    .DataDo = dot
                    .Nazwa = nz
                    .OkresId = id
                End With
                OutputList.Add(Okres)
                idx = idx + 1
                od = dot.AddDays(1)

            End While
        End If

        ' A trailing summary gets OkresId 100000, so it would sort after all periods.
        If Podsumowanie = OkresyPodsumowanie.PodsumowanieNaKoncu Then
            Okres.DataOd = DataOd
            Okres.DataDo = DataDo
            Okres.Nazwa = "Razem okres"
            Okres.Id = idx
            Okres.OkresId = 100000
            OutputList.Add(Okres)
        End If

        Return OutputList
    End Function

    ''' <summary>
    ''' Commission for one result row: the profit (basis 1) or net value (basis 2) times the
    ''' percentage, rounded to 2 places. Profit 1234.56 at 5% gives 61.73. If net value is NULL or
    ''' below ProgObrotu the result is 0, so with the threshold 0 a row with negative net also gets
    ''' no commission.
    ''' </summary>
    Private Function WyliczProwizje(ByRef rw As DataRow, ByVal ProgObrotu As Decimal) As Decimal
        Dim ProwizjaWartosc As Decimal = 0
        'prowizja

        Select Case cmbM_Prowizja.WybraneId
            Case 1 ' od zysku 
                If IsDBNull(rw("dok_ZSK")) Then
                    ProwizjaWartosc = 0
                Else
                    ProwizjaWartosc = Math.Round((rw("dok_ZSK") * num_ProwPrc.Value) / 100, 2)
                End If
            Case 2 ' od netto
                If IsDBNull(rw("dok_WN")) Then
                    ProwizjaWartosc = 0
                Else
                    ProwizjaWartosc = Math.Round((rw("dok_WN") * num_ProwPrc.Value) / 100, 2)
                End If
            Case 3 ' od obrotu

        End Select
        If IsDBNull(rw("dok_WN")) OrElse rw("dok_WN") < ProgObrotu Then
            ProwizjaWartosc = 0
        End If


        Return ProwizjaWartosc

    End Function

    ''' <summary>
    ''' DataGridView limits the sum of FillWeight over all columns to 65535. With seven columns per
    ''' period, 100 periods at the default weight of 100 would reach 70000. At weight 10 they reach
    ''' 7000.
    ''' </summary>
    Private Sub dgv_coladd(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv.ColumnAdded
        e.Column.FillWeight = 10
    End Sub
    Private Sub dgv2_coladd(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv2.ColumnAdded
        e.Column.FillWeight = 10
    End Sub


    ''' <summary>
    ''' Main computation. It checks the filters, builds the period list and an empty one-row totals
    ''' table (razem) whose clone DTwynik holds the results, and lays out both grids. With "empty
    ''' rows" it pre-fills DTwynik from the dictionaries. Then for each period it builds and runs
    ''' one grouped query and merges its rows into DTwynik by dok_PlatnikId. It finishes with
    ''' totals, optional stock counts and UI state. Liczone marks the run and lets the abort button
    ''' stop it between periods.
    ''' </summary>
    Private Sub bt_wylicz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_wylicz.Click
        Dim okres As OkresyEnum
        Dim constrzest As OkresyStructure

        constrzest = Nothing
        Dim sqlRazem As String = ""
        Dim wystawil_warunek As String = ""
        Dim sqlSelect As String
        Dim sqlSelectPola As String
        Dim sql_Select_From As String
        Dim sql_Where As String
        Dim sql_GroupBy As String
        Dim sqlOrder As String
        Dim sPlatnikSQL As String
        Dim uzywaneKolumnySuma As String = ""
        Dim firmy_warunek As String = ""

        Dim bbDK As Date
        Dim bbdat As Date

        Dim pola_wl As List(Of PolaWlasne) = Nothing
        Dim zaz As Boolean
        Dim i As Integer
        Dim ildok_proz As Integer
        Dim whTmpDokIL As Integer
        Dim whTmpNetto As Decimal   'netto
        Dim whTmpIL As Decimal      'ilosci
        Dim whTmpKOSZT As Decimal   'koszt
        Dim whTmpZYSK As Decimal    'zyski
        Dim whTmpProwizja As Decimal

        Dim GridSP As New DataTable
        Dim GridSpRowSpr As DataRow
        Dim GridtmpRow As DataRow
        Dim firstRow As DataRow

        Dim czy_nowy_wiersz As Boolean
        Dim czy_jest_dok_razem As Boolean
        Dim czy_jest_dok_sp As Boolean
        Dim czy_jest_dok_zak As Boolean
        Dim czy_jest_dok_wz As Boolean
        Dim czy_jest_dok_pz As Boolean
        Dim czy_mamy_dok_przesun As Boolean
        Dim czyj_dzien As Boolean
        Dim czyj_BG As Boolean
        Dim czyj_MG As Boolean
        Dim opt_ZT As Boolean
        Dim opt_MPP As Boolean
        Dim czy_liczyc_kosztSprzedazy As Boolean
        Dim czy_nazwa_kh As Boolean
        Dim czy_nazwa_pelna_kh As Boolean

        Dim ostIndex As Integer
        Dim GridSpr As New DataTable
        Dim czyj_Platnosc_sprz As String = "dok_PlatnikId"

        Dim wartNetto_proz As Decimal
        Dim ilosc_proz As Decimal
        Dim koszt_proz As Decimal
        Dim zysk_proz As Decimal
        Dim prow_proz As Decimal

        Dim kolejka As Boolean = False
        Dim PominProwizjeObrot As Decimal

        Dim filtr_nazwy As String()
        Dim filtr_nazwa As String
        Dim wierszGrid As DataGridViewRow

        sqlSelect = ""
        sPlatnikSQL = ""

        If Liczone Then
            TipShowUni(bt_wylicz, ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            ' The range must not be reversed, and the check runs before anything is locked.
            If LOkres.DataOd > LOkres.DataDo Then
                TipShowUni(lk_Okres, ToolTip1, "Błędny zakres dat", True, 1.5D)
            Else

                ' Commission needs its base column: profit for basis 1, net value for basis 2.
                If ch_prowizja.Checked AndAlso cmbM_Prowizja.WybraneId = 1 AndAlso Not ch_zysk.Checked Then
                    TipShowUni(ch_zysk, ToolTip1, "Zaznacz liczenie Zysku", True, 1.5D)
                    Exit Sub
                ElseIf ch_prowizja.Checked AndAlso cmbM_Prowizja.WybraneId = 2 AndAlso Not ch_Netto.Checked Then
                    TipShowUni(ch_Netto, ToolTip1, "Zaznacz liczenie Wart. Netto", True, 1.5D)
                    Exit Sub
                ElseIf Demo Then
                    If SprawdzNip(Myconn.SqlConn, okNip, False, Nothing) = False Then
                        If LOkres.DataOd > DemoDataMax Or LOkres.DataDo > DemoDataMax Then
                            TipShowUni(bt_wylicz, ToolTip1, "Przekroczone ograniczenia dat wersji DEMO", True, 1.5D)
                            Exit Sub
                        End If
                    End If
                End If

                ' The turnover threshold is used only in the account-manager mode. Everywhere else
                ' it is 0, which still zeroes commission for rows with negative or NULL net value.
                If cmb_co_liczyc_ID = 7 AndAlso ch_PominProwizjeObrot.Checked Then
                    PominProwizjeObrot = num_PominProwizjeObrot.Value
                Else
                    PominProwizjeObrot = 0
                End If

                ' Cost is computed whenever cost, profit or margin is shown. The options to skip
                ' one-off lines and transport items apply only to profit and margin.
                czy_liczyc_kosztSprzedazy = False
                czyj_BG = False
                czyj_MG = False
                opt_MPP = False
                opt_ZT = False
                If ch_koszt.Checked OrElse ch_zysk.Checked OrElse ch_marza.Checked Then
                    czy_liczyc_kosztSprzedazy = True
                    If ch_zysk.Checked OrElse ch_marza.Checked Then
                        If ch_PominUslJedn.Checked Then
                            opt_MPP = True
                        End If
                        If ch_PominZyskTransport.Checked AndAlso ch_PominZyskTransport.Visible Then
                            opt_ZT = True
                        End If
                    End If
                End If

                ' Custom ranges are on. Period 0 then has no real dates, and its columns are
                ' accumulated from the other periods.
                czyj_dzien = LOkres.PrzedzialDat

                ' Colouring and empty rows make no sense for the document list, and empty rows
                ' none for the periods-only mode.
                If cmb_co_liczyc_ID = 5 Then
                    czyj_BG = False
                    czyj_MG = False
                Else
                    czyj_BG = ch_koloruj.Checked
                    czyj_MG = ch_PusteWiersze.Checked
                End If

                If cmb_co_liczyc_ID = 6 Then
                    czyj_MG = False
                End If

                ' Each picker must have some choice, "any" included. An empty choice would produce
                ' an invalid IN () clause.
                If OpcMag.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_mag, ToolTip1, "Wybierz magazyn", True, 1.5D)
                    Exit Sub
                End If

                If OpcKhGrupa.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_KhGrupa, ToolTip1, "Wybierz grupę", True, 1.5D)
                    Exit Sub
                End If

                If OpcTwGrupa.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_TwGrupa, ToolTip1, "Wybierz grupę", True, 1.5D)
                    Exit Sub
                End If
                If CzyJestModel Then
                    If OpcTwModel.ZaznaczoneID.Length = 0 Then
                        TipShowUni(lk_TwModel, ToolTip1, "Wybierz model", True, 1.5D)
                        Exit Sub
                    End If
                End If

                ' The firm condition is used only when specific firms are chosen and the firm link
                ' is enabled.
                If lk_Kontrahent.Enabled Then
                    If OpcFirma.ZaznaczoneID.Length = 0 Then
                        TipShowUni(lk_Kontrahent, ToolTip1, "Wybierz Firmy", True, 1.5D)
                        Exit Sub
                    Else
                        If Not OpcFirma.IsDowolneChecked Then
                            firmy_warunek = OpcFirma.ZaznaczoneIdSQLStr
                        End If
                    End If
                End If

                If OpcKhCecha.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_KhCecha, ToolTip1, "Wybierz cechę", True, 1.5D)
                    Exit Sub
                End If

                If OpcWojewodztwo.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_Wojewodztwo, ToolTip1, "Wybierz województwo", True, 1.5D)
                    Exit Sub
                End If

                If OpcTwCecha.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_TwCecha, ToolTip1, "Wybierz cechę", True, 1.5D)
                    Exit Sub
                End If

                If OpcTwRodzaj.ZaznaczoneID.Length = 0 Then
                    TipShowUni(lk_TwRodzaj, ToolTip1, "Wybierz rodzaj", True, 1.5D)
                    Exit Sub
                End If

                If lk_OpiekunKh.Visible Then
                    If OpcOpiekun.ZaznaczoneID.Length = 0 Then
                        TipShowUni(lk_OpiekunKh, ToolTip1, "Wybierz opiekuna", True, 1.5D)
                        Exit Sub
                    End If
                End If

                ' At least one measure must be ticked.
                If Not ch_Netto.Checked AndAlso Not ch_koszt.Checked AndAlso Not ch_ilosci.Checked AndAlso Not ch_zysk.Checked AndAlso Not ch_marza.Checked AndAlso Not ch_StanMag.Checked Then
                    TipShowUni(bt_wylicz, ToolTip1, "Nie ma co liczyć", True, 1.5D)
                    Exit Sub
                Else

                    czy_jest_dok_sp = False
                    czy_jest_dok_zak = False
                    czy_jest_dok_wz = False
                    czy_jest_dok_pz = False

                    czy_jest_dok_razem = False

                    ' Sorts the chosen documents into families by type (high 16 bits of the id).
                    ' Orders (types 15 and 16) form their own family.
                    For Each idTmp In OpcDokWybor.ZaznaczoneID

                        If GTTypDokumentu(idTmp) = 15 Or GTTypDokumentu(idTmp) = 16 Then
                            czy_jest_dok_razem = True
                        End If

                        If ListDokSp.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_sp = True
                        End If

                        If ListDokZak.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_zak = True
                        End If

                        If ListDokWz.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_wz = True
                        End If

                        If ListDokPz.Contains(GTTypDokumentu(idTmp)) Then
                            czy_jest_dok_pz = True
                        End If

                    Next

                    ' Stock documents carry no ob_Znak sign factor and use stock value as cost, so
                    ' the SQL below branches on this flag.
                    czy_mamy_dok_przesun = czy_jest_dok_pz Or czy_jest_dok_wz

                    If czy_jest_dok_sp Or czy_jest_dok_zak Or czy_jest_dok_pz Or czy_jest_dok_wz Then
                        If czy_jest_dok_razem Then
                            TipShowUni(lk_Dokumenty, "Nie mogą być jednocześnie wybrane dokumenty i zamówienia", True, 1.5D)
                            Exit Sub
                        End If
                    End If

                    ' Each True And 1 gives 1, so the sum counts the chosen families. Sales plus
                    ' purchases give 2, which is rejected.
                    If (czy_jest_dok_sp And 1) + (czy_jest_dok_zak And 1) + (czy_jest_dok_pz And 1) + (czy_jest_dok_wz And 1) > 1 Then
                        TipShowUni(lk_Dokumenty, "Nie mogą być jednocześnie wybrane różne rodzaje dokumentów: sprzedaży / dokumenty zakupu / przyjęcia magazynowego / wydania magazynowego", True, 1.5D)
                        Exit Sub
                    End If

                    ' Orders have no payment data, so payment-date periods and paid-only filters
                    ' are refused for them.
                    If czy_jest_dok_razem Then
                        If cmbM_Okres.WybraneId = 2 OrElse cmbM_ZyskDok.WybraneId > 1 OrElse cmbM_PlatnoscDok.WybraneId > 1 Then
                            blad("Nie można wybierać liczenia zestawień i uzależniać ich od daty płatności. Do zamówień nie ma daty płatności !!!", Nothing, Nothing, Nothing)
                            Exit Sub
                        End If
                    End If

                    If LOkres.PrzedzialDat AndAlso LOkres.PrzedzialDatLst.Count = 0 Then
                        TipShowUni(lk_Okres, "Brak podanych przedziałów dat", True, 1.5D)
                        Exit Sub
                    End If

                    If LOkres.PrzedzialDat AndAlso cmb_co_liczyc_ID = 5 Then
                        TipShowUni(lk_Okres, "Przedziałów dat nie jest obsługiwany z tym zestawieniem", True, 1.5D)
                        Exit Sub
                    End If

                    ' From here the form is locked. The normal end re-enables it through
                    ' TrwaLiczenie(True).
                    Liczone = True

                    bt_przerwij.Visible = True
                    lk_kopiuj.Visible = False

                    ' The photo option's state is kept and the box is cleared, which closes the
                    ' photo window during the run. It is restored at the end only for mode 1.
                    zaz = ch_Zdjecie.Checked
                    If ch_Zdjecie.Visible AndAlso ch_Zdjecie.Checked Then
                        ch_Zdjecie.Checked = False
                        Application.DoEvents()
                    End If

                    TrwaLiczenie(False)

                    Application.DoEvents()

                    ' Maps the sum-period ids to OkresyEnum. The numbers are the same, with -2 for
                    ' no split.
                    Select Case cmbM_sumowanie.WybraneId
                        Case -2
                            okres = OkresyEnum.Brak
                        Case 1
                            okres = OkresyEnum.Tydzien
                        Case 2
                            okres = OkresyEnum.Miesiac
                        Case 3
                            okres = OkresyEnum.Kwartal
                        Case 4
                            okres = OkresyEnum.PolRocze
                        Case 5
                            okres = OkresyEnum.Rok
                        Case 6
                            okres = OkresyEnum.Dzien
                        Case Else
                            okres = 0

                    End Select

                    ' The grids are unbound and both tables emptied of rows, columns and key
                    ' before the new layout is built.
                    dgv2.DataSource = Nothing
                    dgv2.Rows.Clear()
                    dgv2.Columns.Clear()
                    dgv.DataSource = Nothing
                    dgv.Rows.Clear()
                    dgv.Columns.Clear()
                    razem.Clear()
                    razem.Columns.Clear()
                    razem.Rows.Clear()
                    DTwynik.PrimaryKey = Nothing
                    DTwynik.Columns.Clear()
                    DTwynik.Rows.Clear()
                    ' Custom ranges: bbDK and bbdat collect the earliest start and latest end,
                    ' which serve as the stock-count dates. Period 0 is a summary with the dummy
                    ' date 1900-01-02 and is filled by accumulation in the loop below. Each range
                    ' then becomes its own period.
                    If LOkres.PrzedzialDat Then
                        okresy.Clear()
                        bbDK = New Date(2099, 12, 31)
                        bbdat = New Date(1900, 1, 2)

                        For Each dat In LOkres.PrzedzialDatLst
                            If dat.DataOd < bbDK Then bbDK = dat.DataOd
                            If dat.DataDo > bbdat Then bbdat = dat.DataDo
                        Next

                        constrzest.Id = 1
                        constrzest.DataOd = New Date(1900, 1, 2)
                        constrzest.DataDo = New Date(1900, 1, 2)
                        constrzest.Nazwa = "Razem przedziały"
                        constrzest.OkresId = -1
                        okresy.Add(constrzest)

                        For Each dat In LOkres.PrzedzialDatLst
                            constrzest.Id = okresy.Count + 1
                            constrzest.DataOd = dat.DataOd
                            constrzest.DataDo = dat.DataDo
                            constrzest.Nazwa = dt2str(dat.DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(dat.DataDo, Daty2StrEnum.Dt2StrPolska)
                            constrzest.OkresId = 1
                            okresy.Add(constrzest)
                        Next
                    Else
                        ' The document list uses one period spanning the whole range, with no
                        ' summary.
                        If cmb_co_liczyc_ID = 5 Then
                            constrzest.DataOd = LOkres.DataOd
                            constrzest.DataDo = LOkres.DataDo
                            constrzest.Id = 1
                            constrzest.OkresId = 1
                            constrzest.Nazwa = ""
                            okresy.Clear()
                            okresy.Add(constrzest)

                        Else
                            bbDK = LOkres.DataOd
                            bbdat = LOkres.DataDo

                            ' A normal range gets a leading summary (period 0) covering the whole
                            ' range, followed by its split.
                            okresy = PodajOkresy(LOkres.DataOd, LOkres.DataDo, okres, OkresyPodsumowanie.PodsumowanieNaPoczatku)
                            ' With year-over-year on, periods are sorted by OkresId, so January
                            ' 2023 (1.2023) sits next to January 2024 (1.2024). kolejka then
                            ' limits colouring to neighbours from the same bucket.
                            If okres = OkresyEnum.Miesiac OrElse okres = OkresyEnum.Kwartal OrElse okres = OkresyEnum.PolRocze OrElse okres = OkresyEnum.Rok Then
                                If ch_rok_rok.Visible AndAlso ch_rok_rok.Checked Then
                                    okresy.Sort(Function(x, y) x.OkresId.CompareTo(y.OkresId))
                                    kolejka = True

                                End If
                            End If
                        End If

                    End If

                    If okresy IsNot Nothing Then

                        uzywaneKolumnySuma = ""
                        ' Picks the column descriptors for the mode: items (1, 10), groups,
                        ' features, documents, periods, account managers, issuers, warehouses (9,
                        ' 11), producers, branches or regions.
                        Select Case cmb_co_liczyc_ID
                            Case 0
                                pola_wl = KhPola
                            Case 1, 10
                                pola_wl = TwPola
                            Case 2
                                pola_wl = GKhPola
                            Case 3
                                pola_wl = GTwPola
                            Case 4
                                pola_wl = CTwPola
                            Case 5
                                ' Document field 11 gets width 230 when KhPola field 11 is
                                ' chosen or field 17 is not. Field 21 gets width 230 when
                                ' field 17 is chosen. A negative TypPola hides the column (see
                                ' the width and visibility rules below).
                                czy_nazwa_kh = (JestWybranePole(11, KhPola) OrElse Not JestWybranePole(17, KhPola))
                                czy_nazwa_pelna_kh = JestWybranePole(17, KhPola)
                                For Each pwl In DokPola
                                    If pwl.IDPola = 11 Then
                                        pwl.TypPola = 230 * If(czy_nazwa_kh, 1, -1)
                                    End If
                                    If pwl.IDPola = 21 Then
                                        pwl.TypPola = 230 * If(czy_nazwa_pelna_kh, 1, -1)
                                    End If
                                Next

                                pola_wl = DokPola
                            Case 6
                                pola_wl = OkrPola
                            Case 7
                                pola_wl = OpkPola
                            Case 8
                                ' Purchases and receipts are grouped by the receiver name, all
                                ' other documents by the issuer name.
                                If czy_jest_dok_zak Or czy_jest_dok_pz Then
                                    pola_wl = OdebPola
                                Else
                                    pola_wl = WystPola
                                End If

                            Case 9, 11
                                pola_wl = MagPola
                            Case 12
                                pola_wl = ProdPola
                            Case 13
                                pola_wl = BKhPola
                            Case 14
                                pola_wl = RKhPola
                        End Select

                        ' Builds a one-row SELECT of typed empty values. It has id -100, one
                        ' column per used field, and seven money columns per period, so three
                        ' periods give netto0 to ildok2, 21 value columns. Running it yields
                        ' razem, whose schema DTwynik copies.
                        sqlRazem = "SELECT cast (-100 as int) as dok_PlatnikId"

                        For Each polwl In pola_wl

                            ' A field is used when visible or when its id is 10 to 19. The
                            ' standard columns in that range then always exist for the filter, the
                            ' sort and the "Razem" label, even when hidden.
                            If (polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20)) Then

                                ' The empty value is typed by the column alias, so dates, numbers
                                ' and amounts get NULL of the right SQL type and everything else
                                ' an empty string.
                                If polwl.PoleSQL.Contains("dok_Data") Then
                                    sqlRazem &= ", cast (NULL as DateTime) as " & polwl.PoleSQL
                                ElseIf polwl.PoleSQL.Contains("pwd_Data") Then
                                    sqlRazem &= ", cast (NULL as DateTime) as " & polwl.PoleSQL
                                ElseIf polwl.PoleSQL.Contains("pwd_Liczba") Then
                                    sqlRazem &= ", cast (NULL as int) as " & polwl.PoleSQL
                                ElseIf polwl.PoleSQL.Contains("pwd_Kwota") Then
                                    sqlRazem &= ", cast (NULL as money) as " & polwl.PoleSQL
                                Else
                                    sqlRazem &= ", cast ('' as varchar) as " & polwl.PoleSQL
                                End If

                            End If
                        Next

                        ' Opening and closing stock columns are added only for items (1) and item
                        ' groups (3) with quantities and stock ticked.
                        If ch_ilosci.Checked AndAlso ch_StanMag.Checked Then

                            If cmb_co_liczyc_ID = 1 OrElse cmb_co_liczyc_ID = 3 Then
                                sqlRazem &= ", 0 as RemStart, 0 as RemEnd"
                            End If
                        End If

                        For i = 0 To okresy.Count - 1

                            sqlRazem &= "," & NewLine(1) & "cast (0 as money) as netto" & i.ToString & ", cast (0 as money) as ilosc" & i.ToString & ", cast (0 as money) as koszt" & i.ToString & ", cast (0 as money) as zysk" & i.ToString & ", cast (0 as money) as marza" & i.ToString & ", cast (0 as money) as prowizja" & i.ToString & ", cast (0 as money) as ildok" & i.ToString

                        Next
                        If Not sql_Select(Myconn.SqlConn, True, razem, sqlRazem, "Błąd tworzenia podsumowania", Nothing, 25 * 60, Nothing) Then
                            TipShowUni(bt_wylicz, ToolTip1, "Błąd", True, 1.5D)
                            Exit Sub
                        End If

                        ' DTwynik gets razem's columns without its row and is keyed by
                        ' dok_PlatnikId, so each period's results can be merged with Rows.Find.
                        DTwynik = razem.Clone
                        dgv2.DataSource = razem
                        firstRow = razem.Rows(0)

                        column1 = DTwynik.Columns("dok_PlatnikId")
                        pmk1(0) = column1
                        DTwynik.PrimaryKey = pmk1

                        ' Binding fails when the column count gets too large for the grid. The
                        ' cleanup then unlocks the form and clears Liczone.
                        Try
                            dgv.DataSource = DTwynik
                        Catch ex As Exception
                            blad("Błąd generowania zestawienia. Wybrano zbyt dużo kolumn. Proszę zmniejszyć okres lub liczbę kolumn.", ex, Nothing, Nothing)
                            pg1.Value = 100
                            Refresh()
                            Application.DoEvents()
                            pg1.Visible = False
                            bt_przerwij.Visible = False
                            lk_kopiuj.Visible = False
                            TrwaLiczenie(True)
                            WyliczoneDane_ID = cmb_co_liczyc_ID
                            ch_Zdjecie.Visible = False
                            ch_Zdjecie.Checked = False
                            Application.DoEvents()
                            TipShowUni(bt_wylicz, ToolTip1, "Błąd", True, 1.5D)
                            Liczone = False
                            Exit Sub
                        End Try

                        dgv.Columns("dok_PlatnikId").Visible = False
                        dgv2.Columns("dok_PlatnikId").Visible = False

                        ' Sets header, alignment, width and visibility of the field columns in
                        ' both grids. A negative TypPola hides the column. Dates are centred,
                        ' numbers right-aligned and text left-aligned.
                        For Each pwl In pola_wl
                            If pwl.TypPola > 0 OrElse (pwl.IDPola >= 10 AndAlso pwl.IDPola < 20) Then
                                dgv.Columns(pwl.PoleSQL).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                ' A hidden column gets the least width (5; Mono throws below it,
                                ' .NET raises 1 to it). A visible one takes TypPola as its width.
                                dgv.Columns(pwl.PoleSQL).Width = If(pwl.TypPola >= 0, Math.Abs(pwl.TypPola), 5)
                                dgv.Columns(pwl.PoleSQL).Visible = pwl.TypPola >= 0
                                dgv.Columns(pwl.PoleSQL).HeaderText = pwl.NazwaPola
                                dgv2.Columns(pwl.PoleSQL).Width = If(pwl.TypPola >= 0, Math.Abs(pwl.TypPola), 5)
                                dgv2.Columns(pwl.PoleSQL).Visible = pwl.TypPola >= 0

                                If pwl.PoleSQL.Contains("pwd_Data") OrElse pwl.PoleSQL.Contains("dok_Data") Then
                                    dgv.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                    dgv2.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                ElseIf pwl.PoleSQL.Contains("pwd_Liczba") OrElse pwl.PoleSQL.Contains("pwd_Kwota") Then
                                    dgv.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                                    dgv2.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                                Else
                                    dgv.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                                    dgv2.Columns(pwl.PoleSQL).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                                End If
                            End If

                        Next

                        ' Item and counterparty modes sort by the first visible field among the
                        ' first four. If symbol is hidden but name shown, the sort is by
                        ' adr_Nazwa. The same column orders the empty-rows query.
                        Select Case cmb_co_liczyc_ID
                            Case 0, 1, 10
                                If pola_wl(0).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(0).PoleSQL
                                ElseIf pola_wl(1).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(1).PoleSQL
                                ElseIf pola_wl(2).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(2).PoleSQL
                                ElseIf pola_wl(3).TypPola > 0 Then
                                    uzywaneKolumnySuma = pola_wl(3).PoleSQL
                                End If
                                If Not String.IsNullOrEmpty(uzywaneKolumnySuma) Then
                                    dgv.Sort(dgv.Columns(uzywaneKolumnySuma), ComponentModel.ListSortDirection.Ascending)
                                End If

                            Case 2, 3, 4, 7, 8, 9, 11, 12, 13, 14
                                dgv.Sort(dgv.Columns("adr_Nazwa"), ComponentModel.ListSortDirection.Ascending)
                                uzywaneKolumnySuma = "adr_nazwa"
                        End Select

                        ' Searching from the last field backwards, the last visible text column of
                        ' the totals row gets the label "Razem: ".
                        For i = pola_wl.Count - 1 To 0 Step -1
                            If pola_wl(i).TypPola > 0 Then
                                If firstRow(pola_wl(i).PoleSQL).GetType Is GetType(String) Then
                                    firstRow(pola_wl(i).PoleSQL) = "Razem: "
                                    Exit For
                                End If
                            End If
                        Next

                        ' Stock modes hide period 0's value and quantity columns.
                        If cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11 Then

                            dgv.Columns("netto0").Visible = False
                            dgv.Columns("ilosc0").Visible = False
                            dgv2.Columns("netto0").Visible = False
                            dgv2.Columns("ilosc0").Visible = False
                        End If

                        ' Stock columns are headed with the earliest and latest dates, bbDK and
                        ' bbdat.
                        If (Not (cmb_co_liczyc_ID = 11 OrElse cmb_co_liczyc_ID = 10)) AndAlso ch_ilosci.Checked AndAlso ch_StanMag.Checked Then

                            If cmb_co_liczyc_ID = 1 OrElse cmb_co_liczyc_ID = 3 Then

                                dgv.Columns("RemStart").HeaderText = "Remanent:  " & dt2str(bbDK, Daty2StrEnum.Dt2StrPolska)
                                dgv.Columns("RemStart").Width = 100
                                dgv.Columns("RemStart").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("RemStart").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv.Columns("RemStart").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("RemStart").Width = 100
                                dgv2.Columns("RemStart").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv2.Columns("RemStart").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv.Columns("RemEnd").HeaderText = "Remanent: " & dt2str(bbdat, Daty2StrEnum.Dt2StrPolska)
                                dgv.Columns("RemEnd").Width = 100
                                dgv.Columns("RemEnd").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("RemEnd").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv.Columns("RemEnd").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("RemEnd").Width = 100
                                dgv2.Columns("RemEnd").DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv2.Columns("RemEnd").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                            End If

                        End If

                        For i = 0 To okresy.Count - 1
                            ' Document counts are shown only in modes where the stock box acts as
                            ' the "document count" option, and only when it is ticked.
                            If cmb_co_liczyc_ID = 0 OrElse cmb_co_liczyc_ID = 2 OrElse cmb_co_liczyc_ID = 7 OrElse cmb_co_liczyc_ID = 8 OrElse cmb_co_liczyc_ID = 9 OrElse cmb_co_liczyc_ID = 13 OrElse cmb_co_liczyc_ID = 14 Then
                                If ch_StanMag.Checked Then
                                    dgv.Columns("ildok" & i.ToString).HeaderText = "Ilość dok.: " & okresy(i).Nazwa
                                    dgv.Columns("ildok" & i.ToString).Width = 80
                                    dgv.Columns("ildok" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                    dgv.Columns("ildok" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0"
                                    dgv.Columns("ildok" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                    dgv2.Columns("ildok" & i.ToString).Width = 80
                                    dgv2.Columns("ildok" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0"
                                    dgv2.Columns("ildok" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                                Else
                                    dgv.Columns("ildok" & i.ToString).Visible = False
                                    dgv2.Columns("ildok" & i.ToString).Visible = False
                                End If
                            Else
                                dgv.Columns("ildok" & i.ToString).Visible = False
                                dgv2.Columns("ildok" & i.ToString).Visible = False
                            End If

                            If ch_Netto.Checked Then
                                ' When net value is the only measure, its header is just the
                                ' period name.
                                If Not ch_ilosci.Checked AndAlso Not ch_koszt.Checked AndAlso Not ch_zysk.Checked AndAlso Not ch_marza.Checked AndAlso cmb_co_liczyc_ID <> 5 AndAlso Not ch_StanMag.Checked Then
                                    dgv.Columns("netto" & i.ToString).HeaderText = okresy(i).Nazwa
                                Else
                                    dgv.Columns("netto" & i.ToString).HeaderText = "Netto: " & If(cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11, dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrPolska), okresy(i).Nazwa)
                                End If
                                dgv.Columns("netto" & i.ToString).Width = 100
                                dgv.Columns("netto" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("netto" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("netto" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("netto" & i.ToString).Width = 100
                                dgv2.Columns("netto" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("netto" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("netto" & i.ToString).Visible = False
                                dgv.Columns("netto" & i.ToString).Visible = False
                            End If

                            If ch_ilosci.Checked OrElse ((cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11) AndAlso ch_StanMag.Checked) Then

                                ' In mode 10 the quantity column holds stock at the period's end,
                                ' so its header carries that date.
                                dgv.Columns("ilosc" & i.ToString).HeaderText = If(cmb_co_liczyc_ID = 10, "Stan Mag: " & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrPolska), "Ilosć: " & okresy(i).Nazwa)
                                dgv.Columns("ilosc" & i.ToString).Width = 100
                                dgv.Columns("ilosc" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                                dgv.Columns("ilosc" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv.Columns("ilosc" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("ilosc" & i.ToString).Width = 100
                                dgv2.Columns("ilosc" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.000"
                                dgv2.Columns("ilosc" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                            Else
                                dgv2.Columns("ilosc" & i.ToString).Visible = False
                                dgv.Columns("ilosc" & i.ToString).Visible = False
                            End If

                            If ch_koszt.Checked Then

                                dgv.Columns("koszt" & i.ToString).HeaderText = "Koszt: " & okresy(i).Nazwa
                                dgv.Columns("koszt" & i.ToString).Width = 100
                                dgv.Columns("koszt" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("koszt" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("koszt" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("koszt" & i.ToString).Width = 100
                                dgv2.Columns("koszt" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("koszt" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                            Else
                                dgv2.Columns("koszt" & i.ToString).Visible = False
                                dgv.Columns("koszt" & i.ToString).Visible = False
                            End If

                            If ch_zysk.Checked Then
                                dgv.Columns("zysk" & i.ToString).HeaderText = "Zysk: " & okresy(i).Nazwa
                                dgv.Columns("zysk" & i.ToString).Width = 100
                                dgv.Columns("zysk" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("zysk" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("zysk" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("zysk" & i.ToString).Width = 100
                                dgv2.Columns("zysk" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("zysk" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("zysk" & i.ToString).Visible = False
                                dgv.Columns("zysk" & i.ToString).Visible = False
                            End If

                            If ch_marza.Checked Then
                                dgv.Columns("marza" & i.ToString).HeaderText = "Marza%: " & okresy(i).Nazwa
                                dgv.Columns("marza" & i.ToString).Width = 100
                                dgv.Columns("marza" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("marza" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("marza" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("marza" & i.ToString).Width = 100
                                dgv2.Columns("marza" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("marza" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("marza" & i.ToString).Visible = False
                                dgv.Columns("marza" & i.ToString).Visible = False
                            End If

                            If ch_prowizja.Checked Then
                                dgv.Columns("prowizja" & i.ToString).HeaderText = "Prowizja: " & okresy(i).Nazwa
                                dgv.Columns("prowizja" & i.ToString).Width = 100
                                dgv.Columns("prowizja" & i.ToString).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                dgv.Columns("prowizja" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv.Columns("prowizja" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                                dgv2.Columns("prowizja" & i.ToString).Width = 100
                                dgv2.Columns("prowizja" & i.ToString).DefaultCellStyle.Format = "###,###,###,##0.00"
                                dgv2.Columns("prowizja" & i.ToString).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Else
                                dgv2.Columns("prowizja" & i.ToString).Visible = False
                                dgv.Columns("prowizja" & i.ToString).Visible = False
                            End If
                        Next

                        ' Empty rows: before the period queries, DTwynik is filled with every
                        ' entity the filters allow, so entities without documents still appear
                        ' with empty period cells. The key and columns match those the period
                        ' queries produce, so Rows.Find later merges into these rows.
                        If czyj_MG Then

                            Select Case cmb_co_liczyc_ID
                                Case 0

                                    ' Counterparty rows use the same joins and filters as the
                                    ' period queries, but start from kh__kontrahent, and one-time
                                    ' counterparties (kh_jednorazowy=0) are left out.
                                    sqlSelect = "SELECT K.kh_id as dok_PlatnikId"
                                    For Each polwl In KhPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= ", " & polwl.SlownikSelect & " as " & polwl.PoleSQL
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)

                                    sqlSelect &= " FROM dbo.kh__kontrahent K LEFT JOIN dbo.adr__Ewid A ON (K.kh_id=A.adr_IdObiektu AND adr_TypAdresu=1) LEFT JOIN dbo.pw_Dane PW ON (PW.pwd_IdObiektu=K.kh_id AND PW.pwd_TypObiektu=-12) " & NewLine(1)
                                    If JestWybranePole(24, KhPola) Then
                                        sqlSelect &= "     LEFT JOIN (SELECT kh_id as khid, (SELECT DISTINCT STUFF ((SELECT ', '+ckh_Nazwa FROM (SELECT ckh_Nazwa FROM dbo.kh_CechaKh INNER JOIN sl_CechaKh ON ck_IdCecha=ckh_Id WHERE ck_IdKhnt=kh_Id) as B FOR XML PATH('')),1,1,'')) as kh_Cechy FROM dbo.kh__Kontrahent) KC ON KC.khid=K.kh_Id " & NewLine(1)
                                    End If

                                    sqlSelect &= " LEFT JOIN dbo.sl_GrupaKh GK ON GK.grk_id=K.kh_IdGrupa LEFT JOIN dbo.pd_Uzytkownik UO ON UO.uz_id=K.kh_IdOpiekun " & Environment.NewLine
                                    sqlSelect &= " LEFT JOIN dbo.sl_CrmBranza BR ON BR.bra_Id=K.kh_IdBranza LEFT JOIN dbo.sl_CrmRegion RG ON RG.reg_Id=K.kh_IdRegion WHERE kh_jednorazowy=0 " & Environment.NewLine

                                    If Not OpcKhGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (kh_IdGrupa, 0) IN (" & OpcKhGrupa.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    End If

                                    If Not OpcKhCecha.IsDowolneChecked Then
                                        If OpcKhCecha.IsBrakChecked Then
                                            sqlSelect &= " AND ( (kh_id NOT IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh)) OR (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) ) " & NewLine(1)
                                        Else
                                            sqlSelect &= " AND (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                        End If
                                    End If

                                    If Not cmbM_KhAkt.WybranaOpcjaDowolny Then
                                        sqlSelect &= " AND K.kh_Zablokowany=" & IIf(cmbM_KhAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                                    End If

                                    If OpcWojewodztwo.ZaznaczoneID.Length > 0 And Not OpcWojewodztwo.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (adr_IdWojewodztwo, 0) IN (" & OpcWojewodztwo.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If
                                    If Not OpcOpiekun.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (kh_IdOpiekun, 0) IN (" & OpcOpiekun.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If

                                    If cmb_miasto.SelectedIndex <> 0 Then
                                        sqlSelect &= " AND UPPER (ISNULL (adr_Miejscowosc,'')) LIKE " & str2sqlQuot(cmb_miasto.Text.Trim.ToUpper, False) & " " & NewLine(1)
                                    End If

                                    ' With no counterparty filter, a row with key -1 is added. It
                                    ' is the key ISNULL(K.kh_id,-1) gives to documents without a
                                    ' counterparty record, with "(Jednorazowy Kontrahent)" as its
                                    ' name.
                                    If OpcKhGrupa.IsDowolneChecked AndAlso OpcKhCecha.IsDowolneChecked AndAlso OpcOpiekun.IsDowolneChecked AndAlso OpcWojewodztwo.IsDowolneChecked Then
                                        sqlSelect &= "UNION SELECT -1 as dok_PlatnikId"

                                        For Each polwl In KhPola
                                            If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                                If polwl.IDPola = 11 Then
                                                    sqlSelect &= ", CAST ('(Jednorazowy Kontrahent)' as varchar) as adr_Nazwa"
                                                ElseIf polwl.IDPola = 17 Then
                                                    sqlSelect &= ", CAST ('(Jednorazowy Kontrahent)' as varchar) as adr_NazwaPelna"
                                                Else
                                                    sqlSelect &= ", CAST ('' as varchar) as " & polwl.PoleSQL
                                                End If
                                            End If
                                        Next

                                    End If

                                    If Not String.IsNullOrEmpty(uzywaneKolumnySuma) Then
                                        sqlSelect &= " ORDER BY " & uzywaneKolumnySuma
                                    End If

                                Case 1, 10

                                    sqlSelect = "SELECT tw_id as dok_PlatnikId"

                                    For Each polwl In TwPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            ' The name uses tw_nazwa directly, because the
                                            ' position table P that the field's own expression
                                            ' refers to is not joined here.
                                            If StrComp(polwl.PoleSQL, "adr_Nazwa") = 0 Then
                                                sqlSelect &= ", ISNULL (T.tw_nazwa,'') as " & polwl.PoleSQL
                                            Else
                                                sqlSelect &= ", " & polwl.SlownikSelect & " as " & polwl.PoleSQL
                                            End If
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)
                                    sqlSelect &= " FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane PW ON (PW.pwd_IdObiektu=T.tw_id AND PW.pwd_TypObiektu=-14) LEFT JOIN dbo.sl_GrupaTw GT ON GT.grt_id=T.tw_IdGrupa "

                                    If JestWybranePole(23, TwPola) Then
                                        sqlSelect &= "     LEFT JOIN (SELECT tw_id as twid, (SELECT DISTINCT STUFF ((SELECT ', '+ctw_Nazwa FROM (SELECT ctw_Nazwa FROM dbo.tw_CechaTw INNER JOIN dbo.sl_CechaTw ON cht_IdCecha=ctw_Id WHERE cht_IdTowar=tw_Id) as B FOR XML PATH('')),1,1,'')) as tw_Cechy FROM dbo.tw__Towar) TC ON TC.twid=T.tw_id " & NewLine(1)
                                    End If

                                    If CzyJestModel Then
                                        sqlSelect &= " LEFT JOIN dbo.sl_ModelTowar MT ON MT.mtw_IdTowar=T.tw_id LEFT JOIN dbo.sl_ModelTw MD ON MD.mdt_Id=MT.mtw_IdModel "
                                    End If

                                    sqlSelect &= " LEFT JOIN dbo.adr__Ewid PR ON (PR.adr_IdObiektu=T.tw_IdProducenta AND PR.adr_TypAdresu=1) "

                                    sqlSelect &= " WHERE 1=1 " & Environment.NewLine

                                    If Not OpcTwGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (T.tw_IdGrupa, 0) IN (" & OpcTwGrupa.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If

                                    If Not OpcTwCecha.IsDowolneChecked Then
                                        If OpcTwCecha.IsBrakChecked Then
                                            sqlSelect &= " AND ((T.tw_id NOT IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw)) OR (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & ")))) " & NewLine(1)
                                        Else
                                            sqlSelect &= " AND (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                        End If

                                    End If

                                    If Not OpcTwRodzaj.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (T.tw_Rodzaj, 2) IN (" & OpcTwRodzaj.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                                    End If

                                    If Not cmbM_TwAkt.WybranaOpcjaDowolny Then
                                        sqlSelect &= " AND T.tw_Zablokowany=" & IIf(cmbM_TwAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                                    End If

                                    If CzyJestModel Then
                                        If Not OpcTwModel.IsDowolneChecked Then
                                            sqlSelect &= " And T.tw_id IN (SELECT mtw_IdTowar FROM dbo.sl_ModelTowar WHERE mtw_IdModel IN (" & OpcTwModel.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
                                        End If
                                    End If

                                    ' With no item group, feature or model filter, a placeholder
                                    ' row with key -1 named "(Jednorazowy Towar)" is added.
                                    If OpcTwGrupa.IsDowolneChecked AndAlso OpcTwCecha.IsDowolneChecked Then
                                        If (CzyJestModel AndAlso OpcTwModel.IsDowolneChecked) OrElse (Not CzyJestModel) Then
                                            sqlSelect &= "UNION Select -1 As dok_PlatnikId"
                                            For Each polwl In TwPola
                                                If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                                    If polwl.IDPola = 11 Then
                                                        sqlSelect &= ", CAST ('(Jednorazowy Towar)' as varchar) as adr_Nazwa"
                                                    Else
                                                        sqlSelect &= ", CAST ('' as varchar) as " & polwl.PoleSQL
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    If Not String.IsNullOrEmpty(uzywaneKolumnySuma) Then
                                        sqlSelect &= " ORDER BY " & uzywaneKolumnySuma
                                    End If

                                Case 2

                                    ' Dictionary modes add a "(brak)" row with key 0 when no
                                    ' specific entries are chosen. It matches the ISNULL(..., 0)
                                    ' key the period queries give to documents lacking that
                                    ' attribute.
                                    sqlSelect = "SELECT grk_Id as dok_PlatnikId,  grk_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_GrupaKh WHERE 1=1 " & NewLine(1)
                                    If Not OpcKhGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (grk_Id, 0) IN (" & OpcKhGrupa.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId,  CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If
                                Case 3

                                    sqlSelect = "SELECT grt_Id as dok_PlatnikId, grt_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_GrupaTw  WHERE 1=1 " & Environment.NewLine
                                    If Not OpcTwGrupa.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (grt_id, 0) IN (" & OpcTwGrupa.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If
                                Case 4
                                    sqlSelect = "SELECT ctw_Id as dok_PlatnikId, ctw_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_CechaTw  WHERE 1=1 " & Environment.NewLine
                                    If Not OpcTwCecha.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (ctw_Id, 0) IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else
                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 7

                                    sqlSelect = "SELECT uz_id as dok_PlatnikId, LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.pd_uzytkownik UO WHERE 1=1 " & Environment.NewLine
                                    If Not OpcOpiekun.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (uz_id, 0) IN (" & OpcOpiekun.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 8

                                    ' Issuer rows are keyed by CHECKSUM of the user's "first last"
                                    ' name. The period query keys documents by CHECKSUM of the
                                    ' stored issuer text, so rows merge only when both texts are
                                    ' identical.
                                    sqlSelect = "SELECT CHECKSUM (LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'')))) as dok_PlatnikId, LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.pd_uzytkownik UO WHERE 1=1 " & Environment.NewLine
                                    If Not OpcWystawil.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (uz_id, 0) IN (" & OpcWystawil.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 9
                                    sqlSelect = "SELECT mag_Id as dok_PlatnikId, LTRIM(RTRIM (mag_symbol+' - '+mag_nazwa)) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_Magazyn WHERE 1=1 " & Environment.NewLine
                                    If Not OpcMag.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (mag_id, 0) IN (" & OpcMag.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    Else

                                        sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"
                                    End If

                                Case 11
                                    sqlSelect = "SELECT mag_Id as dok_PlatnikId, LTRIM(RTRIM (mag_symbol+' - '+mag_nazwa)) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_Magazyn WHERE 1=1 " & Environment.NewLine
                                    If Not OpcMag.IsDowolneChecked Then
                                        sqlSelect &= " AND ISNULL (mag_id, 0) IN (" & OpcMag.ZaznaczoneIdSQLStr & ") " & Environment.NewLine
                                    End If

                                Case 12
                                    ' Producers are listed only if some item (of the chosen kinds)
                                    ' points to them, plus a "(brak)" row with key 0.
                                    sqlSelect = "SELECT adr_IdObiektu as dok_PlatnikId, adr_Nazwa, adr_Symbol, LTRIM (RTRIM (adr_adres+' '+adr_Miejscowosc)) as adr_adres, CAST ('' as varchar) as adr_Opis FROM dbo.adr__Ewid WHERE adr_TypAdresu=1 AND adr_IdObiektu IN (SELECT ISNULL (tw_IdProducenta,-1) FROM dbo.tw__Towar" & If(OpcTwRodzaj.IsDowolneChecked, "", " WHERE tw_Rodzaj IN (" & OpcTwRodzaj.ZaznaczoneIdSQLStr & ")") & ") " & Environment.NewLine
                                    sqlSelect &= "UNION SELECT 0 as dok_PlatnikId, CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('(brak)' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"

                                Case 13
                                    sqlSelect = "SELECT bra_Id as dok_PlatnikId,  bra_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_CrmBranza WHERE 1=1 " & NewLine(1)
                                    sqlSelect &= "UNION SELECT 0 as dok_PlatnikId,  CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"

                                Case 14
                                    sqlSelect = "SELECT reg_Id as dok_PlatnikId,  reg_Nazwa as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis  FROM dbo.sl_CrmRegion WHERE 1=1 " & NewLine(1)
                                    sqlSelect &= "UNION SELECT 0 as dok_PlatnikId,  CAST ('(brak)' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis ORDER BY adr_Nazwa"

                            End Select

                            ' Each dictionary row becomes a DTwynik row with only key and field
                            ' columns set. The period columns stay NULL until a query fills them.
                            If Not String.IsNullOrEmpty(sqlSelect) AndAlso sql_Select(Myconn.SqlConn, True, GridSpr, sqlSelect, "Błąd odczytania listy wierszy", Nothing, 25 * 60, Nothing) Then
                                For Each GridSpRowSpr In GridSpr.Rows
                                    GridtmpRow = DTwynik.NewRow
                                    GridtmpRow("dok_PlatnikId") = GridSpRowSpr("dok_PlatnikId")
                                    For Each polwl In pola_wl
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            GridtmpRow(polwl.PoleSQL) = GridSpRowSpr(polwl.PoleSQL)
                                        End If
                                    Next

                                    DTwynik.Rows.Add(GridtmpRow)
                                Next
                            End If
                        End If

                        ' Option 1 groups by the payer from the view, any other option by the
                        ' document's recipient. The same expression joins K and A and filters
                        ' firms.
                        czyj_Platnosc_sprz = IIf(cmbM_firma.WybraneId = 1, "V.dok_PlatnikId", "D.dok_OdbiorcaId")

                        ' Divisor for the progress bar, kept at least 1 so a single period does
                        ' not divide by zero.
                        ostIndex = (okresy.Count - 1)
                        If ostIndex = 0 Then ostIndex = 1

                        pg1.Visible = True
                        pg1.Value = 0
                        Refresh()
                        Application.DoEvents()

                        ' One query per period. The wh* variables add up that period's totals for
                        ' the razem row.
                        For i = 0 To okresy.Count - 1

                            whTmpNetto = 0
                            whTmpIL = 0
                            whTmpKOSZT = 0
                            whTmpZYSK = 0
                            whTmpProwizja = 0

                            whTmpDokIL = 0

                            ' Each mode's SELECT head gives the key as dok_PlatnikId plus the
                            ' field columns, ending with a comma so the measure sums can follow.
                            ' sPlatnikSQL keeps the key expression for the document-count
                            ' subquery.
                            Select Case cmb_co_liczyc_ID
                                Case 0
                                    sPlatnikSQL = "ISNULL (K.kh_id,-1)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, "
                                    For Each polwl In KhPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= polwl.SlownikSelect & " as " & polwl.PoleSQL & ", "
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)

                                Case 1, 10
                                    ' Lines without an item get the negative position id as their
                                    ' key, so each one-off line stays a separate row.
                                    sqlSelect = "SELECT ISNULL (V.ob_TowId,-1*V.ob_Id) as dok_PlatnikId, "
                                    For Each polwl In TwPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= polwl.SlownikSelect & " as " & polwl.PoleSQL & ", "
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)
                                Case 2
                                    sPlatnikSQL = "ISNULL (GK.grk_Id,0)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, ISNULL (GK.grk_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 3
                                    sqlSelect = "SELECT ISNULL (GT.grt_Id,0) as dok_PlatnikId, ISNULL (GT.grt_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 4
                                    sqlSelect = "SELECT ISNULL (CT.ctw_Id,0) as dok_PlatnikId, ISNULL (CT.ctw_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 5
                                    sqlSelect = "SELECT ISNULL (V.dok_id,-1) as dok_PlatnikId, "
                                    For Each polwl In DokPola
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sqlSelect &= polwl.SlownikSelect & " as " & polwl.PoleSQL & ", "
                                        End If
                                    Next

                                    sqlSelect &= NewLine(1)

                                Case 6
                                    sqlSelect = "SELECT CAST (1 as int) As dok_PlatnikId, CAST ('Razem' as varchar) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 7
                                    sPlatnikSQL = "ISNULL (K.kh_IdOpiekun,0)"

                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'(brak)'))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                                Case 8
                                    sPlatnikSQL = "ISNULL (CHECKSUM(D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & "),0)"

                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, LTRIM (RTRIM (ISNULL (D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & ",'(brak)'))) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 9, 11
                                    sPlatnikSQL = "ISNULL (V.dok_MagId,0)"

                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, LTRIM(RTRIM(MG.mag_symbol+' - '+MG.mag_Nazwa)) as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 12
                                    sqlSelect = "SELECT ISNULL (PR.adr_IdObiektu,0) As dok_PlatnikId, ISNULL (PR.adr_Nazwa,'(brak)') as adr_Nazwa, ISNULL (PR.adr_Symbol,'(brak)') as adr_Symbol, LTRIM (RTRIM (PR.adr_adres+' '+PR.adr_Miejscowosc)) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 13
                                    sPlatnikSQL = "ISNULL (BR.bra_Id,0)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, ISNULL (BR.bra_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine
                                Case 14
                                    sPlatnikSQL = "ISNULL (RG.reg_Id,0)"
                                    sqlSelect = "SELECT " & sPlatnikSQL & "as dok_PlatnikId, ISNULL (RG.reg_Nazwa,'(brak)') as adr_Nazwa, CAST ('' as varchar) as adr_Symbol, CAST ('' as varchar) as adr_adres, CAST ('' as varchar) as adr_Opis, " & Environment.NewLine

                            End Select

                            ' With a currency chosen, each line is divided by the rate and the
                            ' unit count, then rounded. 1000.00 at rate 4.30 per 1 unit gives
                            ' 232.56. Without a currency amounts stay in the base currency.
                            If cmbM_waluta.WybraneId > 0 Then
                                sqlSelect &= "       SUM (ROUND (V.ob_WartNetto" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & "/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2)) as dok_WN, " & Environment.NewLine
                            Else
                                sqlSelect &= "       SUM (V.ob_WartNetto" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & ") as dok_WN, " & Environment.NewLine
                            End If

                            ' Quantities use the stock quantity. Non-stock documents multiply by
                            ' ob_Znak, so lines with a negative sign reduce the totals.
                            sqlSelect &= vbTab & "   SUM (V.ob_IloscMag" & If(czy_mamy_dok_przesun, "", "* V.ob_Znak") & ") as dok_IL, " & Environment.NewLine

                            ' Cost for stock documents is the stock value. For other documents it
                            ' is dbo.fnZestSub_KosztSpr per line. Kinds 2, 4 and, for non-stock
                            ' documents, 16 of the item-kind list (mask 6 or 22) count as zero
                            ' cost.
                            If czy_liczyc_kosztSprzedazy Then
                                If czy_mamy_dok_przesun Then
                                    sqlSelect &= vbTab & "   SUM(CASE WHEN (V.ob_TowRodzaj&6)>0 THEN 0 ELSE V.ob_WartMag END) as dok_KST, " & Environment.NewLine
                                Else
                                    sqlSelect &= vbTab & "   SUM(" & If(cmbM_waluta.WybraneId > 0, "ROUND ( (", "") & "(CASE WHEN (V.ob_TowRodzaj&22)>0 THEN 0 ELSE dbo.fnZestSub_KosztSpr(CAST ('2050/12/31' as DATE), V.ob_Id) END) * V.ob_Znak" & If(cmbM_waluta.WybraneId > 0, ")/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2) ", "") & ") as dok_KST, " & Environment.NewLine
                                End If
                            Else
                                sqlSelect &= " CAST (0 as money) as dok_KST, " & NewLine(1)
                            End If

                            ' Commission is not computed in SQL. WyliczProwizje fills it per row
                            ' from dok_ZSK or dok_WN.
                            sqlSelect &= "CAST (0 as money) as dok_PROW, " & NewLine(1)

                            ' Profit is net minus cost per line, with cost evaluated for the
                            ' period's end date. Kind 16 counts as zero profit, and kinds 2 and 4
                            ' have their full net counted as profit. With paid-only rules or the
                            ' skip options, lines failing the CASE condition add 0.
                            If ch_zysk.Checked OrElse ch_marza.Checked Then
                                If cmbM_ZyskDok.WybraneId > 1 OrElse opt_MPP OrElse opt_ZT Then
                                    sqlSelect &= vbTab & "   SUM(CASE WHEN "
                                    ' Option 2 counts settled or zero-value documents. Option 3
                                    ' also requires the last payment (or the issue date of a
                                    ' zero-value document) to fall within the term plus
                                    ' num_ZyskPlatnoscDni days.
                                    Select Case cmbM_ZyskDok.WybraneId
                                        Case 2
                                            sqlSelect &= "(VR.nzf_IdDokumentAuto IS NOT NULL OR D.dok_KwWartosc=0) "
                                        Case 3
                                            sqlSelect &= "((VR.nzf_IdDokumentAuto IS NOT NULL OR D.dok_KwWartosc=0) AND (CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END) <= DATEADD (DD," & num_ZyskPlatnoscDni.Value.ToString & ",ISNULL (VR.nzf_TerminPlatnosci,D.dok_PlatTermin))) "

                                    End Select

                                    ' Skipping one-off lines keeps only lines with an item.
                                    If opt_MPP Then sqlSelect &= If(cmbM_ZyskDok.WybraneId > 1, " AND ", "") & "(V.ob_TowId IS NOT NULL) "

                                    ' Skipping transport keeps only lines whose item lacks the
                                    ' feature konf.VInt1, which is joined as CTR below.
                                    If opt_ZT Then sqlSelect &= If(cmbM_ZyskDok.WybraneId > 1 OrElse ch_PominUslJedn.Checked, " AND ", "") & "(CTR.cht_IdTowar IS NULL)"

                                    sqlSelect &= "THEN (" & If(cmbM_waluta.WybraneId > 0, "ROUND ( ((", "") & "CASE WHEN (V.ob_TowRodzaj&16)>0 THEN 0 ELSE (V.ob_WartNetto-CASE WHEN (V.ob_TowRodzaj&6)>0 THEN 0 ELSE dbo.fnZestSub_KosztSpr(" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQL) & ", V.ob_Id) END)" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & " END) " & If(cmbM_waluta.WybraneId > 0, ")/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2)) ", "") & "ELSE 0 END) as dok_ZSK "
                                Else
                                    sqlSelect &= "SUM (" & If(cmbM_waluta.WybraneId > 0, "ROUND ( (", "") & "CASE WHEN (V.ob_TowRodzaj&16)>0 THEN 0 ELSE (V.ob_WartNetto-CASE WHEN (V.ob_TowRodzaj&6)>0 THEN 0 ELSE dbo.fnZestSub_KosztSpr(" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQL) & ", V.ob_Id) END)" & If(czy_mamy_dok_przesun, "", "*V.ob_Znak") & " END" & If(cmbM_waluta.WybraneId > 0, ")/ISNULL (D.dok_WalutaKurs,1)/ISNULL (D.dok_WalutaLiczbaJednostek,1),2) ", "") & ") as dok_ZSK"
                                End If
                            Else
                                sqlSelect &= " CAST (0 as money) as dok_ZSK"
                            End If

                            ' The SELECT part is kept separately because sqlSelect is rebuilt
                            ' below into the final statement.
                            sqlSelectPola = sqlSelect

                            ' Stock modes read a derived table built from stock movements instead
                            ' of document views. It gives, for each movement up to the period end,
                            ' the quantity still left and its value at the latest price on or
                            ' before that date. The totals become the stock state at the period
                            ' end.
                            If cmb_co_liczyc_ID = 10 Or cmb_co_liczyc_ID = 11 Then

                                sql_Select_From = "FROM (SELECT A.mr_TowId as ob_TowId, CAST (1 as INT) as ob_Znak, (A.mr_ilosc-isnull(R.mr_ilosc,0)) as ob_IloscMag,  ISNULL (PZ.ob_dokHanId, PZ.ob_dokMagId) as dok_id, CAST (0 as int) as dok_status, " & NewLine(1)
                                sql_Select_From &= "   T.tw_Rodzaj as ob_TowRodzaj, (dbo.fnInsMul( (A.mr_ilosc-isnull(R.mr_ilosc,0)), W.mw_cena, 2 )) as ob_WartNetto, A.mr_magid as dok_Magid, ISNULL (DH.dok_PlatnikId, DM.dok_PlatnikId) as dok_PlatnikId, PZ.ob_id " & NewLine(1)

                                sql_Select_From &= "FROM " & vbTab & "dok_magruch A  INNER JOIN dok_magwart W on A.mr_SeriaId = W.mw_SeriaId INNER JOIN dbo.tw__Towar T ON T.tw_id=A.mr_TowId " & NewLine(1)
                                ' R sums, per source movement, the quantities taken from it by
                                ' later movements up to the period end. The remainder is
                                ' A.mr_ilosc minus that sum.
                                sql_Select_From &= vbTab & vbTab & "LEFT JOIN (SELECT isnull( sum( C.mr_ilosc ), 0 ) mr_ilosc, C.mr_doId FROM dok_magruch C WHERE C.mr_data<=" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQLCast) & " GROUP BY C.mr_doId) R ON R.mr_DoId = A.mr_id " & NewLine(1)

                                sql_Select_From &= vbTab & vbTab & "LEFT JOIN dbo.dok_pozycja PZ ON a.mr_Pozid=ob_id LEFT JOIN dbo.dok__dokument DH ON ISNULL (ob_dokHanId,-1)=DH.dok_id LEFT JOIN dbo.dok__dokument DM ON ob_dokMagId=DM.dok_id " & NewLine(1)

                                sql_Select_From &= "       LEFT JOIN dbo.sl_Magazyn Mg ON Mg.mag_id=A.mr_magid " & NewLine(1)

                                ' The price row for a batch is the newest one dated on or before
                                ' the period end. Ties are broken by the highest position id.
                                sql_Select_From &= "WHERE W.mw_pozid in (SELECT TOP 1 T.mw_pozid  FROM dok_magwart T  WHERE T.mw_SeriaId = W.mw_seriaid and T.mw_data<=" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQLCast) & " ORDER BY mw_data DESC, mw_pozid DESC) " & NewLine(1)
                                sql_Select_From &= "             and  A.mr_magid IS NOT NULL and A.mr_data<=" & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQLCast) & " and  A.mr_ilosc > isnull(R.mr_ilosc,0)) As V" & NewLine(1)

                            ElseIf czy_jest_dok_razem Then
                                ' Orders have no dedicated view, so documents are joined to their
                                ' positions directly.
                                sql_Select_From = "FROM (SELECT * FROM dbo.dok__dokument D2 INNER JOIN dbo.dok_Pozycja P2 On D2.dok_Id=P2.ob_DokHanId) As V"

                            ElseIf czy_jest_dok_zak Then
                                ' Each document family has its own view. The checks before the
                                ' loop allow only one family, so the first matching branch is the
                                ' only possible one.
                                sql_Select_From = "FROM dbo.vwZstZakWgKhnt V"

                            ElseIf czy_jest_dok_sp Then
                                sql_Select_From = "FROM dbo.vwZstSprzWgKhnt V"

                            ElseIf czy_jest_dok_pz Then
                                sql_Select_From = "FROM dbo.vwZstPrzWgKhnt V"

                            ElseIf czy_jest_dok_wz Then
                                sql_Select_From = "FROM dbo.vwZstWydWgKhnt V"
                            Else
                                blad("Nie znany typ dokumentu nie wiadomo co zrobić.", Nothing, Nothing, Nothing)
                                Exit Sub

                            End If

                            sql_Select_From &= " INNER JOIN dbo.dok__dokument D ON V.dok_id=D.dok_id INNER JOIN dbo.dok_Pozycja P On P.ob_id=V.ob_id " & NewLine(1)
                            ' The settlement view is joined only when a paid-only rule,
                            ' payment-date periods or the document list needs it.
                            If cmbM_PlatnoscDok.WybraneId > 1 OrElse cmbM_ZyskDok.WybraneId > 1 OrElse cmbM_Okres.WybraneId = 2 OrElse cmb_co_liczyc_ID = 5 Then
                                sql_Select_From &= "LEFT JOIN dbo.vwFinanseRozRozliczone VR On (VR.nzf_IdDokumentAuto=D.dok_Id And VR.nzf_Zrodlo=3 And VR.nzf_Podtyp=1) " & NewLine(1)
                            End If

                            sql_Select_From &= "     LEFT JOIN dbo.sl_waluta W On D.dok_Waluta=W.wl_Symbol " & NewLine(1)
                            sql_Select_From &= "     LEFT JOIN dbo.tw__Towar T On V.ob_TowId = T.tw_Id " & NewLine(1)
                            If opt_ZT Then
                                sql_Select_From &= "     LEFT JOIN (Select cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha=" & konf.VInt1.ToString & ") CTR On V.ob_TowId=CTR.cht_IdTowar " & NewLine(1)
                            End If

                            sql_Select_From &= "     LEFT JOIN dbo.sl_GrupaTw GT On T.tw_IdGrupa=GT.grt_Id " & NewLine(1)

                            ' Counterparty, group, branch, region and main address are all joined
                            ' on the payer or recipient chosen by czyj_Platnosc_sprz.
                            sql_Select_From &= "     LEFT JOIN dbo.kh__kontrahent K On " & czyj_Platnosc_sprz & "=K.kh_id" & NewLine(1)
                            sql_Select_From &= "     LEFT JOIN dbo.sl_GrupaKh GK On K.kh_IdGrupa=GK.grk_Id " & NewLine(1)
                            sql_Select_From &= "     LEFT JOIN dbo.sl_CrmBranza BR ON BR.bra_Id=K.kh_IdBranza LEFT JOIN dbo.sl_CrmRegion RG ON RG.reg_Id=K.kh_IdRegion " & Environment.NewLine

                            sql_Select_From &= "     LEFT JOIN dbo.adr__Ewid A On (" & czyj_Platnosc_sprz & "=A.adr_IdObiektu And A.adr_TypAdresu=1) " & NewLine(1)

                            Select Case cmb_co_liczyc_ID
                                Case 0
                                    sql_Select_From &= "     LEFT JOIN dbo.pw_Dane PW On (PW.pwd_IdObiektu=K.kh_id And PW.pwd_TypObiektu=-12) " & NewLine(1)

                                    If JestWybranePole(25, KhPola) Then

                                        sql_Select_From &= "     LEFT JOIN dbo.pd_Uzytkownik UO On UO.uz_id=K.kh_IdOpiekun " & NewLine(1)

                                    End If

                                    If JestWybranePole(24, KhPola) Then
                                        sql_Select_From &= "     LEFT JOIN (Select kh_id As khid, (Select DISTINCT STUFF ((Select ', '+ckh_Nazwa FROM (SELECT ckh_Nazwa FROM dbo.kh_CechaKh INNER JOIN sl_CechaKh ON ck_IdCecha=ckh_Id WHERE ck_IdKhnt=kh_Id) as B FOR XML PATH('')),1,1,'')) as kh_Cechy FROM dbo.kh__Kontrahent) KC ON KC.khid=K.kh_Id " & NewLine(1)
                                    End If

                                Case 1, 10
                                    sql_Select_From &= "     LEFT JOIN dbo.pw_Dane PW ON (PW.pwd_IdObiektu=T.tw_id AND PW.pwd_TypObiektu=-14) " & NewLine(1)
                                    sql_Select_From &= "     LEFT JOIN dbo.adr__Ewid PR ON (PR.adr_IdObiektu=T.tw_IdProducenta AND PR.adr_TypAdresu=1) " & NewLine(1)

                                    If CzyJestModel AndAlso JestWybranePole(24, TwPola) Then
                                        sql_Select_From &= "     LEFT JOIN dbo.sl_ModelTowar MT ON MT.mtw_IdTowar=T.tw_id LEFT JOIN dbo.sl_ModelTw MD ON MD.mdt_Id=MT.mtw_IdModel " & NewLine(1)
                                    End If

                                    If JestWybranePole(23, TwPola) Then
                                        sql_Select_From &= "     LEFT JOIN (SELECT tw_id as twid, (SELECT DISTINCT STUFF ((SELECT ', '+ctw_Nazwa FROM (SELECT ctw_Nazwa FROM dbo.tw_CechaTw INNER JOIN dbo.sl_CechaTw ON cht_IdCecha=ctw_Id WHERE cht_IdTowar=tw_Id) as B FOR XML PATH('')),1,1,'')) as tw_Cechy FROM dbo.tw__Towar) TC ON TC.twid=T.tw_id " & NewLine(1)
                                    End If

                                Case 4

                                    ' An item with several features joins once per feature, so its
                                    ' amounts count under each feature.
                                    sql_Select_From &= "     LEFT JOIN dbo.tw_CechaTw TC ON T.tw_id=TC.cht_IdTowar LEFT JOIN dbo.sl_CechaTw CT ON CT.ctw_Id=TC.cht_IdCecha " & NewLine(1)

                                Case 5
                                    sql_Select_From &= "     LEFT JOIN dbo.sl_Kategoria KT ON KT.kat_Id=V.dok_KatId " & NewLine(1)
                                    If JestWybranePole(20, DokPola) Then
                                        sql_Select_From &= "     LEFT JOIN dbo.pd_Uzytkownik UO ON UO.uz_id=K.kh_IdOpiekun " & NewLine(1)
                                    End If

                                Case 7
                                    sql_Select_From &= "     LEFT JOIN dbo.pd_Uzytkownik UO ON UO.uz_id=K.kh_IdOpiekun " & NewLine(1)

                                Case 9, 11
                                    sql_Select_From &= "     LEFT JOIN dbo.sl_Magazyn MG ON MG.mag_id=V.dok_MagId " & NewLine(1)

                                Case 12

                                    sql_Select_From &= "     LEFT JOIN dbo.adr__Ewid PR ON (PR.adr_IdObiektu=T.tw_IdProducenta AND PR.adr_TypAdresu=1) " & NewLine(1)

                            End Select

                            ' Every period query starts from the same WHERE clause, which leaves
                            ' out documents with status 2.
                            sql_Where = "WHERE V.dok_Status<>2 " & NewLine(1)

                            If Not OpcMag.IsDowolneChecked Then
                                sql_Where &= "AND V.dok_MagId IN (" & OpcMag.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcTwRodzaj.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (T.tw_Rodzaj, 2) IN (" & OpcTwRodzaj.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If firmy_warunek.Length > 0 Then
                                ' Unknown payer or recipient counts as 0 for the firm filter.
                                sql_Where &= "AND ISNULL (" & czyj_Platnosc_sprz & ",0) IN (" & firmy_warunek & ") " & NewLine(1)
                            End If

                            If cmbM_PlatnoscDok.WybraneId = 2 OrElse cmbM_PlatnoscDok.WybraneId = 3 Then
                                sql_Where &= "AND (VR.nzf_IdDokumentAuto IS NOT NULL OR D.dok_KwWartosc=0) " & NewLine(1)
                            End If
                            If cmbM_PlatnoscDok.WybraneId = 3 Then
                                sql_Where &= "AND (CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END) <= DATEADD (DD," & num_PominPlatnoscDni.Value.ToString & ",ISNULL (VR.nzf_TerminPlatnosci,D.dok_PlatTermin)) " & NewLine(1)
                            End If

                            If cmbM_waluta.WybraneId > 0 Then
                                sql_Where &= " AND ISNULL(W.wl_id, 0) = " & cmbM_waluta.WybraneId.ToString & " " & NewLine(1)
                            End If

                            If Not (cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11) Then

                                ' Both sides of this comparison come from the same encoding, so
                                ' the chosen picker ids can be matched directly.
                                sql_Where &= " AND dbo.fnMAKE_DOKPARAM_EXT(V.dok_Typ, V.dok_Podtyp, ISNULL (D.dok_DefiniowalnyId,0)) IN (" & OpcDokWybor.ZaznaczoneIdSQLStr & ") " & NewLine(1)

                            End If

                            If Not OpcKhGrupa.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (K.kh_IdGrupa, 0) IN (" & OpcKhGrupa.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcKategoria.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (D.dok_KatId, 0) IN (" & OpcKategoria.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcKhCecha.IsDowolneChecked Then
                                If OpcKhCecha.IsBrakChecked Then
                                    sql_Where &= " AND ( (kh_id NOT IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh)) OR (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) ) " & NewLine(1)
                                Else
                                    sql_Where &= " AND (kh_id IN (SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & OpcKhCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                End If
                            End If

                            If OpcWojewodztwo.ZaznaczoneID.Length > 0 And Not OpcWojewodztwo.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (A.adr_IdWojewodztwo, 0) IN (" & OpcWojewodztwo.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcTwGrupa.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (T.tw_IdGrupa, 0) IN (" & OpcTwGrupa.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If Not OpcTwCecha.IsDowolneChecked Then
                                If OpcTwCecha.IsBrakChecked Then
                                    sql_Where &= " AND ((T.tw_id NOT IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw)) OR (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & ")))) " & NewLine(1)
                                Else
                                    sql_Where &= " AND (T.tw_id IN (SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & OpcTwCecha.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
                                End If
                            End If

                            If CzyJestModel Then
                                If Not OpcTwModel.IsDowolneChecked Then
                                    sql_Where &= " AND T.tw_id IN (SELECT mtw_IdTowar FROM dbo.sl_ModelTowar WHERE mtw_IdModel IN (" & OpcTwModel.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
                                End If
                            End If

                            If Not OpcOpiekun.IsDowolneChecked Then
                                sql_Where &= " AND ISNULL (K.kh_IdOpiekun, 0) IN (" & OpcOpiekun.ZaznaczoneIdSQLStr & ") " & NewLine(1)
                            End If

                            If cmb_co_liczyc_ID <> 10 AndAlso cmb_co_liczyc_ID <> 11 Then
                                ' The date column depends on the period basis: issue date (1),
                                ' completion date (3), or payment date (2), which uses the issue
                                ' date for zero-value documents without a settlement. Stock modes
                                ' skip it, because their derived table is already cut at the
                                ' period end.
                                sql_Where &= "      AND (" & If(cmbM_Okres.WybraneId = 1 OrElse cmbM_Okres.WybraneId = 3, If(cmbM_Okres.WybraneId = 1, "V.dok_DataWyst", "V.dok_DataZakonczenia"), "(CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END)") & " BETWEEN " & dt2str(okresy(i).DataOd, Daty2StrEnum.Dt2StrSQL) & " AND " & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrSQL) & ") " & NewLine(1)
                            End If

                            If cmb_miasto.SelectedIndex <> 0 Then
                                sql_Where &= " AND UPPER (ISNULL (A.adr_Miejscowosc,'')) LIKE " & str2sqlQuot(cmb_miasto.Text.Trim.ToUpper, False) & " " & NewLine(1)
                            End If

                            If Not cmbM_KhAkt.WybranaOpcjaDowolny Then
                                sql_Where &= " AND K.kh_Zablokowany=" & IIf(cmbM_KhAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                            End If

                            If Not cmbM_TwAkt.WybranaOpcjaDowolny Then
                                sql_Where &= " AND T.tw_Zablokowany=" & IIf(cmbM_TwAkt.WybraneId = 1, "0", "1") & " " & NewLine(1)
                            End If

                            ' Issuer or receiver filtering compares upper-cased names from the
                            ' picker with the text stored on the document, since documents hold a
                            ' name rather than a user id.
                            If Not OpcWystawil.IsDowolneChecked Then
                                wystawil_warunek = ""
                                filtr_nazwy = OpcWystawil.ZaznaczoneNazwy

                                For Each filtr_nazwa In filtr_nazwy
                                    wystawil_warunek &= If(wystawil_warunek.Length > 0, ",", "") & str2sqlQuot(filtr_nazwa.ToUpper, False)
                                Next

                                If wystawil_warunek.Length > 0 Then sql_Where &= " AND UPPER (ISNULL (D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & ",'')) IN ( " & wystawil_warunek & ") " & Environment.NewLine
                            End If

                            ' Keeps lines whose kind has any of the bits 1 to 16 set.
                            sql_Where &= "      AND V.ob_TowRodzaj & 31 > 0 " & NewLine(1)

                            ' Groups by the same key expression the SELECT uses for dok_PlatnikId.
                            Select Case cmb_co_liczyc_ID

                                Case 0
                                    sql_GroupBy = "GROUP BY ISNULL (K.kh_id,-1)"

                                Case 1, 10
                                    sql_GroupBy = "GROUP BY ISNULL (V.ob_TowId,-1*V.ob_Id)"

                                Case 2
                                    sql_GroupBy = "GROUP BY ISNULL (GK.grk_Id,0)"

                                Case 3
                                    sql_GroupBy = "GROUP BY ISNULL (GT.grt_Id,0)"

                                Case 4
                                    sql_GroupBy = "GROUP BY ISNULL (CT.ctw_Id,0)"

                                Case 5
                                    sql_GroupBy = "GROUP BY ISNULL (V.dok_id,-1)"

                                Case 7
                                    sql_GroupBy = "GROUP BY ISNULL (K.kh_IdOpiekun,0)"
                                Case 8
                                    sql_GroupBy = "GROUP BY ISNULL (CHECKSUM(D." & If(czy_jest_dok_zak OrElse czy_jest_dok_pz, "dok_Odebral", "dok_Wystawil") & "),0)"
                                Case 9
                                    sql_GroupBy = "GROUP BY ISNULL (V.dok_MagId,0)"

                                Case 11
                                    sql_GroupBy = "GROUP BY ISNULL (V.dok_MagId,0), MG.mag_symbol, MG.mag_nazwa"

                                Case 12
                                    sql_GroupBy = "GROUP BY ISNULL (PR.adr_IdObiektu,0), PR.adr_Nazwa, PR.adr_Symbol, PR.adr_Adres, PR.adr_Miejscowosc"

                                Case 13
                                    sql_GroupBy = "GROUP BY ISNULL (BR.bra_Id,0)"

                                Case 14
                                    sql_GroupBy = "GROUP BY ISNULL (RG.reg_Id,0)"

                                Case Else
                                    sql_GroupBy = ""

                            End Select

                            ' Every field expression in the SELECT must also be in GROUP BY, so
                            ' the used fields are appended. The periods-only mode selects only
                            ' constants, and mode 11 already groups by its warehouse columns.
                            If cmb_co_liczyc_ID <> 6 AndAlso cmb_co_liczyc_ID <> 11 Then

                                For Each polwl In pola_wl
                                    If Not String.IsNullOrEmpty(polwl.SlownikSelect) Then
                                        If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                            sql_GroupBy &= ", " & polwl.SlownikSelect

                                        End If
                                    End If
                                Next

                                sql_GroupBy &= NewLine(1)

                            End If

                            If cmb_co_liczyc_ID = 5 Then
                                sqlOrder = "ORDER BY V.dok_DataWyst, D.dok_MagId, D.dok_Typ, D.dok_Nr"
                            Else
                                sqlOrder = ""
                            End If

                            ' Aborting before the query leaves the remaining periods empty.
                            If Not Liczone Then
                                Exit For
                            End If

                            If cmb_co_liczyc_ID = 0 OrElse cmb_co_liczyc_ID = 2 OrElse cmb_co_liczyc_ID = 7 OrElse cmb_co_liczyc_ID = 8 OrElse cmb_co_liczyc_ID = 9 OrElse cmb_co_liczyc_ID = 13 OrElse cmb_co_liczyc_ID = 14 Then
                                If ch_StanMag.Checked Then

                                    ' For the document count, the grouped query becomes MN and is
                                    ' left-joined to DKI. DKI groups by key and document id, then
                                    ' counts rows per key, so each document counts once even with
                                    ' many lines.
                                    sqlSelect = "SELECT *, dok_DOKIL FROM (" & NewLine(1) & sqlSelectPola & " " & NewLine(1) & sql_Select_From & sql_Where & sql_GroupBy & ") as MN" & NewLine(1) & NewLine(1)
                                    sqlSelect &= "LEFT JOIN (SELECT dok_PlatnikId2, count (*) as dok_DOKIL FROM (" & NewLine(1)

                                    sqlSelect &= "SELECT " & sPlatnikSQL & "as dok_PlatnikId2, V.dok_Id " & NewLine(1)
                                    sqlSelect &= sql_Select_From & sql_Where

                                    sqlSelect &= "GROUP BY " & sPlatnikSQL & ",V.dok_Id" & NewLine(1)
                                    sqlSelect &= ") as TMP1 GROUP BY dok_PlatnikId2) as DKI ON DKI.dok_PlatnikId2=MN.dok_PlatnikId"
                                Else
                                    sqlSelect = sqlSelectPola & ", CAST (0 as int) as dok_DOKIL " & NewLine(1) & sql_Select_From & sql_Where & sql_GroupBy & sqlOrder
                                End If
                            Else
                                sqlSelect = sqlSelectPola & ", CAST (0 as int) as dok_DOKIL " & NewLine(1) & sql_Select_From & sql_Where & sql_GroupBy & sqlOrder
                            End If

                            ' When a period query fails, the else branch clears Liczone and leaves
                            ' the loop, so the final tip reads "Błąd".
                            If sql_Select(Myconn.SqlConn, True, GridSP, sqlSelect, "Błąd odczytania danych dla okresu: " & dt2str(okresy(i).DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(okresy(i).DataDo, Daty2StrEnum.Dt2StrPolska), Nothing, 25 * 60, Nothing) Then

                                Application.DoEvents()

                                If Not Liczone Then
                                    Exit For
                                End If

                                For Each GridSpRowSpr In GridSP.Rows

                                    czy_nowy_wiersz = False
                                    ' Rows.Find on the primary key merges this period's result
                                    ' into an existing row. That row may come from an earlier
                                    ' period or from the empty-rows pre-fill, so each key has one
                                    ' row.
                                    GridtmpRow = DTwynik.Rows.Find(GridSpRowSpr("dok_PlatnikId"))

                                    If GridtmpRow Is Nothing Then
                                        czy_nowy_wiersz = True
                                        GridtmpRow = DTwynik.NewRow

                                        GridtmpRow("dok_PlatnikId") = GridSpRowSpr("dok_PlatnikId")

                                        For Each polwl In pola_wl
                                            If polwl.TypPola > 0 OrElse (polwl.IDPola >= 10 AndAlso polwl.IDPola < 20) Then
                                                GridtmpRow(polwl.PoleSQL) = GridSpRowSpr(polwl.PoleSQL)
                                            End If
                                        Next
                                    End If

                                    ' NULL sums, for example cost when nothing is costed, count as
                                    ' 0 in both the row and the period total.
                                    If IsDBNull(GridSpRowSpr("dok_WN")) Then
                                        wartNetto_proz = 0
                                    Else
                                        wartNetto_proz = GridSpRowSpr("dok_WN")
                                    End If

                                    GridtmpRow("netto" & i.ToString) = wartNetto_proz
                                    whTmpNetto = whTmpNetto + wartNetto_proz

                                    If IsDBNull(GridSpRowSpr("dok_IL")) Then
                                        ilosc_proz = 0
                                    Else
                                        ilosc_proz = GridSpRowSpr("dok_IL")
                                    End If

                                    GridtmpRow("ilosc" & i.ToString) = ilosc_proz
                                    whTmpIL = whTmpIL + ilosc_proz

                                    If IsDBNull(GridSpRowSpr("dok_KST")) Then
                                        koszt_proz = 0
                                    Else
                                        koszt_proz = GridSpRowSpr("dok_KST")
                                    End If

                                    GridtmpRow("koszt" & i.ToString) = koszt_proz
                                    whTmpKOSZT = whTmpKOSZT + koszt_proz

                                    If IsDBNull(GridSpRowSpr("dok_ZSK")) Then
                                        zysk_proz = 0
                                    Else
                                        zysk_proz = GridSpRowSpr("dok_ZSK")
                                    End If

                                    GridtmpRow("zysk" & i.ToString) = zysk_proz
                                    whTmpZYSK = whTmpZYSK + zysk_proz

                                    prow_proz = WyliczProwizje(GridSpRowSpr, PominProwizjeObrot)

                                    GridtmpRow("prowizja" & i.ToString) = prow_proz
                                    whTmpProwizja = whTmpProwizja + prow_proz

                                    If IsDBNull(GridSpRowSpr("dok_DOKIL")) Then
                                        ildok_proz = 0
                                    Else
                                        ildok_proz = GridSpRowSpr("dok_DOKIL")
                                    End If
                                    GridtmpRow("ildok" & i.ToString) = ildok_proz
                                    whTmpDokIL = whTmpDokIL + ildok_proz
                                    ' Margin per row is profit / net × 100, so profit 250 on net
                                    ' 1000 gives 25.00. With zero net the cell stays empty.
                                    If wartNetto_proz <> 0 Then
                                        GridtmpRow("marza" & i.ToString) = Math.Round(zysk_proz / wartNetto_proz * 100, 2)
                                    End If

                                    ' With custom ranges, period 0 has no real dates, so each
                                    ' later period's values are added into the row's period-0
                                    ' columns. Its margin is recomputed from net and cost each
                                    ' time.
                                    If czyj_dzien AndAlso i > 0 Then

                                        If IsDBNull(GridtmpRow("netto0")) Then GridtmpRow("netto0") = 0
                                        If IsDBNull(GridtmpRow("ilosc0")) Then GridtmpRow("ilosc0") = 0
                                        If IsDBNull(GridtmpRow("koszt0")) Then GridtmpRow("koszt0") = 0
                                        If IsDBNull(GridtmpRow("zysk0")) Then GridtmpRow("zysk0") = 0
                                        If IsDBNull(GridtmpRow("marza0")) Then GridtmpRow("marza0") = 0
                                        If IsDBNull(GridtmpRow("prowizja0")) Then GridtmpRow("prowizja0") = 0
                                        If IsDBNull(GridtmpRow("ildok0")) Then GridtmpRow("ildok0") = 0

                                        GridtmpRow("netto0") += wartNetto_proz
                                        GridtmpRow("ilosc0") += ilosc_proz
                                        GridtmpRow("koszt0") += koszt_proz
                                        ' The period-0 profit is accumulated as net minus cost,
                                        ' not from the profit column.
                                        GridtmpRow("zysk0") += wartNetto_proz - koszt_proz
                                        GridtmpRow("prowizja0") += prow_proz

                                        If GridtmpRow("netto0") <> 0 Then
                                            GridtmpRow("marza0") = Math.Round((GridtmpRow("netto0") - GridtmpRow("koszt0")) / GridtmpRow("netto0") * 100, 2)
                                        End If

                                        GridtmpRow("ildok0") += ildok_proz

                                    End If

                                    ' New rows are added only after all their columns are set.
                                    If czy_nowy_wiersz Then

                                        DTwynik.Rows.Add(GridtmpRow)

                                    End If

                                Next

                                ' Colouring compares period i with i-1 and starts at i = 2,
                                ' skipping the summary period 0 and its first neighbour. In
                                ' year-over-year order it colours only when both periods share the
                                ' same Int(OkresId), for example January 2024 against January
                                ' 2023.
                                If czyj_BG AndAlso i > 1 Then
                                    If Not kolejka OrElse (kolejka AndAlso Int(okresy(i).OkresId) = Int(okresy(i - 1).OkresId)) Then

                                        For Each wierszGrid In dgv.Rows
                                            KolorujGrid(wierszGrid, i)
                                        Next
                                    End If
                                End If

                                ' With four periods ostIndex is 3, so period 2 sets the bar to
                                ' Int(2/3×95) = 63. The last 5% is left for the closing steps.
                                pg1.Value = Int(i / ostIndex * 95)
                                Refresh()
                                Application.DoEvents()

                                If Not Liczone Then
                                    Exit For
                                End If

                                ' The period totals go into the razem row, and with custom ranges
                                ' they are also added to its period-0 columns.
                                firstRow("netto" & i.ToString) = whTmpNetto
                                firstRow("ilosc" & i.ToString) = whTmpIL
                                firstRow("koszt" & i.ToString) = whTmpKOSZT
                                firstRow("zysk" & i.ToString) = whTmpZYSK
                                firstRow("prowizja" & i.ToString) = whTmpProwizja
                                firstRow("ildok" & i.ToString) = whTmpDokIL
                                ' The totals' margin is computed from net minus cost.
                                If whTmpNetto <> 0 Then
                                    firstRow("marza" & i.ToString) = Math.Round((whTmpNetto - whTmpKOSZT) / whTmpNetto * 100, 2)
                                End If
                                If czyj_dzien AndAlso i > 0 Then
                                    If IsDBNull(firstRow("netto0")) Then firstRow("netto0") = 0
                                    If IsDBNull(firstRow("ilosc0")) Then firstRow("ilosc0") = 0
                                    If IsDBNull(firstRow("koszt0")) Then firstRow("koszt0") = 0
                                    If IsDBNull(firstRow("zysk0")) Then firstRow("zysk0") = 0
                                    If IsDBNull(firstRow("prowizja0")) Then firstRow("prowizja0") = 0
                                    If IsDBNull(firstRow("ildok0")) Then firstRow("ildok0") = 0
                                    firstRow("netto0") += whTmpNetto
                                    firstRow("ilosc0") += whTmpIL
                                    firstRow("koszt0") += whTmpKOSZT
                                    firstRow("zysk0") += whTmpZYSK
                                    firstRow("prowizja0") += whTmpProwizja
                                    firstRow("ildok0") += whTmpDokIL
                                End If

                                If czyj_BG AndAlso i > 1 Then
                                    If Not kolejka OrElse (kolejka AndAlso Int(okresy(i).OkresId) = Int(okresy(i - 1).OkresId)) Then
                                        KolorujGrid(dgv2.Rows(0), i)
                                    End If
                                End If

                            Else
                                Liczone = False
                                Exit For
                            End If
                        Next
                        ' The margin for period 0 of the totals row is recomputed once at the end
                        ' from its net and cost.
                        If firstRow("netto0") <> 0 Then
                            firstRow("marza0") = Math.Round((firstRow("netto0") - firstRow("koszt0")) / firstRow("netto0") * 100, 2)
                        End If
                        pg1.Value = 95
                        Refresh()
                        Application.DoEvents()

                        ' The first visible text field of the totals row shows the row count. If
                        ' it already holds the "Razem" label, both are kept: "Wierszy: N / Razem:
                        ' ".
                        For i = 0 To pola_wl.Count - 1
                            If pola_wl(i).TypPola > 0 Then
                                If firstRow(pola_wl(i).PoleSQL).GetType Is GetType(String) Then
                                    If firstRow(pola_wl(i).PoleSQL).ToString.Contains("Razem") Then
                                        firstRow(pola_wl(i).PoleSQL) = "Wierszy: " & DTwynik.Rows.Count.ToString & " / Razem: "
                                    Else
                                        firstRow(pola_wl(i).PoleSQL) = "Wierszy: " & DTwynik.Rows.Count.ToString

                                    End If

                                    Exit For
                                End If

                            End If
                        Next

                        ' Opening and closing stock, for items or item groups, is read once for
                        ' the whole range at bbDK and bbdat, with the same remaining-quantity
                        ' logic as the stock modes.
                        If Not (cmb_co_liczyc_ID = 11 OrElse cmb_co_liczyc_ID = 10) AndAlso ch_ilosci.Checked AndAlso ch_StanMag.Checked Then

                            If cmb_co_liczyc_ID = 1 OrElse cmb_co_liczyc_ID = 3 Then

                                Select Case cmb_co_liczyc_ID
                                    Case 1
                                        ' Items give one row per item. Item groups sum per group
                                        ' id, with 0 for no group, matching the keys of mode 3.
                                        sqlSelect = "SELECT tw_id as dok_PlatnikId, ISNULL (ilstart,0) as ilstart, ISNULL (ilend,0) as ilend FROM dbo.tw__Towar T " & NewLine(1)
                                    Case 3
                                        sqlSelect = "SELECT ISNULL (T.tw_IdGrupa,0) as dok_PlatnikId, SUM (ISNULL (ilstart,0)) as ilstart, SUM (ISNULL (ilend,0)) as ilend FROM dbo.tw__Towar T " & NewLine(1)
                                End Select
                                ' RemS is the stock per item on the start date, limited to the
                                ' chosen warehouses or any warehouse.
                                sqlSelect &= "LEFT JOIN (SELECT A.mr_TowId, SUM (A.mr_ilosc-isnull(R.mr_ilosc,0))  as ilstart " & NewLine(1)
                                sqlSelect &= "FROM dok_magruch A INNER JOIN dok_magwart W on A.mr_SeriaId = W.mw_SeriaId" & NewLine(1)
                                sqlSelect &= "LEFT JOIN (SELECT ISNULL( SUM( C.mr_ilosc ), 0 ) mr_ilosc, C.mr_doId from dok_magruch C where C.mr_data<=" & dt2str(bbDK, Daty2StrEnum.Dt2StrSQL) & " group by C.mr_doId) R on R.mr_DoId = A.mr_id" & NewLine(1)

                                sqlSelect &= "WHERE " & vbTab & "W.mw_pozid in (SELECT TOP 1 T.mw_pozid  FROM dok_magwart T  WHERE T.mw_SeriaId = W.mw_seriaid and T.mw_data<=" & dt2str(bbDK, Daty2StrEnum.Dt2StrSQL) & "  ORDER BY mw_data DESC, mw_pozid DESC)" & NewLine(1)
                                sqlSelect &= vbTab & vbTab & "   and  " & IIf(OpcMag.IsDowolneChecked, "ISNULL (A.mr_magid,-1)>-1", "A.mr_magid in (" & OpcMag.ZaznaczoneIdSQLStr & ")") & " and A.mr_data<=" & dt2str(bbDK, Daty2StrEnum.Dt2StrSQL) & " and  A.mr_ilosc > isnull(R.mr_ilosc,0)" & NewLine(1)
                                sqlSelect &= "GROUP BY mr_TowId) as RemS ON RemS.mr_TowId=T.tw_Id" & NewLine(1)

                                ' RemK is the same calculation on the end date.
                                sqlSelect &= "LEFT JOIN (SELECT A.mr_TowId, SUM (A.mr_ilosc-isnull(R.mr_ilosc,0))  as ilend " & NewLine(1)
                                sqlSelect &= "FROM dok_magruch A INNER JOIN dok_magwart W on A.mr_SeriaId = W.mw_SeriaId" & NewLine(1)
                                sqlSelect &= "LEFT JOIN (SELECT ISNULL( SUM( C.mr_ilosc ), 0 ) mr_ilosc, C.mr_doId from dok_magruch C where C.mr_data<=" & dt2str(bbdat, Daty2StrEnum.Dt2StrSQL) & " group by C.mr_doId) R on R.mr_DoId = A.mr_id" & NewLine(1)

                                sqlSelect &= "WHERE " & vbTab & "W.mw_pozid in (SELECT TOP 1 T.mw_pozid  FROM dok_magwart T  WHERE T.mw_SeriaId = W.mw_seriaid and T.mw_data<=" & dt2str(bbdat, Daty2StrEnum.Dt2StrSQL) & "  ORDER BY mw_data DESC, mw_pozid DESC)" & NewLine(1)
                                sqlSelect &= vbTab & vbTab & "   and  " & IIf(OpcMag.IsDowolneChecked, "ISNULL (A.mr_magid,-1)>-1", "A.mr_magid in (" & OpcMag.ZaznaczoneIdSQLStr & ")") & " and A.mr_data<=" & dt2str(bbdat, Daty2StrEnum.Dt2StrSQL) & " and  A.mr_ilosc > isnull(R.mr_ilosc,0)" & NewLine(1)
                                sqlSelect &= "GROUP BY mr_TowId) as RemK ON RemK.mr_TowId=T.tw_Id" & IIf(cmb_co_liczyc_ID = 1, "", " GROUP BY ISNULL (T.tw_IdGrupa,0)") & NewLine(1)

                                If Liczone AndAlso sql_Select(Myconn.SqlConn, True, GridSP, sqlSelect, "Błąd odczytania remanentu: " & dt2str(bbDK, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(bbdat, Daty2StrEnum.Dt2StrPolska), Nothing, 25 * 60, Nothing) Then
                                    pg1.Value = 98
                                    Refresh()
                                    Application.DoEvents()
                                    If Liczone Then
                                        whTmpNetto = 0
                                        whTmpIL = 0
                                        ' Keys not present in DTwynik are skipped. whTmpNetto and
                                        ' whTmpIL are reused here as the opening and closing
                                        ' totals.
                                        For Each GridSpRowSpr In GridSP.Rows

                                            GridtmpRow = DTwynik.Rows.Find(GridSpRowSpr("dok_PlatnikId"))

                                            If Not GridtmpRow Is Nothing Then
                                                GridtmpRow("RemStart") = GridSpRowSpr("ilstart")
                                                whTmpNetto += GridSpRowSpr("ilstart")
                                                GridtmpRow("RemEnd") = GridSpRowSpr("ilend")
                                                whTmpIL += GridSpRowSpr("ilend")
                                            End If
                                        Next

                                        firstRow("RemStart") = whTmpNetto
                                        firstRow("RemEnd") = whTmpIL

                                    End If
                                End If

                            End If
                        End If

                        pg1.Value = 100
                        Refresh()
                        Application.DoEvents()
                        pg1.Visible = False

                        bt_przerwij.Visible = False
                        lk_kopiuj.Visible = True

                        TrwaLiczenie(True)

                        ' Records which mode the shown data belongs to. The photo option is
                        ' offered again only for items.
                        WyliczoneDane_ID = cmb_co_liczyc_ID
                        If WyliczoneDane_ID = 1 Then
                            ch_Zdjecie.Visible = True
                            ch_Zdjecie.Checked = zaz
                        Else
                            ch_Zdjecie.Visible = False
                            ch_Zdjecie.Checked = False

                        End If
                        Application.DoEvents()
                        TipShowUni(bt_wylicz, ToolTip1, IIf(Liczone, "Gotowe", "Błąd"), True, 1.5D)
                        If Liczone Then
                            dgv.Focus()
                        End If
                        ' Liczone is cleared last, because the tip above reads it to show "Gotowe"
                        ' or "Błąd".
                        Liczone = False

                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Counterparty search helper for F8 mode 2. Its events PoF2 and PoWstepnymWybraniuKhEnter are
    ''' handled below.
    ''' </summary>
    Public WithEvents iKh As GT_KhInstynkt

#Region "Kolorowanie"

    ''' <summary>
    ''' Colours period i of one row against period i-1: pink when the value fell, green when it
    ''' rose, blue when equal and both cells hold values. A current cell that is NULL while the
    ''' previous one is non-zero is set to 0, so the change shows as a number.
    ''' </summary>
    Private Sub KolorujGrid(dv As DataGridViewRow, i As Integer)
        Dim j As Integer = i - 1
        Dim netto1 As Decimal
        Dim netto2 As Decimal
        Dim ilosc1 As Decimal
        Dim ilosc2 As Decimal
        Dim koszt1 As Decimal
        Dim koszt2 As Decimal
        Dim zysk1 As Decimal
        Dim zysk2 As Decimal
        Dim marz1 As Decimal
        Dim marz2 As Decimal
        Dim prow1 As Decimal
        Dim prow2 As Decimal
        Dim il1 As Integer
        Dim il2 As Integer
        ' NULL cells are read as 0 for the comparison only. The cells themselves keep NULL unless
        ' the rule above fills them.
        If IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
            netto1 = 0
        Else
            netto1 = CDec(dv.Cells("netto" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then
            ilosc1 = 0
        Else
            ilosc1 = CDec(dv.Cells("ilosc" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then
            koszt1 = 0
        Else
            koszt1 = CDec(dv.Cells("koszt" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then
            zysk1 = 0
        Else
            zysk1 = CDec(dv.Cells("zysk" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("marza" & j.ToString).Value) Then
            marz1 = 0
        Else
            marz1 = CDec(dv.Cells("marza" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then
            prow1 = 0
        Else
            prow1 = CDec(dv.Cells("prowizja" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then
            il1 = 0
        Else
            il1 = CInt(dv.Cells("ildok" & j.ToString).Value)
        End If
        If IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
            netto2 = 0
        Else
            netto2 = CDec(dv.Cells("netto" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
            ilosc2 = 0
        Else
            ilosc2 = CDec(dv.Cells("ilosc" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
            koszt2 = 0
        Else
            koszt2 = CDec(dv.Cells("koszt" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
            zysk2 = 0
        Else
            zysk2 = CDec(dv.Cells("zysk" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
            marz2 = 0
        Else
            marz2 = CDec(dv.Cells("marza" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
            prow2 = 0
        Else
            prow2 = CDec(dv.Cells("prowizja" & i.ToString).Value)
        End If
        If IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
            il2 = 0
        Else
            il2 = CInt(dv.Cells("ildok" & i.ToString).Value)
        End If
        If netto1 > netto2 Then
            dv.Cells("netto" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
                    If dv.Cells("netto" & j.ToString).Value <> 0 Then
                        dv.Cells("netto" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf netto1 = netto2 Then
            If Not IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
                    dv.Cells("netto" & i.ToString).Style.BackColor = Color.LightBlue
                End If
            End If
        ElseIf netto1 < netto2 Then
            dv.Cells("netto" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("netto" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("netto" & j.ToString).Value) Then
                    If dv.Cells("netto" & j.ToString).Value <> 0 Then
                        dv.Cells("netto" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If ilosc1 > ilosc2 Then
            dv.Cells("ilosc" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then
                    If dv.Cells("ilosc" & j.ToString).Value <> 0 Then
                        dv.Cells("ilosc" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf ilosc1 = ilosc2 Then
            If Not IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then _
                    dv.Cells("ilosc" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf ilosc1 < ilosc2 Then
            dv.Cells("ilosc" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("ilosc" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ilosc" & j.ToString).Value) Then
                    If dv.Cells("ilosc" & j.ToString).Value <> 0 Then
                        dv.Cells("ilosc" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If koszt1 > koszt2 Then
            dv.Cells("koszt" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then
                    If dv.Cells("koszt" & j.ToString).Value <> 0 Then
                        dv.Cells("koszt" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf koszt1 = koszt2 Then
            If Not IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then _
                    dv.Cells("koszt" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf koszt1 < koszt2 Then
            dv.Cells("koszt" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("koszt" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("koszt" & j.ToString).Value) Then
                    If dv.Cells("koszt" & j.ToString).Value <> 0 Then
                        dv.Cells("koszt" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If zysk1 > zysk2 Then
            dv.Cells("zysk" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then
                    If dv.Cells("zysk" & j.ToString).Value <> 0 Then
                        dv.Cells("zysk" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf zysk1 = zysk2 Then
            If Not IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then _
                    dv.Cells("zysk" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf zysk1 < zysk2 Then
            dv.Cells("zysk" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("zysk" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("zysk" & j.ToString).Value) Then
                    If dv.Cells("zysk" & j.ToString).Value <> 0 Then
                        dv.Cells("zysk" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If marz1 > marz2 Then
            dv.Cells("marza" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("marza" & j.ToString).Value) Then
                    If dv.Cells("marza" & j.ToString).Value <> 0 Then
                        dv.Cells("marza" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf marz1 = marz2 Then
            If Not IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("marza" & j.ToString).Value) Then _
                    dv.Cells("marza" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf marz1 < marz2 Then
            dv.Cells("marza" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("marza" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("marza" & j.ToString).Value) Then
                    If dv.Cells("marza" & j.ToString).Value <> 0 Then
                        dv.Cells("marza" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If prow1 > prow2 Then
            dv.Cells("prowizja" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then
                    If dv.Cells("prowizja" & j.ToString).Value <> 0 Then
                        dv.Cells("prowizja" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf prow1 = prow2 Then
            If Not IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then _
                    dv.Cells("prowizja" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf prow1 < prow2 Then
            dv.Cells("prowizja" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("prowizja" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("prowizja" & j.ToString).Value) Then
                    If dv.Cells("prowizja" & j.ToString).Value <> 0 Then
                        dv.Cells("prowizja" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
        If il1 > il2 Then
            dv.Cells("ildok" & i.ToString).Style.BackColor = Color.LightPink
            If IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then
                    If dv.Cells("ildok" & j.ToString).Value <> 0 Then
                        dv.Cells("ildok" & i.ToString).Value = 0
                    End If
                End If
            End If
        ElseIf il1 = il2 Then
            If Not IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then _
                    dv.Cells("ildok" & i.ToString).Style.BackColor = Color.LightBlue
            End If
        ElseIf il1 < il2 Then
            dv.Cells("ildok" & i.ToString).Style.BackColor = Color.LightGreen
            If IsDBNull(dv.Cells("ildok" & i.ToString).Value) Then
                If Not IsDBNull(dv.Cells("ildok" & j.ToString).Value) Then
                    If dv.Cells("ildok" & j.ToString).Value <> 0 Then
                        dv.Cells("ildok" & i.ToString).Value = 0
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Scroll"

    ''' <summary>
    ''' dgv and dgv2 share column widths and order, so scrolling either one horizontally moves the
    ''' other and the totals stay under their columns.
    ''' </summary>
    Private Sub dgv2_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles dgv2.Scroll
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            dgv.HorizontalScrollingOffset = dgv2.HorizontalScrollingOffset
        End If
    End Sub

    Private Sub dgv_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles dgv.Scroll
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            dgv2.HorizontalScrollingOffset = dgv.HorizontalScrollingOffset
        End If
    End Sub

    ''' <summary>
    ''' Width changes in the result grid are copied to the totals grid, which has the same column
    ''' names.
    ''' </summary>
    Private Sub dgv_ColumnResize(sender As Object, e As DataGridViewColumnEventArgs) Handles dgv.ColumnWidthChanged
        dgv2.Columns(e.Column.Name).Width = e.Column.Width
    End Sub

#End Region

#Region "sortowanie"

    ''' <summary>
    ''' Sorting rebuilds the row order, and colours are set per row position, so they are applied
    ''' again after each sort. Like the main loop, it starts at period 2.
    ''' </summary>
    Private Sub dgv_AfterSort(sender As Object, e As EventArgs) Handles dgv.Sorted
        If PrgInit AndAlso
            Not Liczone AndAlso
            ch_koloruj.Checked AndAlso
            dgv.DataSource IsNot Nothing AndAlso
            dgv2.DataSource IsNot Nothing AndAlso
            DTwynik.Rows.Count > 0 Then
            For i As Integer = 0 To okresy.Count - 1
                If i > 1 Then
                    For Each row As DataGridViewRow In dgv.Rows
                        KolorujGrid(row, i)
                    Next
                End If
            Next
        End If
    End Sub

#End Region

#Region "filtr"

    ''' <summary>
    ''' Shows the F8 bar in place of the account-manager controls. Mode 1 is a text filter over the
    ''' grid, mode 2 a counterparty search that replaces the firm link with sb_nazwa. The one-second
    ''' gap after F8_OFF stops the F8 KeyUp that reaches dgv right after the bar closes from
    ''' reopening it at once.
    ''' </summary>
    Private Sub F8_ON()

        Dim firmadod As Integer = 0

        If DtF8Off.AddSeconds(1) < Date.UtcNow Or RodzajF8 < 1 And RodzajF8 > 2 Then
            lb_left_filtr.Location = New Point(lb_Dokumenty.Location.X, lk_OpiekunKh.Location.Y)
            Select Case RodzajF8
                Case 1
                    lb_left_filtr.Text = "Filtr:"
                    sb_nazwa.Text = ""
                    sb_nazwa.Visible = False
                    lk_Kontrahent.Visible = False
                Case 2
                    lb_left_filtr.Text = "Firma:"
                    sb_nazwa.Text = ""
                    sb_nazwa.Visible = True
                    sb_nazwa.Location = lk_Kontrahent.Location
                    firmadod = 5
                    ' A new search helper is created each time. Its hint list is 2.5 times the
                    ' width of the text box.
                    iKh = New GT_KhInstynkt
                    iKh.Init(tx_left_filtr, sb_nazwa, Myconn.SqlConn, GT_KhInstynkt.GTTypDok.FS, CInt(Int(tx_left_filtr.Width * 2.5)), 10)
            End Select
            lb_left_filtr.Visible = True
            ' Mode 2 shifts the box and buttons 5 pixels to the right, to make room for the longer
            ' caption.
            tx_left_filtr.Location = New Point(46 + firmadod, lk_CoLiczyc.Location.Y - 2)
            bt_left_filtr_cancel.Location = New Point(428 + firmadod, lk_CoLiczyc.Location.Y - 4)
            bt_left_filtr_ok.Location = New Point(404 + firmadod, lk_CoLiczyc.Location.Y - 4)
            bt_left_filtr_cancel.Visible = True
            bt_left_filtr_ok.Visible = True
            tx_left_filtr.Visible = True
            tx_left_filtr.Text = ""
            left_filtr_f8 = ""
            lb_opiekun.Visible = False
            lk_OpiekunKh.Visible = False
            bt_left_filtr_ok.BringToFront()
            lk_WystawilDok.SendToBack()
            tx_left_filtr.Focus()
        End If

    End Sub

    ''' <summary>
    ''' F8 in the grid toggles the row-filter bar.
    ''' </summary>
    Private Sub dane_left_key(sender As Object, e As KeyEventArgs) Handles dgv.KeyUp
        If e.KeyCode = Keys.F8 Then
            If lb_left_filtr.Visible = True Then
                F8_OFF()
            Else
                RodzajF8 = 1
                F8_ON()
            End If
        End If
    End Sub

#End Region

#Region "drukowanie"

    ''' <summary>
    ''' Prints, or previews, the whole result with its totals row. It uses the same hidden grid and
    ''' filter lifting as the clipboard copy, but without colours, and the title carries the date
    ''' range unless custom ranges are used.
    ''' </summary>
    Public Sub drukuj(preview As Boolean)
        Dim dr As DataTable = New DataTable
        Dim fi As String = ""
        pg1.Visible = False
        ' Both tables must hold data. The right side of each Or is evaluated even when the left is
        ' already true.
        If dgv.DataSource Is Nothing Or DTwynik.Rows.Count = 0 Or dgv2.DataSource Is Nothing Or razem.Rows.Count = 0 Then
            TipShowUni(bt_drukuj, ToolTip1, "Nie ma co drukować", True, 1.5D)
            Exit Sub
        End If
        If Not String.IsNullOrEmpty(DTwynik.DefaultView.RowFilter) Then
            fi = DTwynik.DefaultView.RowFilter
            DTwynik.DefaultView.RowFilter = Nothing
        End If
        dr = DTwynik.Copy
        dr.ImportRow(razem.Rows(0))
        Application.DoEvents()
        dgvTmp.DataSource = dr
        KopiujUstawieniaDataGridView(False)
        With New DataGridPrinter(dgvTmp)
            .TitleForeColor = Color.Black
            .TitleFont = New Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Point)
            .CenterOnPage = False
            If LOkres.PrzedzialDat Then
                .Title = "Zestawienie Sprzedaży w okresach"
            Else
                .Title = "Zestawienie Sprzedaży za okres: " & dt2str(LOkres.DataOd, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(LOkres.DataDo, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
            End If
            .ProgressBar = pg1
            ' True maps to the print preview, False prints straight to the printer.
            .Print(CInt(IIf(preview, PrintAction.PrintToPreview, PrintAction.PrintToPrinter)))
        End With
        dr.Dispose()
        If Not String.IsNullOrEmpty(fi) Then
            DTwynik.DefaultView.RowFilter = fi
        End If
        pg1.Visible = False
    End Sub

    Private Sub bt_drukuj_Click(sender As Object, e As EventArgs) Handles bt_drukuj.Click
        If Liczone Then
            TipShowUni(bt_drukuj, ToolTip1, "Trwa liczenie", True, 1.5D)
            Exit Sub
        End If
        drukuj(False)
    End Sub

    Private Sub DrukujToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DrukujToolStripMenuItem.Click
        drukuj(False)
    End Sub

#End Region

#Region "kopiowanie"

    Private Sub lb_kopiuj_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_kopiuj.LinkClicked
        If Liczone Then
            TipShowUni(lk_kopiuj, ToolTip1, "Trwa liczenie", True, 1.5D)
            Exit Sub
        End If
        KopiujDoSchowka()
    End Sub

#End Region




    ''' <summary>
    ''' Enables or disables the input controls for the end or start of a run. Enabling also re-runs
    ''' the mode handler and the permission checks, so controls that the mode or rights lock stay
    ''' locked.
    ''' </summary>
    Private Sub TrwaLiczenie(ByVal Wlaczone As Boolean)
        lk_Platnosc.Enabled = Wlaczone
        lk_Okres.Enabled = Wlaczone
        lb_mag.Enabled = Wlaczone
        lk_mag.Enabled = Wlaczone
        lb_Dokumenty.Enabled = Wlaczone
        lk_Dokumenty.Enabled = Wlaczone
        lb_opiekun.Enabled = Wlaczone
        lk_OpiekunKh.Enabled = Wlaczone
        Me.lk_Firma.Enabled = Wlaczone
        Me.bt_kh_add.Enabled = Wlaczone
        Me.bt_kh_clear.Enabled = Wlaczone
        Me.lk_Kontrahent.Enabled = Wlaczone
        Me.lb_Sumowanie.Enabled = Wlaczone
        Me.lk_sumowanie.Enabled = Wlaczone
        Me.ch_PusteWiersze.Enabled = Wlaczone
        Me.lb_miasto.Enabled = Wlaczone
        Me.cmb_miasto.Enabled = Wlaczone
        Me.lk_Wojewodztwo.Enabled = Wlaczone
        Me.lb_Wojewodztwo.Enabled = Wlaczone
        Me.ch_Netto.Enabled = Wlaczone
        Me.ch_ilosci.Enabled = Wlaczone
        Me.ch_prowizja.Enabled = Wlaczone
        Me.lb_ProwPrc.Enabled = Wlaczone
        Me.lk_ProwJaka.Enabled = Wlaczone
        Me.lb_ProwPrc.Enabled = Wlaczone
        Me.num_ProwPrc.Enabled = Wlaczone
        Me.lb_WystawilDok.Enabled = Wlaczone
        Me.lk_WystawilDok.Enabled = Wlaczone
        Me.pb_przeczytaj.Enabled = Wlaczone
        Me.lb_Pokaz.Enabled = Wlaczone
        Me.Pnl_Platnosci.Enabled = Wlaczone
        If Wlaczone = True Then
            Call cmb_co_liczyc_SelectedIndexChanged()
            Call SprawdzUzytkownikKoszty()
            Call SprawdzUzytkownikOpiekun()
            Call SprawdzUzytkownikWystawca()
            Call ch_ilosci_CheckedChanged(Nothing, Nothing)

            ' The stock/document-count box is enabled for stock modes, for items or groups with
            ' quantities, and for the modes where it means document count. For example it is on in
            ' mode 7 and off in mode 5.
            ch_StanMag.Enabled =
                (cmb_co_liczyc_ID = 11 OrElse cmb_co_liczyc_ID = 10 OrElse (ch_ilosci.Checked And (cmb_co_liczyc_ID = 1 Or cmb_co_liczyc_ID = 3)) _
                 OrElse cmb_co_liczyc_ID = 0 OrElse cmb_co_liczyc_ID = 2 OrElse cmb_co_liczyc_ID = 7 OrElse cmb_co_liczyc_ID = 8 OrElse cmb_co_liczyc_ID = 9 OrElse cmb_co_liczyc_ID = 13 OrElse cmb_co_liczyc_ID = 14)

        Else
            ' When locking, the cost-related boxes are disabled too. When unlocking, the
            ' permission check above decides them.
            Me.ch_koszt.Enabled = Wlaczone
            Me.ch_marza.Enabled = Wlaczone
            Me.ch_zysk.Enabled = Wlaczone
            ch_StanMag.Enabled = Wlaczone
        End If
        Me.ch_Zdjecie.Enabled = Wlaczone
        Me.bt_SaveExcel.Enabled = Wlaczone
        Me.bt_zapisz.Enabled = Wlaczone
        Me.bt_otworz.Enabled = Wlaczone
        Me.ch_koloruj.Enabled = Wlaczone
        Me.ch_rok_rok.Enabled = Wlaczone
        Me.bt_left_filtr_cancel.Enabled = Wlaczone
        Me.bt_left_filtr_ok.Enabled = Wlaczone
        lk_CoLiczyc.Enabled = Wlaczone
        lk_KhAktywny.Enabled = Wlaczone
        lb_KhAktywny.Enabled = Wlaczone
        lk_TwAktywny.Enabled = Wlaczone
        lb_TwAktywny.Enabled = Wlaczone
        lb_TwRodzaj.Enabled = Wlaczone
        lk_TwRodzaj.Enabled = Wlaczone
        lb_Waluta.Enabled = Wlaczone
        lk_Waluta.Enabled = Wlaczone
        lk_kopiuj.Enabled = Wlaczone
        bt_wylicz.Enabled = Wlaczone
        bt_drukuj.Enabled = Wlaczone

        lk_TwCecha.Enabled = Wlaczone
        lb_TwCecha.Enabled = Wlaczone
        lk_TwGrupa.Enabled = Wlaczone
        lb_TwGrupa.Enabled = Wlaczone
        lk_TwModel.Enabled = Wlaczone
        lb_TwModel.Enabled = Wlaczone

        lk_KhCecha.Enabled = Wlaczone
        lb_KhCecha.Enabled = Wlaczone
        lk_KhGrupa.Enabled = Wlaczone
        lb_KhGrupa.Enabled = Wlaczone
        bt_zamknij.Enabled = Wlaczone
        ProgramToolStripMenuItem.Enabled = Wlaczone
    End Sub

    Private Sub PodgladWydrukuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PodgladWydrukuToolStripMenuItem.Click
        Call drukuj(True)

    End Sub

    ''' <summary>
    ''' The About window is shown through init, then closed and disposed.
    ''' </summary>
    Private Sub OProgramieToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OProgramieToolStripMenuItem.Click
        Dim fm = New fm_about
        Call fm.init(False, True)
        Call fm.Close()
        fm.Dispose()
    End Sub

    ''' <summary>
    ''' Cost, profit, margin and commission are allowed for user 1, for users listed in konf.VStrL8,
    ''' and for everyone when the list contains -1. With "3,7" user 7 passes and user 5 does not.
    ''' Stock modes disable these boxes anyway, and disabling also unticks them.
    ''' </summary>
    Private Function SprawdzUzytkownikKoszty() As Boolean
        Dim OK As Boolean = False
        If Myconn.GTUserId = 1 Then
            OK = True
        Else
            For Each IdUzytkownika As Integer In Wybor_Opcji.Str2Id(konf.VStrL8)
                If IdUzytkownika = Myconn.GTUserId Or Myconn.GTUserId = 1 Or IdUzytkownika = -1 Then OK = True : Exit For
            Next
        End If

        If OK = True _
            AndAlso cmb_co_liczyc_ID <> 10 AndAlso cmb_co_liczyc_ID <> 11 Then
            Me.ch_koszt.Enabled = True
            Me.ch_zysk.Enabled = True
            Me.ch_marza.Enabled = True
            Me.ch_prowizja.Enabled = True
        Else
            Me.ch_koszt.Enabled = False
            Me.ch_zysk.Enabled = False
            Me.ch_marza.Enabled = False
            Me.ch_prowizja.Enabled = False
            Me.ch_koszt.Checked = False
            Me.ch_zysk.Checked = False
            Me.ch_marza.Checked = False
            Me.ch_prowizja.Checked = False
        End If
        Return OK
    End Function

    Private Function SprawdzUzytkownikOpiekun() As Boolean
        Dim OK As Boolean = False
        Dim listOp As List(Of Integer) = Wybor_Opcji.Str2LId(konf.VStrL9)

        ' Users allowed by konf.VStrL9 may pick any account manager, and an empty choice is preset
        ' to -1. Other users are locked to their own id, so they see only counterparties they
        ' manage.
        If Myconn.GTUserId = 1 OrElse listOp.Contains(-1) OrElse listOp.Contains(Myconn.GTUserId) Then
            OK = True

            lk_OpiekunKh.Enabled = True
            If OpcOpiekun.ZaznaczoneID.Length = 0 Then OpcOpiekun.ZaznaczID(New Integer() {-1})

        Else
            lk_OpiekunKh.Enabled = False
            OpcOpiekun.ZaznaczID(New Integer() {Myconn.GTUserId})

        End If

        Return OK
    End Function

    Private Sub dg_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dgv.MouseDown
        ' Remembers which cell was right-clicked for the copy-cell menu. A click outside cells
        ' clears it.
        Dim hti As DataGridView.HitTestInfo = dgv.HitTest(e.X, e.Y)
        If hti.Type = DataGridViewHitTestType.Cell Then
            dgvClickedCell = dgv.Rows(hti.RowIndex).Cells(hti.ColumnIndex)
        Else
            dgvClickedCell = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Copies only the selected rows. Rows are matched back to DTwynik by dok_PlatnikId, so the
    ''' copy holds the underlying values without the totals row.
    ''' </summary>
    Private Sub KopiujWierszeDoSchowkaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KopujRowMenuItem.Click
        If dgv.DataSource IsNot Nothing AndAlso Form1.DTwynik.Rows.Count > 0 AndAlso dgv.SelectedRows.Count > 0 Then
            Dim dt As DataTable = Form1.DTwynik.Clone
            Dim kupiec As Integer
            For Each dgvr As DataGridViewRow In dgv.SelectedRows
                kupiec = CInt(dgvr.Cells("dok_PlatnikId").Value)
                For Each dtr As DataRow In Form1.DTwynik.Rows
                    If dtr("dok_PlatnikId") = kupiec Then dt.ImportRow(dtr)
                Next
            Next
            dgvTmp.DataSource = dt
            Call KopiujUstawieniaDataGridView(False)

            If kopiuj_grid_do_schowka(dgvTmp, False) = False Then
                TipShowUni(dgv, ToolTip1, "Błąd kopiowania do schowka", True, 1.5D)
            End If
            dt.Dispose()
        Else
            TipShowUni(dgv, ToolTip1, "Nie ma co kopiować", True, 1.5D)
        End If
    End Sub
    Private Sub KopiujDoSchowkaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopujGridMenuItem.Click
        Call KopiujDoSchowka()
    End Sub
    Private Sub KopujCellMenuItem_Click(sender As Object, e As EventArgs) Handles KopujCellMenuItem.Click

        If dgvClickedCell Is Nothing = False _
            AndAlso IsDBNull(dgvClickedCell.Value) = False Then
            Dim txt As String
            ' Integers and decimals are copied with two decimals and group separators. Everything
            ' else is copied as its text.
            If dgvClickedCell.Value.GetType Is GetType(Integer) _
                Or dgvClickedCell.Value.GetType Is GetType(Decimal) Then

                txt = CType(dgvClickedCell.Value, Decimal).ToString("###,###,###,##0.00")
            Else
                txt = dgvClickedCell.Value.ToString
            End If
            Try
                Clipboard.SetDataObject(txt, True)

            Catch ex As Exception
                TipShowUni(dgv, ToolTip1, "Błąd kopiowania do schowka", True, 1.5D)
            End Try
        End If


    End Sub


    ''' <summary>
    ''' Closes the photo window on its own thread through Invoke, then briefly makes the main form
    ''' topmost to bring it back to the front.
    ''' </summary>
    Private Sub PgStop()
        If LbgwLogResult_work = True Then
            Dim DelegateCall = New DelegateClose(AddressOf SetClose_TS)
            fmZdj.Invoke(DelegateCall)
            Me.BringToFront()
            Me.TopMost = True
            System.Windows.Forms.Application.DoEvents()
            Me.TopMost = False
        End If
    End Sub
    ''' <summary>
    ''' Starts the worker that hosts the photo window. It waits in 100 ms steps until the worker has
    ''' created fmZdj, because the callers invoke on it right afterwards.
    ''' </summary>
    Private Sub PgStart()
        LbgwLogResult = New BackgroundWorker
        Me.LbgwLogResult.WorkerSupportsCancellation = True
        LbgwLogResult_work = True
        LbgwLogResult.RunWorkerAsync()
        Me.Activate()
        Me.BringToFront()
        While fmZdj Is Nothing
            Thread.Sleep(100)
        End While
    End Sub
    ''' <summary>
    ''' Places the photo window from the saved registry values. A missing value (read as
    ''' -1999999999) or an oversize width falls back to one tenth of the working-area width. On a
    ''' 1920×1040 area that is w = 192, X = 1920 − 192 = 1728 and Y = (1040 − 192) − 104 = 744, with
    ''' Y kept at 0 or more.
    ''' </summary>
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles LbgwLogResult.DoWork
        Dim X = GetRegData("ZdjX")
        Dim Y = GetRegData("ZdjY")
        Dim w = GetRegData("ZdjW")
        If w < 0 _
            Or w > Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 4) _
            Or w > Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 4) Then
            w = Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 10)
        End If
        If X < 0 _
            Or Y < 0 Then
            X = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - w)
            Y = ((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - w) - Int(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 10))
            If Y < 0 Then Y = 0
        End If
        LbgwLogResult_work = True
        fmZdj = New fm_zdjecie
        fmZdj.StartPosition = FormStartPosition.Manual
        fmZdj.Location = New Point(X, Y)
        fmZdj.Size = New Size(w, w)
        fmZdj.TopMost = True
        ' Application.Run runs the photo window's message loop on this worker thread and blocks until
        ' the window closes (ShowDialog would disable the main window on Mono). Every access to fmZdj
        ' from the UI thread must therefore go through Invoke.
        Application.Run(fmZdj)
        ' Runs after the photo window's message loop ends. Clearing the flag tells the UI-thread
        ' handlers to stop calling into it.
        fmZdj.Close()
        fmZdj.Dispose()
        fmZdj = Nothing
        LbgwLogResult_work = False
        LbgwLogResult.CancelAsync()
    End Sub

    ''' <summary>
    ''' Disposes the window if it is still referenced once the worker is finished.
    ''' </summary>
    Private Sub bw_Complete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles LbgwLogResult.RunWorkerCompleted
        If fmZdj Is Nothing = False Then
            fmZdj.Close()
            fmZdj.Dispose()
            fmZdj = Nothing
        End If
        LbgwLogResult_work = False
    End Sub

    ''' <summary>
    ''' Asks the photo thread to load the main photo of the given item. The connection is passed
    ''' along because SetPic_TS runs on that thread.
    ''' </summary>
    Private Sub ZdjZmien(ByVal twid As Integer)
        Dim DelegateCall2 = New DelegateSetProcent(AddressOf SetPic_TS)
        If fmZdj Is Nothing = False Then fmZdj.Invoke(DelegateCall2, twid, Myconn.SqlConn)
    End Sub


    Private Sub ZdjFront()
        Dim DelegateCall2 = New DelegateFront(AddressOf SetFront_TS)
        If fmZdj Is Nothing = False Then fmZdj.Invoke(DelegateCall2)
        fmZdjTopMost = True
    End Sub
    Private Sub ZdjBack()
        Dim DelegateCall2 = New DelegateBack(AddressOf SetBack_TS)
        If fmZdj Is Nothing = False Then fmZdj.Invoke(DelegateCall2)
        fmZdjTopMost = False
    End Sub
    Private Sub SetFront_TS()
        fmZdj.TopMost = True
    End Sub
    Private Sub SetBack_TS()
        fmZdj.TopMost = False
    End Sub

    ''' <summary>
    ''' Loads the item's main photo and resizes the window to keep the image's aspect ratio at the
    ''' current width. A 192-pixel window with an 800×600 image gives factor 0.24 and height 144.
    ''' With no photo the picture is cleared.
    ''' </summary>
    Private Sub SetPic_TS(ByVal twid As Integer, ByVal myConnSql As System.Data.SqlClient.SqlConnection)
        Dim DTz As New DataTable
        If sql_Select(myConnSql, True, DTz, "SELECT zd_Zdjecie FROM dbo.tw_ZdjecieTw WHERE zd_Glowne=1 AND zd_IdTowar=" & twid.ToString, Nothing, Nothing, 1500, Nothing) = True _
            AndAlso DTz.Rows.Count > 0 _
            AndAlso IsDBNull(DTz.Rows(0)("zd_Zdjecie")) = False Then
            Dim imageBytes() As Byte = CType(DTz.Rows(0)("zd_Zdjecie"), Byte())
            Dim imageStream As New System.IO.MemoryStream(imageBytes)

            fmZdj.picBox.Image = System.Drawing.Image.FromStream(imageStream)
            Dim klamra As Decimal = CDec(fmZdj.Width / fmZdj.picBox.Image.Width)
            fmZdj.Height = CInt(fmZdj.picBox.Image.Height * klamra)
        Else
            fmZdj.picBox.Image = Nothing
        End If
        fmZdj.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub SetClose_TS()
        fmZdj.TopMost = False
        fmZdj.Refresh()
        System.Windows.Forms.Application.DoEvents()
        fmZdj.Close()
    End Sub
    ''' <summary>
    ''' Minimising the main form drops the photo window's topmost state. Restoring raises it again,
    ''' once, and then returns focus to the main form.
    ''' </summary>
    Private Sub Form_SizeChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If LbgwLogResult_work = True Then
            If Me.WindowState = FormWindowState.Minimized Then
                Call ZdjBack()
            Else
                If fmZdjTopMost = False Then
                    Call ZdjFront()
                    System.Threading.Thread.Sleep(500)
                    Me.BringToFront()
                    Me.Activate()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The photo window is available only for item results (mode 1). Ticking starts it and shows
    ''' the selected item's photo, but only for positive keys, since one-off lines have negative
    ''' ones. Unticking closes it.
    ''' </summary>
    Private Sub ch_Zdjecie_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ch_Zdjecie.CheckedChanged
        If ch_Zdjecie.Checked AndAlso WyliczoneDane_ID = 1 Then
            ch_Zdjecie.BackColor = Color.LightGreen
            Application.DoEvents()
            PgStart()
            System.Threading.Thread.Sleep(500)
            Call ZdjFront()
            Me.Activate()
            Application.DoEvents()
            If dgv.SelectedRows.Count > 0 _
                AndAlso IsDBNull(dgv.SelectedRows(0).Cells("dok_PlatnikId").Value) = False _
                AndAlso dgv.SelectedRows(0).Cells("dok_PlatnikId").Value > 0 Then
                Dim twid = CInt(dgv.SelectedRows(0).Cells("dok_PlatnikId").Value)
                ZdjZmien(twid)
            End If
        Else
            ch_Zdjecie.BackColor = SystemColors.Control
            PgStop()
            Application.DoEvents()
        End If
    End Sub

    Private Sub ch_PominProwizjeObrot_CheckedChanged(sender As Object, e As EventArgs) Handles ch_PominProwizjeObrot.CheckedChanged
        num_PominProwizjeObrot.Enabled = ch_PominProwizjeObrot.Checked

    End Sub

    ''' <summary>
    ''' While the photo window is open, moving to another row with a positive item key shows that
    ''' item's photo.
    ''' </summary>
    Private Sub dgv_RowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.RowEnter
        If LbgwLogResult_work = True Then
            If e.RowIndex >= 0 _
                AndAlso IsDBNull(dgv.Rows(e.RowIndex).Cells("dok_PlatnikId").Value) = False _
                AndAlso dgv.Rows(e.RowIndex).Cells("dok_PlatnikId").Value > 0 Then
                Dim twid = CInt(dgv.Rows(e.RowIndex).Cells("dok_PlatnikId").Value)
                ZdjZmien(twid)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Users allowed by konf.VStr7 may filter by any issuer, and an empty choice is preset to -1.
    ''' Other users are limited to their own id.
    ''' </summary>
    Private Function SprawdzUzytkownikWystawca() As Boolean
        Dim OK As Boolean = False
        Dim listOp As List(Of Integer) = Wybor_Opcji.Str2LId(konf.VStr7)

        If Myconn.GTUserId = 1 OrElse listOp.Contains(-1) OrElse listOp.Contains(Myconn.GTUserId) Then
            OK = True

            lk_WystawilDok.Enabled = True
            If OpcWystawil.ZaznaczoneID.Length = 0 Then OpcWystawil.ZaznaczID(New Integer() {-1})
        Else
            lk_WystawilDok.Enabled = False
            OpcWystawil.ZaznaczID(New Integer() {Myconn.GTUserId})
        End If

        Return OK
    End Function


    ''' <summary>
    ''' Only user 1 may open the configuration. Afterwards the permission checks run again, because
    ''' the lists they read may have changed.
    ''' </summary>
    Private Sub KonfiguracjaToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles KonfiguracjaToolStripMenuItem.Click
        If Me.Liczone = True Then
            TipShowUni(bt_zamknij, ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            If Myconn.GTUserId = 1 Then
                Dim fm2 As New fm_konfiguracja
                fm2.myconn = Myconn.SqlConn
                fm2.ShowDialog(Me)
                fm2.Close()
                fm2.Dispose()
                Call SprawdzUzytkownikKoszty()
                Call SprawdzUzytkownikOpiekun()
                Call SprawdzUzytkownikWystawca()
            Else
                blad("Dostęp do konfiguracji możliwy tylko dla Szefa", Nothing, Nothing, Nothing)
            End If
        End If
    End Sub


    Private Sub WyjścieToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WyjścieToolStripMenuItem.Click
        If Me.Liczone = True Then
            TipShowUni(bt_zamknij, ToolTip1, "Trwa liczenie", True, 1.5D)
        Else
            Me.Close()
        End If
    End Sub


    Private Sub pb_przeczytaj_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles pb_przeczytaj.Click
        MsgBox("Uwaga!" & NewLine(1) &
               "Jeśli towar ma przypisaną więcej niż jedną cechę to wtedy obrót/zysk/koszt tego towar naliczy się osobno dla każdej z cech" & NewLine(1) & NewLine(1) &
               "Czyli jesli towar ma cechy: Promocja i Perfumy" & NewLine(1) &
               "i obrót na towarze jest 1000,00 netto, to wtedy zestawienie wykaże obrót dla Promocji: 1000,00 i obrót dla Perfumy 1000,00", MsgBoxStyle.Information, "Informacja o zestawieniu towary w.g. cech")
    End Sub










    ''' <summary>
    ''' Start-up sequence: choose the database, connect, check the licence and updates, and log in
    ''' if needed. Then load config record 0, check run rights and the demo state, register the
    ''' session and call init_form. Finally compare program versions across workstations. Each hard
    ''' failure ends the process with End.
    ''' </summary>
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown


        Dim fm_konfig As New fm_konfiguracja_bazy


        If fm_konfig.Init(Me, fm_konfiguracja_bazy.RodzajUzyciaEnum.GETITprogram, reg_proj, Reg_Proj_XML, fm_konfiguracja_bazy.RodzajBazLoginEnum.GtLogin, "", "", "", False, fm_konfiguracja_bazy.ZapiszWybranaBazeEnum.NieZapisujWybranejBazy) = False Then
            Call Application.DoEvents() : End
        End If

        ' Without credentials handed over by the host program, the setup dialog is shown and the
        ' user id is set to -1, so the login dialog below runs.
        If fm_konfig.com_dll = False Then
            Call fm_konfig.ShowDialog(Me)
            Myconn.GTUserId = -1
        Else
            Myconn.GTUserId = fm_konfig.com_GTUserID
            Myconn.GTUserNazwiskoImie = fm_konfig.com_GTUserNazwiskoImie
            Myconn.GTUserHaslo = fm_konfig.com_GTUserPasswd
            Myconn.GTMagazynId = fm_konfig.com_GTMagId

        End If
        If fm_konfig.fmResult = False Then
            Call Application.DoEvents() : End
        End If

        Myconn.GTNazwaPodmiotu = fm_konfig.SQLWybranyPodmiot
        Myconn.GTPodmiotIdx = fm_konfig.SQLIntWybranyPodmiot
        Myconn.SqlBaza = fm_konfig.SQLWybranaBaza
        Myconn.SqlLogin = fm_konfig.SQLServerLogin.Trim
        Myconn.SqlHaslo = fm_konfig.SQLServerHaslo
        Myconn.WinAuth = fm_konfig.SQLServerWinAuth
        Myconn.SqlSrv = fm_konfig.SQLServerNazwa.Trim
        Myconn.GTWersja = fm_konfig.SQLWersjaBazy

        fm_konfig.Dispose()

        If UstawSQL(Myconn, reg_proj, Me) = False Then
            Call Application.DoEvents() : End
        End If

        If LicInfo.ReadLicenseDB(Myconn.SqlConn, False, "", False) = False Then
            Call Application.DoEvents() : End
        End If

        LicInfo.SetUpMenu(PomocToolStripMenuItem)

        Call NowaWersja.Init(Reg_Proj_Update_Url, Reg_Proj_XML, 1, True, PomocToolStripMenuItem, pg1, pic_NewVersion, pg_txt, MinWersjaUprawenien, WersjaProgramu, "", Nothing)


        ' Login is required only when no user came with the start-up data. A cancelled or failed
        ' login ends the program.
        If Myconn.GTUserId = -1 Then

            Dim F As New GT_Login

            If F.Init(Myconn.SqlConn, Reg_Proj_XML, False, -1, "") = True Then
                Call F.ShowDialog(Me)

                If F.fmResult >= 0 Then

                    Myconn.GTUserNazwiskoImie = F.GTNazwiskoImie
                    Myconn.GTUserId = F.GTUserId
                    Myconn.GTUserHaslo = F.GTHaslo
                    Myconn.GTMagazynId = F.GTMagazynId
                    Myconn.GTKasaId = F.GTKasaId
                Else
                    Call Application.DoEvents() : End
                End If
            Else
                Call Application.DoEvents() : End
            End If

        End If


        ' Record 0 holds the program-wide settings. A fresh record gets "-1" (everyone) in all
        ' permission lists and the current version.
        konf = New Konfiguracja_RALSAZA(Myconn.SqlConn, 0, ProgramNumer, Nothing)
        If konf.DefaultData = True Then
            konf.VStr6 = "-1"
            konf.VStr7 = "-1"
            konf.VStrL8 = "-1"
            konf.VStrL9 = "-1"
            konf.VInt10 = WersjaProgramu
            konf.WriteConfig(Nothing, Nothing)
        End If

        If String.IsNullOrEmpty(konf.VStr6) Then
            konf.VStr6 = "-1"
            konf.WriteConfig(Nothing, Nothing)
        End If

        If String.IsNullOrEmpty(konf.VStr7) Then
            konf.VStr7 = "-1"
            konf.WriteConfig(Nothing, Nothing)
        End If

        Dim LUserId = Wybor_Opcji.Str2LId(konf.VStr6)

        ' Users other than 1 must appear in konf.VStr6 unless the list contains -1.
        If Not (Myconn.GTUserId = 1) AndAlso Not LUserId.Contains(-1) Then


            If Not LUserId.Contains(Myconn.GTUserId) Then
                blad("Wybrany użytkownik nie ma uprawnień do uruchomienia programu", Nothing, Nothing, Nothing)
                Call Application.DoEvents() : End
            End If
        End If

        ' A failed tax-number check switches to demo mode, which limits computation dates.
        If SprawdzNip(Myconn.SqlConn, okNip, False, Nothing) = False Then
            Demo = True
        End If

        If Not Konfiguracja_RALSAZA.SprawdzWersjaDemoCzasowa(ProgramNumer, Demo, WersjaDoPisania, WersjaUprawenien, Myconn.SqlConn, reg_proj, DemoData, Licencja_Numer, lk_WerDemo, okNip, False, "<c><b>Aktywowano czasową wersję próbną programu <RegProj></b><cr>Wersja DEMO aktywna do dnia: <DemoData><cr>Po minięciu okresu testowego funkcjonalność programu zostanie ograniczona do pracy z podmiotem DEMO o NIP 111-11-11-111", "<c><b>Uruchomiono wersję testową programu.</b><cr>Program będzie działał bez ograniczeń do dnia: <DemoData>", "<c><b>Uruchomiono wersję DEMO programu. Minął czas testowy.</b><cr>Program bez ograniczeń działa tylko z podmiotem DEMO o numerze NIP 111-11-11-111") Then
            blad("Uruchomiono wersję DEMO programu. Minął 14 dniowy czas testowy." & Environment.NewLine & "Program bez ograniczeń analizuje dane do dnia: " & dt2str(DemoDataMax, Daty2StrEnum.Dt2StrPolska) & Environment.NewLine & "lub z podmiotem testowym o umerze NIP 111-11-11-111" & Environment.NewLine & "bez ograniczeń czasowych", Nothing, Nothing, Nothing)
        End If

        If SetInsertGT_pd_Sesja(Myconn.GTUserId, pdSesjaApplicationId.Subiekt, Myconn.SqlConn) = False Then
            If MsgBox("Nie udało się poprawnie sesji połączeniowej z Subiektem GT. Niektóre obliczenia mogą nie być poprawne. Kontynuować ?", vbDefaultButton2 Or vbYesNo Or vbQuestion, "Pytanie") = vbNo Then
                End
            End If
        End If

        If init_form() = False Then
            End
        End If

        pg_txt.Text = "Zalogowano: " & Myconn.GTUserNazwiskoImie

        Me.WindowState = FormWindowState.Maximized

        ch_koloruj.Checked = konf.VBool1
        ' An older stored version means this is the first run of a newer copy. After confirmation
        ' the stored version is raised, so other workstations see they are behind; declining ends
        ' the program.
        If (konf.VInt10 < WersjaProgramu) Then
            If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono nowszą wersję programu. Wymagana jest aktualizacja programu na wszystkich stanowiskach. Czy kontynuować ?", vbDefaultButton2 Or vbQuestion Or vbYesNo, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                ' Templates saved before version 320 are migrated once by UpdateTo3_20.
                If konf.VInt10 < 320 Then
                    UpdateTo3_20()
                End If
                konf.VInt10 = WersjaProgramu
                konf.WriteConfig(Nothing, Nothing)
            Else
                Myconn.SqlConn.Close()
                Call Application.DoEvents() : End
            End If

        End If

        ' A newer stored version means another workstation runs a newer copy. The user is offered
        ' an automatic update, when the manifest offers at least that version, or the download
        ' page. The program then ends either way.
        If (konf.VInt10 > WersjaProgramu) Then

            Dim PokazZaktualizujAutomatycznie As Boolean = False

            If NowaWersja.UpdateInfoVersion() = True AndAlso NowaWersja.NewProgramVersion >= konf.VInt10 Then
                PokazZaktualizujAutomatycznie = True
            End If

            If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono starszą wersję programu, niż ostatnio uruchamiana na innych stanowiskach (wersja: " & konf.VInt10.ToString("##0") & ")." & NewLine(1) & "Proszę dokonać aktualizacji programu. " & NewLine(1) & If(PokazZaktualizujAutomatycznie, "Czy dokonać automatycznej aktualizacji ?", "Czy otworzyć stronę WWW do pobrania najnowsze wersji programu ?"), vbDefaultButton2 Or vbQuestion Or vbYesNo, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                If PokazZaktualizujAutomatycznie = True Then
                    If NowaWersja.DownloadUpdateFiles("", "", pg1) = True Then
                        If NowaWersja.UpdateMainProgram("") = False Then
                            blad("Błąd aktualizacji programu", Nothing, Nothing, Nothing)
                        End If
                    Else
                        blad("Błąd pobrania nowej wersji programu", Nothing, Nothing, Nothing)
                    End If
                Else
                    System.Diagnostics.Process.Start("https://vendor.example/zestawienia-sp-dla-subiekta-gt/")
                End If
            End If
            Myconn.SqlConn.Close()
            Call Application.DoEvents() : End

        End If

    End Sub


    ''' <summary>
    ''' The commission panel follows the box, and turning it on re-applies the basis rules.
    ''' </summary>
    Private Sub ch_prowizja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_prowizja.CheckedChanged
        Pnl_Prowizja.Visible = ch_prowizja.Checked
        If ch_prowizja.Checked = True Then
            Call ProwizjaJakaZmiana()
        End If
    End Sub


    ''' <summary>
    ''' Inside one transaction, raises konf_int3 by one in every template record (id 15 and above)
    ''' whose value is above 3. Success commits; failure rolls back, closes the connection and ends
    ''' the program.
    ''' </summary>
    Private Sub UpdateTo3_20()
        Dim sqltext As String
        Dim tran As SqlTransaction = Nothing
        Try

            sqltext = "UPDATE dbo.ralsaza_konfiguracja SET konf_int3=konf_int3+1 " &
                               "WHERE konf_prgId=13 AND konf_konfId>=15 AND konf_int3>3"

            tran = Myconn.SqlConn.BeginTransaction

            If sql_Exec(Myconn.SqlConn, True, sqltext, "Bład aktualizacji bazy danych Do wersji 3.20", tran, Nothing, 1500) Then
                tran.Commit()
            Else
                tran.Rollback()
                Myconn.SqlConn.Close()
                Call Application.DoEvents() : End
            End If

        Catch ex As Exception
            If tran IsNot Nothing Then tran.Rollback()
            blad("Bład aktualizacj bazy danych Do wersji 3.20", ex, Nothing, Nothing)
            Myconn.SqlConn.Close()
            Call Application.DoEvents() : End
        End Try

    End Sub

    Private Sub InstrukcjaObsługiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstrukcjaObsługiToolStripMenuItem.Click

        ' The manual is looked for next to the executable, whose path comes from the first
        ' command-line argument with quotes removed. The current directory is the fallback.
        Dim instrukcja As String = Path.GetDirectoryName(Environment.GetCommandLineArgs()(0).Replace(ControlChars.Quote, "").Replace(ControlChars.Quote, "").Replace(ControlChars.Quote, "").Trim)

        If IsNothing(instrukcja) OrElse instrukcja.Length = 0 Then
            instrukcja = System.Environment.CurrentDirectory
        End If

        instrukcja = instrukcja & "\InstrukcjaZestawieniaSprzedazy.pdf"


        ' Paths of 250 characters or more are refused with a message instead of being opened.
        If instrukcja.Length < 250 Then
            Try
                If File.Exists(instrukcja) = True Then
                    Process.Start(instrukcja)
                End If
            Catch ex As Exception
                blad("Błąd uruchomienia opisu", ex, Nothing, Nothing)
            End Try

        Else
            blad("Zbyt długa ścieżka-katalog dostępu do pliku pomocy" & Wspolne_RALSAZA.NewLine(1) & instrukcja, Nothing, Nothing, Nothing)
        End If


    End Sub

    ''' <summary>
    ''' Only clears the flag. The running loop notices it after its next DoEvents and stops after
    ''' the current period.
    ''' </summary>
    Private Sub bt_przerwij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_przerwij.Click
        Liczone = False
    End Sub


    ''' <summary>
    ''' The stock box is enabled for items or groups with quantities ticked. It stays enabled in the
    ''' modes where it means document count.
    ''' </summary>
    Private Sub ch_ilosci_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ch_ilosci.CheckedChanged

        If ch_ilosci.Checked = True And (cmb_co_liczyc_ID = 1 Or cmb_co_liczyc_ID = 3) Then
            ch_StanMag.Enabled = True
        Else
            If Not (cmb_co_liczyc_ID = 0 Or cmb_co_liczyc_ID = 2 Or cmb_co_liczyc_ID = 7 Or cmb_co_liczyc_ID = 8 Or cmb_co_liczyc_ID = 9 Or cmb_co_liczyc_ID = 13 Or cmb_co_liczyc_ID = 14) Then
                ch_StanMag.Enabled = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' F5 starts the computation, and F9 toggles the photo window when that option is visible.
    ''' </summary>
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.F5 Then bt_wylicz_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F9 Then
            If ch_Zdjecie.Visible = True Then
                If ch_Zdjecie.Checked = True Then
                    ch_Zdjecie.Checked = False
                Else
                    ch_Zdjecie.Checked = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies a new mode. It stores the menu id minus one, relabels the stock box as document
    ''' count for the modes that count documents, and shows or hides the controls that apply. The
    ''' stock modes lock out cost, currency, documents, issuer and account manager.
    ''' </summary>
    Private Sub cmb_co_liczyc_SelectedIndexChanged()

        Dim LId As Integer

        LId = cmb_co_liczyc_ID
        cmb_co_liczyc_ID = cmbM_CoLiczyc.WybraneId - 1

        ch_StanMag.Text = "&Stan Mag."
        ' The box keeps its tick only when the previous mode belonged to the same group. Switching
        ' from mode 0 to mode 1 unticks it.
        If ((cmb_co_liczyc_ID = 1) Or (cmb_co_liczyc_ID = 3)) And ch_ilosci.Checked = True Then
            ch_StanMag.Enabled = True
            Select Case LId
                Case 1, 3
                Case Else
                    ch_StanMag.Checked = False
            End Select
        ElseIf ((cmb_co_liczyc_ID = 0) Or (cmb_co_liczyc_ID = 2) Or (cmb_co_liczyc_ID = 7) Or (cmb_co_liczyc_ID = 8) Or (cmb_co_liczyc_ID = 9) Or (cmb_co_liczyc_ID = 13) Or (cmb_co_liczyc_ID = 14)) Then
            ch_StanMag.Enabled = True
            ch_StanMag.Text = "Il&ość dok."
            Select Case LId
                Case 0, 2, 7, 8, 9, 13, 14
                Case Else
                    ch_StanMag.Checked = False
            End Select
        Else
            ch_StanMag.Enabled = False
        End If

        If cmb_co_liczyc_ID = 5 Then
            lb_Sumowanie.Visible = False
            lk_sumowanie.Visible = False
            ch_PusteWiersze.Visible = False
            ch_PusteWiersze.Checked = False
            ch_rok_rok.Visible = False
            ch_koloruj.Visible = False

        Else
            lb_Sumowanie.Visible = True
            lk_sumowanie.Visible = True
            ch_PusteWiersze.Visible = If(cmb_co_liczyc_ID = 6, False, True)
            ch_rok_rok.Visible = True
            ch_koloruj.Visible = True

        End If

        If cmb_co_liczyc_ID = 4 Then
            pb_przeczytaj.Visible = True
        Else
            pb_przeczytaj.Visible = False
        End If

        If cmb_co_liczyc_ID = 7 Then
            num_PominProwizjeObrot.Visible = ch_prowizja.Checked
            ch_PominProwizjeObrot.Visible = ch_prowizja.Checked
        Else
            num_PominProwizjeObrot.Visible = False
            ch_PominProwizjeObrot.Visible = False
        End If

        ' Stock modes reset currency, issuer and account manager to "any" and disable their
        ' controls, because the stock query does not use documents.
        If cmb_co_liczyc_ID = 10 OrElse cmb_co_liczyc_ID = 11 Then
            ch_StanMag.Enabled = True
            ch_ilosci.Enabled = False
            ch_ilosci.Checked = False
            ch_koszt.Enabled = False
            ch_koszt.Checked = False
            ch_marza.Enabled = False
            ch_marza.Checked = False
            ch_zysk.Enabled = False
            ch_zysk.Checked = False
            ch_prowizja.Enabled = False
            ch_prowizja.Checked = False
            cmbM_waluta.WybierzOpcjeID(-1)
            lk_Waluta.Enabled = False
            lb_Waluta.Enabled = False
            lk_Waluta.Visible = False
            lb_Waluta.Visible = False
            lk_Platnosc.Enabled = False
            OpcWystawil.ZaznaczID(-1, True)
            lk_WystawilDok.Enabled = False
            lk_Dokumenty.Enabled = False
            lk_Dokumenty.Visible = False
            lb_Dokumenty.Visible = False



            OpcOpiekun.ZaznaczID(-1, True)
            lk_OpiekunKh.Enabled = False
        Else

            ch_ilosci.Enabled = True
            ch_koszt.Enabled = True
            ch_marza.Enabled = True
            ch_zysk.Enabled = True
            ch_prowizja.Enabled = True
            lk_Waluta.Enabled = True
            lb_Waluta.Enabled = True
            lk_Waluta.Visible = True
            lb_Waluta.Visible = True
            lk_Platnosc.Enabled = True
            lk_WystawilDok.Enabled = True
            lk_Dokumenty.Enabled = True
            lk_Dokumenty.Visible = True
            lb_Dokumenty.Visible = True

            lk_OpiekunKh.Enabled = True
            ch_PusteWiersze.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Saves the current choices as a template record. The new id is one above the highest, and
    ''' never below 15. A highest id of 0 gives 15, and 17 gives 18.
    ''' </summary>
    Private Sub bt_zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zapisz.Click

        Dim Name As String
        Dim nrrec As Integer = -1
        Dim LConf As Konfiguracja_RALSAZA

        If Liczone = True Then
            Call TipShowUni(bt_SaveExcel, ToolTip1, "Trwa liczenie", True, 1.5D)
            Exit Sub
        End If


        Name = InputBox("Podaj nazwę zestawiania do zapisania", "Zapis stanu zestawienia")

        If String.IsNullOrEmpty(Name) = False Then
            If sql_Select_Value(Myconn.SqlConn, True, nrrec, "SELECT MAX (konf_konfId) AS ID FROM dbo.ralsaza_konfiguracja WHERE konf_PrgId=" & ProgramNumer.ToString, "ID", "Błąd odczytu danych konfiguracji", Nothing, 1500, Nothing) = True AndAlso nrrec > -1 Then
                If nrrec < 15 Then
                    nrrec = 15
                Else
                    nrrec += 1
                End If

                ' Custom ranges are saved as "from|to" pairs joined by "%". A plain range is saved
                ' as a single pair.
                Dim LOkresStr As String
                If LOkres.PrzedzialDat = True Then

                    LOkresStr = ""
                    For Each PrzedzDat In LOkres.PrzedzialDatLst
                        LOkresStr += IIf(LOkresStr.Length > 0, "%", "") & dt2str(PrzedzDat.DataOd, Daty2StrEnum.Dt2StrPolska) & "|" & dt2str(PrzedzDat.DataDo, Daty2StrEnum.Dt2StrPolska)
                    Next
                Else
                    LOkresStr = dt2str(LOkres.DataOd, Daty2StrEnum.Dt2StrPolska) & "|" & dt2str(LOkres.DataDo, Daty2StrEnum.Dt2StrPolska)
                End If

                ' Picker selections are packed in a fixed order that bt_otworz unpacks by
                ' position: five counterparty-side lists, five item-side values and five
                ' period/other values.
                Dim krin_wystawil As String = Konfiguracja_RALSAZA.ZakodujParametry(OpcWystawil.ZaznaczoneIdStrToSplit)
                Dim krin_kh As String = Konfiguracja_RALSAZA.ZakodujParametry(OpcKhGrupa.ZaznaczoneIdStrToSplit, OpcKhCecha.ZaznaczoneIdStrToSplit, OpcMag.ZaznaczoneIdStrToSplit, OpcDokWybor.ZaznaczoneIdStrToSplit, OpcOpiekun.ZaznaczoneIdStrToSplit)
                Dim krin_tw As String = Konfiguracja_RALSAZA.ZakodujParametry(OpcTwGrupa.ZaznaczoneIdStrToSplit, OpcTwCecha.ZaznaczoneIdStrToSplit, cmb_miasto.Text.Trim, OpcWojewodztwo.ZaznaczoneIdStrToSplit, cmbM_waluta.WybranaNazwa)
                Dim pobr_ID As String = Konfiguracja_RALSAZA.ZakodujParametry(LOkresStr, OpcFirma.ZaznaczoneIdStrToSplit, If(CzyJestModel, OpcTwModel.ZaznaczoneIdStrToSplit, "-1"), OpcKategoria.ZaznaczoneIdStrToSplit, OpcTwRodzaj.ZaznaczoneIdStrToSplit)

                ' Templates are refused when any packed text exceeds the length limits checked
                ' here.
                If krin_kh.Length < 5000 AndAlso krin_tw.Length < 5000 AndAlso pobr_ID.Length < 5000 AndAlso krin_wystawil.Length < 255 Then

                    ' In template records VStrL8–VStrL10 hold filter data, unlike record 0, where
                    ' the same fields hold permissions and column lists.
                    LConf = New Konfiguracja_RALSAZA(Myconn.SqlConn, nrrec, ProgramNumer, Nothing) With {.VStr1 = Name,
                                                               .VStr2 = krin_wystawil,
                                                               .VStrL8 = krin_kh,
                                                               .VStrL9 = krin_tw,
                                                               .VStrL10 = pobr_ID,
                                                               .VBool1 = ch_Netto.Checked,
                                                               .VBool2 = ch_ilosci.Checked,
                                                               .VBool3 = ch_StanMag.Checked,
                                                               .VBool4 = ch_koszt.Checked,
                                                               .VBool5 = ch_marza.Checked,
                                                               .VBool6 = ch_zysk.Checked,
                                                               .VBool7 = ch_koloruj.Checked,
                                                               .VBool8 = ch_rok_rok.Checked,
                                                               .VBool9 = ch_PusteWiersze.Checked,
                                                               .VBool10 = ch_PominUslJedn.Checked}


                    ' VInt1 stores -3 for custom ranges, -2 for an open range, or the picker's
                    ' period kind.
                    If LOkres.PrzedzialDat = True Then
                        LConf.VInt1 = -3
                    ElseIf LOkres.DataDowolna Then
                        LConf.VInt1 = -2
                    Else
                        LConf.VInt1 = LOkres.WybranyRodzajOkresu
                    End If


                    LConf.VInt2 = cmbM_sumowanie.WybraneId
                    LConf.VInt3 = cmb_co_liczyc_ID
                    LConf.VInt4 = cmbM_firma.WybraneId
                    LConf.VInt5 = cmbM_PlatnoscDok.WybraneId
                    LConf.VInt6 = If(ch_PominZyskTransport.Checked, 1, 0)
                    LConf.VInt7 = num_PominPlatnoscDni.Value
                    LConf.VInt8 = cmbM_ZyskDok.WybraneId
                    LConf.VInt9 = num_ZyskPlatnoscDni.Value
                    LConf.VInt10 = cmbM_Okres.WybraneId

                    LConf.VMoney1 = If(ch_prowizja.Checked, cmbM_Prowizja.WybraneId, -1)
                    LConf.VMoney2 = num_ProwPrc.Value

                    ' Both status menus are packed into one number: item status id + 1 in the low
                    ' 4 bits and counterparty status id + 1 in the next 4. Item id 1 and
                    ' counterparty id 2 give 2 + 3 × 16 = 50.
                    LConf.VMoney3 = cmbM_TwAkt.WybraneId + 1 + (1 + cmbM_KhAkt.WybraneId) * 16
                    ' Fixed marker that bt_otworz checks before accepting a record as a template.
                    LConf.VMoney5 = 3081974

                    If LConf.WriteConfig(Nothing, Nothing) = False Then
                        blad("Błąd zapisu szablonu zestawienia", Nothing, Nothing, Nothing)
                        Exit Sub
                    End If

                    Call TipShowUni(bt_zapisz, "Zapisane", True, 1.5D)
                Else
                    blad("Bład zapisu szablonu. Zbyt dużo danych", Nothing, Nothing, Nothing)
                End If

            End If
        End If



    End Sub



    ''' <summary>
    ''' Delegates for calls that Invoke runs on the photo window's thread.
    ''' </summary>
    Public Delegate Sub DelegateBack()
    Public Delegate Sub DelegateClose()
    Public Delegate Sub DelegateFront()
    Public Delegate Sub DelegateSetProcent(twid As Integer, myConnSql As SqlConnection)

    ''' <summary>
    ''' Values match the sum-period menu ids that bt_wylicz_Click maps to them.
    ''' </summary>
    Public Enum OkresyEnum
        Brak = -2
        Dzien = 6

        Tydzien = 1
        Miesiac = 2
        Kwartal = 3
        PolRocze = 4
        Rok = 5
    End Enum

    Public Enum OkresyPodsumowanie
        BrakPodsumowania = 0
        PodsumowanieNaPoczatku = 1
        PodsumowanieNaKoncu = 2
    End Enum

    ''' <summary>
    ''' One period: position (Id), date range, caption and the OkresId sort key built by
    ''' PodajOkresy.
    ''' </summary>
    Public Structure OkresyStructure
        Public Id As Integer
        Public DataOd As Date
        Public DataDo As Date
        Public Nazwa As String
        Public OkresId As Decimal
    End Structure


    ''' <summary>
    ''' Writes the visible columns of dgvE to a new workbook with EPPlus. Row 1 holds headers, grid
    ''' rows follow from row 2, and the single totals row of dgvSuma comes last in bold. With 10
    ''' rows, data fills rows 2–11 and totals row 12. The column type is guessed from the column
    ''' name and decides format and width. Cell colours are copied when colouring is on.
    ''' </summary>
    Private Function ZapiszExcelZestawienieZSuma(dgvE As DataGridView, dgvSuma As DataGridView, FLN As IO.FileInfo) As Boolean
        Dim rtn As Boolean

        ' The totals grid must hold exactly one row, since it is written as the last line.
        If dgvSuma.Rows.Count <> 1 Then
            blad("Błąd z podsumowaniem zawiera więcej niż jeden wiersz", Nothing, Nothing, Nothing)
            Return False
        End If

        Try
            Dim twidthmax As Integer = 1
            Dim kolor As Boolean = ch_koloruj.Checked
            Dim pck As New ExcelPackage(FLN)
            Dim ws As ExcelWorksheet = pck.Workbook.Worksheets.Add("Arkusz1")
            Dim kol As Integer = 1

            ws.Row(1).Style.Font.Bold = True
            ws.Row(1).Style.VerticalAlignment = Style.ExcelVerticalAlignment.Center
            ws.Row(1).Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Center

            ws.Row(1).Height = 20

            ws.TabColor = Color.Black
            ws.DefaultRowHeight = 12
            If LOkres.PrzedzialDat Then
                pck.Workbook.Properties.Title = "Zestawienie Sprzedaży w okresach"
            Else
                pck.Workbook.Properties.Title = "Zestawienie Sprzedaży za okres:  " &
                   dt2str(LOkres.DataOd, Daty2StrEnum.Dt2StrPolska) &
                   " - " & dt2str(LOkres.DataDo, Daty2StrEnum.Dt2StrPolska)
            End If
            pck.Workbook.Properties.Author = "Zestawienia Sprzedaży dla Subiekta GT"
            pck.Workbook.Properties.Company = "Firma Przykładowa"
            Dim lmax As Integer = dgvE.Rows.Count() - 1
            For Each itm As DataGridViewColumn In dgvE.Columns
                If itm.Visible Then
                    Dim ColumnName As String = itm.Name
                    ws.Cells(1, kol).Value = itm.HeaderText

                    ' Columns named after text fields are written as text, date fields as
                    ' yyyy-MM-dd, user-defined numbers and document counts without decimals, and
                    ' everything else as amounts with two decimals.
                    If ColumnName.Contains("adr_") OrElse ColumnName.Contains("tw_") OrElse ColumnName.Contains("kh_") OrElse
                        ColumnName.Contains("pwd_Tekst") OrElse ColumnName.Contains("grt_") OrElse ColumnName.Contains("grk_") OrElse
                        ColumnName.Contains("mdt_") OrElse ColumnName.Contains("kat_Nazwa") OrElse ColumnName.Contains("bra_Nazwa") OrElse
                        ColumnName.Contains("reg_Nazwa") Then
                        ws.Column(kol).Style.Numberformat.Format = ("@")
                        ws.Column(kol).Width = 30
                    ElseIf ColumnName.Contains("dok_Data") OrElse ColumnName.Contains("pwd_Data") Then
                        ws.Column(kol).Style.Numberformat.Format = "yyyy-MM-dd"
                        ws.Column(kol).Width = 15
                        ws.Column(kol).Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Center
                    ElseIf ColumnName.Contains("pwd_Liczba") OrElse ColumnName.Contains("ildok") Then
                        ws.Column(kol).Style.Numberformat.Format = "#,##0"
                        ws.Column(kol).Width = 15
                    Else
                        ws.Column(kol).Style.Numberformat.Format = "#,##0.00"

                        If itm.HeaderText.Contains("Razem") Then
                            ws.Column(kol).Width = 20
                        Else
                            ws.Column(kol).Width = 15
                        End If
                        If (itm.HeaderText.Length) > twidthmax Then
                            twidthmax = itm.HeaderText.Length
                        End If
                    End If

                    ' The extra last index (lmax + 1) writes the totals row from dgvSuma under the
                    ' data.
                    For ii = 0 To lmax + 1
                        Dim row As DataGridViewRow
                        If ii <= lmax Then
                            row = dgvE.Rows(ii)
                        Else
                            row = dgvSuma.Rows.Item(0)
                        End If

                        If IsDBNull(row.Cells(ColumnName).Value) = False Then
                            If ColumnName.Contains("adr_") OrElse ColumnName.Contains("tw_") OrElse ColumnName.Contains("kh_") OrElse
                                ColumnName.Contains("pwd_Tekst") OrElse ColumnName.Contains("grt_") OrElse ColumnName.Contains("grk_") OrElse
                                ColumnName.Contains("mdt_") OrElse ColumnName.Contains("kat_Nazwa") OrElse ColumnName.Contains("bra_Nazwa") OrElse
                                ColumnName.Contains("reg_Nazwa") Then
                                Dim tmpTekst As String = CType(row.Cells(ColumnName).Value, String)
                                ws.Cells(ii + 2, kol).Value = tmpTekst
                            ElseIf ColumnName.Contains("dok_Data") OrElse ColumnName.Contains("pwd_Data") Then
                                Dim tmpData As Date = CType(row.Cells(ColumnName).Value, Date)
                                ws.Cells(ii + 2, kol).Value = tmpData
                            ElseIf ColumnName.Contains("pwd_Liczba") Then
                                Dim tmpInt As Integer = CType(row.Cells(ColumnName).Value, Integer)
                                ws.Cells(ii + 2, kol).Value = tmpInt
                            Else
                                Dim tmp As Decimal = CType(row.Cells(ColumnName).Value, Decimal)
                                ws.Cells(ii + 2, kol).Value = tmp
                            End If
                            If kolor Then
                                ' Only cells with an explicit background colour get a fill, so
                                ' uncoloured cells stay plain.
                                If row.Cells(ColumnName).Style.BackColor <> New Color Then
                                    ws.Cells(ii + 2, kol).Style.Fill.PatternType = Style.ExcelFillStyle.Solid
                                    ws.Cells(ii + 2, kol).Style.Fill.BackgroundColor.SetColor(row.Cells(ColumnName).Style.BackColor)
                                End If
                            End If
                        End If
                        If ii = lmax + 1 Then
                            ws.Cells(ii + 2, kol).Style.Font.Bold = True
                        End If
                    Next
                    kol += 1
                End If

            Next
            ' Headers longer than 15 characters among the amount columns make row 1 taller and
            ' wrapped.
            If twidthmax > 15 Then
                ws.Row(1).Height = 40
                ws.Row(1).Style.WrapText = True
            End If
            pck.Save()
            pck.Dispose()
            rtn = True
        Catch ex As Exception
            blad("Błąd zapisu pliku Excel", ex, Nothing, Nothing)
            rtn = False
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Reads an integer from the program's registry settings. A missing key returns -1999999999,
    ''' which the photo placement treats as unset.
    ''' </summary>
    Friend Shared Function GetRegData(ByVal RegName As String) As Integer
        Dim rcr As New RegistryConfiguration(Reg_Proj_XML, False)
        Dim i As Integer = rcr.ReadRegConfigKey(RegName, -1999999999)
        Return i
    End Function

    ''' <summary>
    ''' Writes an integer to the registry settings and always returns True.
    ''' </summary>
    Friend Shared Function SetRegData(ByVal RegName As String, ByVal Value As Integer) As Boolean
        Dim rtn As Boolean = True
        Dim rcw As New RegistryConfiguration(Reg_Proj_XML, False)
        rcw.WriteRegConfigKey(RegName, Value)
        Return rtn
    End Function
    ''' <summary>
    ''' Loads a saved template chosen in a dialog and restores every setting in the order it was
    ''' saved. It refuses records that are defaults, lack the marker or have lists of the wrong
    ''' length. Shorter option lists from older templates leave the newer pickers at "any".
    ''' </summary>
    Private Sub bt_otworz_Click(sender As Object, e As EventArgs) Handles bt_otworz.Click
        If Liczone Then
            TipShowUni(bt_SaveExcel, ToolTip1, "Trwa liczenie", True, 1.5)
            Exit Sub
        End If

        Dim fmw As New fm_OtworzSzablonZestawienia


        fmw.ShowDialog(Me)
        Dim id As Integer = fmw.IDKonfiguracji
        fmw.Close()
        fmw.Dispose()

        If id <= 0 Then
            Exit Sub
        End If

        Dim k As New Konfiguracja_RALSAZA(Myconn.SqlConn, id, ProgramNumer, Nothing)
        Dim sNum As Integer
        If k.DefaultData Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If

        If k.VMoney5 <> 3081974 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If
        Dim t As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStr2)

        Dim parFiltr As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStrL8)
        Dim parTW As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStrL9)
        Dim parOpcje As String() = Konfiguracja_RALSAZA.DekodujParametry(k.VStrL10)


        ' Counterparty and item lists must have five parts. The option list may have two to five,
        ' and the missing tail parts fall back to "any".
        If parFiltr.Length <> 5 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If
        If parTW.Length <> 5 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If
        If parOpcje.Length <> 2 And parOpcje.Length <> 3 And parOpcje.Length <> 4 And parOpcje.Length <> 5 Then
            TipShowUni(bt_otworz, "Błędny szablon", True, 1.5)
            Exit Sub
        End If

        cmbM_sumowanie.WybierzOpcjeID(k.VInt2)

        ' The mode is set directly and then selected in the menu (id = mode + 1), which runs its
        ' change handler.
        cmb_co_liczyc_ID = k.VInt3
        cmbM_CoLiczyc.WybierzOpcjeID(cmb_co_liczyc_ID + 1)

        cmbM_firma.WybierzOpcjeID(k.VInt4)

        ' Out-of-range ids fall back to option 1, and day counts outside 0–999 to 0.
        If k.VInt5 < 1 Or k.VInt5 > 3 Then
            cmbM_PlatnoscDok.WybierzOpcjeID(1)
            num_PominPlatnoscDni.Value = 0
        Else
            cmbM_PlatnoscDok.WybierzOpcjeID(k.VInt5)
            num_PominPlatnoscDni.Value = If(k.VInt7 <= 999 AndAlso k.VInt7 >= 0, k.VInt7, 0)
        End If

        If k.VInt10 < 1 Or k.VInt10 > 3 Then
            cmbM_Okres.WybierzOpcjeID(1)
        Else
            cmbM_Okres.WybierzOpcjeID(k.VInt10)
        End If

        If k.VInt8 < 1 Or k.VInt8 > 3 Then
            cmbM_ZyskDok.WybierzOpcjeID(1)
            num_ZyskPlatnoscDni.Value = 0
        Else
            cmbM_ZyskDok.WybierzOpcjeID(k.VInt8)
            num_ZyskPlatnoscDni.Value = If(k.VInt9 <= 999 AndAlso k.VInt9 >= 0, k.VInt9, 0)
        End If

        ch_PominZyskTransport.Checked = If(k.VInt6 > 0, True, False)


        OpcKhGrupa.ZaznaczID(parFiltr(0))
        OpcKhCecha.ZaznaczID(parFiltr(1))
        OpcMag.ZaznaczID(parFiltr(2))
        OpcDokWybor.ZaznaczID(parFiltr(3))

        OpcOpiekun.ZaznaczID(parFiltr(4))


        OpcTwGrupa.ZaznaczID(parTW(0))
        OpcTwCecha.ZaznaczID(parTW(1))
        If CzyJestModel Then
            If parOpcje.Length > 2 Then
                OpcTwModel.ZaznaczID(parOpcje(2))
            Else
                OpcTwModel.ZaznaczID(-1, True)
            End If
        End If

        If parOpcje.Length >= 4 Then
            OpcKategoria.ZaznaczID(parOpcje(3))
        Else
            OpcKategoria.ZaznaczID(-1, True)
        End If


        If parOpcje.Length = 5 Then
            OpcTwRodzaj.ZaznaczID(parOpcje(4))
        Else
            OpcTwRodzaj.ZaznaczID(-1, True)
        End If


        cmb_miasto.Text = parTW(2).Trim


        OpcWojewodztwo.ZaznaczID(parTW(3))
        cmbM_waluta.WybierzOpcjeNazwa(parTW(4))

        If t.Length = 1 Then
            If t(0).Length > 0 Then
                OpcWystawil.ZaznaczID(t(0))
            Else
                OpcWystawil.ZaznaczID(-1, True)
            End If
        Else
            OpcWystawil.ZaznaczID(-1, True)
        End If

        ' Commission ids 1 to 4 re-enable commission. Percentages outside 0–999 become 0.
        If k.VMoney1 > 0 AndAlso k.VMoney1 < 5 Then
            cmbM_Prowizja.WybierzOpcjeID(CType(k.VMoney1, Int32))

            ch_prowizja.Checked = True
            If k.VMoney2 >= 0 AndAlso k.VMoney2 < 1000 Then
                num_ProwPrc.Value = k.VMoney2
            Else
                num_ProwPrc.Value = 0
            End If
        Else
            ch_prowizja.Checked = False
            cmbM_Prowizja.WybierzOpcjeID(1)
            num_ProwPrc.Value = 0
        End If


        ' Unpacks the status number saved as VMoney3. For 50: 50 And 15 = 2, minus 1 gives item
        ' status 1; 50 And 240 = 48, / 16 = 3, minus 1 gives counterparty status 2. A nibble of 0
        ' decodes to -1 and restores the "any" option.
        If k.VMoney3 > 0 Then
            sNum = ((CType(k.VMoney3, Int64) And 15) - 1)
            If sNum >= -1 And sNum <= 2 Then
                If sNum = -1 Then
                    cmbM_TwAkt.WybierzDowolny()
                Else
                    cmbM_TwAkt.WybierzOpcjeID(sNum)
                End If
            End If

            sNum = ((CType(k.VMoney3, Int64) And 240) / 16) - 1
            If sNum >= -1 And sNum <= 2 Then
                If sNum = -1 Then
                    cmbM_KhAkt.WybierzDowolny()
                Else
                    cmbM_KhAkt.WybierzOpcjeID(sNum)
                End If
            End If
        Else

            cmbM_KhAkt.WybierzDowolny()
            cmbM_TwAkt.WybierzDowolny()
        End If

        Dim tOkresy As String() = parOpcje(0).Split("%"c)

        OpcFirma.ZaznaczID(parOpcje(1))
        ' -3 rebuilds the custom-range list from the "%"-separated pairs, and -2 sets an open
        ' range.
        If k.VInt1 = -3 Then
            LOkres.PrzedzialDatLst.Clear()

            For Each sOkres In tOkresy
                Dim tDaty() As String = sOkres.Split("|"c)
                If tDaty.Length = 2 Then
                    Dim DataOd As Date = Str2Date(tDaty(0), Str2DateEnum.BrakWyboru)
                    Dim DataDo As Date = Str2Date(tDaty(1), Str2DateEnum.BrakWyboru)
                    LOkres.PrzedzialDatLst.Add(New strPrzedzialDat(DataOd, DataDo))
                End If
            Next
            LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.PrzedzialDat, Date.MinValue, Date.MinValue)

        ElseIf k.VInt1 = -2 Then
            LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.Nieokreslony, Date.MinValue, Date.MinValue)
        Else


            If tOkresy.Length = 1 Then
                Dim tDaty() As String = tOkresy(0).Split("|"c)
                If tDaty.Length = 2 Then
                    Dim DataOd As Date = Str2Date(tDaty(0), Str2DateEnum.BrakWyboru)
                    Dim DataDo As Date = Str2Date(tDaty(1), Str2DateEnum.BrakWyboru)
                    If k.VInt1 < 0 Then k.VInt1 = enumWyborDatyOkresyZst.Nieokreslony
                    ' Start 1900-01-01 or end 2099-12-31 mark an open range, so the picker shows
                    ' it as undefined.
                    If DataOd = New Date(1900, 1, 1) Or DataDo = New Date(2099, 12, 31) Then k.VInt1 = enumWyborDatyOkresyZst.Nieokreslony
                    LOkres.ZmienOkresWyswietlany(CType(k.VInt1, enumWyborDatyOkresyZst), DataOd, DataDo)
                End If
            Else
                LOkres.ZmienOkresWyswietlany(enumWyborDatyOkresyZst.Nieokreslony, Date.MinValue, Date.MinValue)
            End If
        End If
        ch_Netto.Checked = k.VBool1
        ch_ilosci.Checked = k.VBool2

        ' Permission checks run before the cost-related boxes are restored, so boxes the user may
        ' not use stay disabled and are skipped below.
        SprawdzUzytkownikKoszty()
        SprawdzUzytkownikOpiekun()
        SprawdzUzytkownikWystawca()

        Application.DoEvents()

        If ch_StanMag.Enabled Then
            ch_StanMag.Checked = k.VBool3
        End If
        If ch_koszt.Enabled Then
            ch_koszt.Checked = k.VBool4
        End If
        If ch_marza.Enabled Then
            ch_marza.Checked = k.VBool5
        End If
        If ch_zysk.Enabled Then
            ch_zysk.Checked = k.VBool6
        End If
        ch_koloruj.Checked = k.VBool7
        ch_rok_rok.Checked = k.VBool8
        ch_PusteWiersze.Checked = k.VBool9
        ch_PominUslJedn.Checked = k.VBool10
        ' Re-runs the panel handlers so the profit and commission panels match the restored boxes.
        ch_zysk_CheckedChanged(Nothing, Nothing)
        ch_marza_CheckedChanged(Nothing, Nothing)
        ch_prowizja_CheckedChanged(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Asks for a file name and deletes an existing file first, so EPPlus creates a new workbook
    ''' instead of opening the old one. Then it writes the grid and its totals.
    ''' </summary>
    Private Sub bt_SaveExcel_Click(sender As Object, e As EventArgs) Handles bt_SaveExcel.Click
        Dim sfd As SaveFileDialog
        Dim fln As FileInfo
        Dim uu As String = ""
        If Liczone Then
            TipShowUni(bt_SaveExcel, ToolTip1, "Trwa liczenie", True, 1.5)
            Exit Sub
        End If

        Try
            sfd = New SaveFileDialog
            sfd.Filter = "Pliki EXCEL (*.xlsx)|*.xlsx|Wszystkie pliki (*.*)|*.*"
            sfd.CheckFileExists = False
            sfd.CheckPathExists = True
            sfd.DefaultExt = ".xlsx"
            sfd.OverwritePrompt = True
            sfd.SupportMultiDottedExtensions = True
            sfd.ValidateNames = True
            sfd.FilterIndex = 1
            sfd.RestoreDirectory = True
            sfd.Title = "Wybierz plik Excel do zapisu danych zestawienia"

            If sfd.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If

            fln = New FileInfo(sfd.FileName.Trim)
            If fln.Exists Then
                fln.Delete()
            End If
        Catch ex As Exception
            blad("Błąd wyboru pliku Excel", ex, Nothing, Nothing)
            Exit Sub
        End Try
        If dgv.DataSource IsNot Nothing And dgv2.DataSource IsNot Nothing And DTwynik.Rows.Count > 0 And razem.Rows.Count > 0 Then

            If String.IsNullOrEmpty(DTwynik.DefaultView.RowFilter) = False Then
                uu = DTwynik.DefaultView.RowFilter
                DTwynik.DefaultView.RowFilter = Nothing
                ' Lifting the filter rebuilds the grid rows, so colours are applied again before
                ' export and again after the filter returns.
                If ch_koloruj.Checked Then dgv_AfterSort(Nothing, Nothing)
            End If
            TipShowUni(bt_SaveExcel, ToolTip1, If(ZapiszExcelZestawienieZSuma(dgv, dgv2, fln) = True, "Zapisano plik", "Błąd zapisu pliku Excela"), True, 1.5)

            If String.IsNullOrEmpty(uu) = False Then
                DTwynik.DefaultView.RowFilter = uu
                If ch_koloruj.Checked Then dgv_AfterSort(Nothing, Nothing)
            End If
        Else
            TipShowUni(bt_SaveExcel, ToolTip1, "Nie ma co kopiować", True, 1.5)
        End If

    End Sub

    ''' <summary>
    ''' The profit panel shows when profit or margin is ticked and both boxes are enabled. The
    ''' skip-transport option appears only when konf.VInt1 names a feature; otherwise it is also
    ''' unticked.
    ''' </summary>
    Private Sub ch_marza_CheckedChanged(sender As Object, e As EventArgs) Handles ch_marza.CheckedChanged
        If (ch_marza.Checked OrElse ch_zysk.Checked) AndAlso ch_marza.Enabled AndAlso ch_zysk.Enabled Then
            lb_ZyskPlatnosc.Visible = True
            ch_PominUslJedn.Visible = True

            If konf.VInt1 > 0 Then
                ch_PominZyskTransport.Visible = True
            Else
                ch_PominZyskTransport.Visible = False
                ch_PominZyskTransport.Checked = False
            End If

            lk_ZyskPlatnosc.Visible = True
            num_ZyskPlatnoscDni.Visible = If(cmbM_ZyskDok.WybraneId = 3, True, False)
        Else
            ch_PominUslJedn.Visible = False
            ch_PominZyskTransport.Visible = False
            lk_ZyskPlatnosc.Visible = False
            num_ZyskPlatnoscDni.Visible = False
            lb_ZyskPlatnosc.Visible = False
        End If
        PanelZOrder()
    End Sub

    Private Sub ch_zysk_CheckedChanged(sender As Object, e As EventArgs) Handles ch_zysk.CheckedChanged
        ch_marza_CheckedChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' OK applies the text filter in mode 1. In mode 2 it confirms the typed counterparty, unless
    ''' the box is read-only.
    ''' </summary>
    Private Sub bt_left_filtr_ok_Click(sender As Object, e As EventArgs) Handles bt_left_filtr_ok.Click
        Select Case RodzajF8


            Case 1
                left_szukaj_filtr()
            Case 2
                If tx_left_filtr.ReadOnly = False Then
                    iKh.ZatwierdzWyborFirmyPoEnter()
                End If
        End Select

    End Sub

    Private Sub bt_left_filtr_Click(sender As Object, e As EventArgs) Handles bt_left_filtr_cancel.Click
        F8_OFF()

    End Sub


    ''' <summary>
    ''' Hides the F8 bar and restores the account-manager controls. It records the closing time for
    ''' F8_ON's one-second guard. Mode 1 clears the grid filter, because the pattern was just
    ''' emptied; mode 2 ends the search helper.
    ''' </summary>
    Friend Sub F8_OFF()
        tx_left_filtr.Text = ""
        left_filtr_f8 = ""
        lb_left_filtr.Visible = False
        tx_left_filtr.Visible = False
        bt_left_filtr_cancel.Visible = False
        bt_left_filtr_ok.Visible = False

        lb_opiekun.Visible = True
        lk_OpiekunKh.Visible = True

        DtF8Off = Date.UtcNow
        Select Case RodzajF8
            Case 1
                ustaw_filtr()
                dgv.Focus()
                lk_Kontrahent.Visible = True
            Case 2
                iKh.Zakoncz(False)
                sb_nazwa.Visible = False
                lk_Kontrahent.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' In filter mode, Enter applies the text, and Escape or F8 closes the bar.
    ''' </summary>
    Private Sub tx_left_filtr_keydown(sender As Object, e As KeyEventArgs) Handles tx_left_filtr.KeyDown
        If RodzajF8 = 1 Then


            If e.KeyCode = Keys.Enter Then
                left_szukaj_filtr()
                Exit Sub
            End If
            If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.F8 Then
                e.SuppressKeyPress = False
                F8_OFF()
                Exit Sub
            End If
        End If
    End Sub


    Private Sub left_szukaj_filtr()

        Select Case RodzajF8
            Case 1
                ' The text is wrapped for LIKE, so "abc" becomes "%abc%" and matches anywhere in
                ' the field.
                left_filtr_f8 = "%" & tx_left_filtr.Text.Trim & "%"
                ustaw_filtr()
                dgv.Focus()


        End Select
    End Sub

    ''' <summary>
    ''' Filters DTwynik's view on symbol, name, address or description with the F8 pattern, or
    ''' removes the filter when the pattern is empty. Colours are re-applied because the visible
    ''' rows change.
    ''' </summary>
    Private Sub ustaw_filtr()
        If dgv.DataSource IsNot Nothing Then
            If String.IsNullOrEmpty(left_filtr_f8.Trim) = False Then
                DTwynik.DefaultView.RowFilter = "adr_symbol LIKE '" & str2sql(left_filtr_f8) & "' OR adr_nazwa LIKE '" & str2sql(left_filtr_f8) & "' OR adr_adres LIKE '" & str2sql(left_filtr_f8) & "' OR adr_opis LIKE '" & str2sql(left_filtr_f8) & "'"

            Else
                DTwynik.DefaultView.RowFilter = Nothing

            End If
            If ch_koloruj.Checked Then dgv_AfterSort(Nothing, Nothing)
        End If
    End Sub

    Private Sub F8FiltrDanychToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles F8FiltrDanychToolStripMenuItem.Click
        RodzajF8 = 1
        F8_ON()
    End Sub

    Private Sub bt_kh_add_Click(sender As Object, e As EventArgs) Handles bt_kh_add.Click
        RodzajF8 = 2
        F8_ON()
    End Sub


    ''' <summary>
    ''' F2 in the search box opens the full counterparty list. The symbol of the last returned entry
    ''' goes back to the helper, and an empty list gives an empty string.
    ''' </summary>
    Public Sub PoF2(ByRef oKh As String) Handles iKh.PoF2
        Dim lll As List(Of GT_KhList.StrKhResult) = GT_KhList.GTKhListInit(Me, Myconn.SqlConn, GT_KhList.RodzajKontrahentowEnum.OdbirocyDostawcy, False, False, False, True, True, True, True, "", Nothing, False, "dowolny", False)
        If lll.Count > 0 Then
            For Each itm In lll
                oKh = itm.khSymbol
            Next
        Else
            oKh = ""
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Adds the found counterparty to the firm picker. The positive ids already chosen are kept and
    ''' the new id is appended, which also drops "any" (-1). The bar closes on success, and a zero
    ''' id or a failed selection shows a "not found" tip.
    ''' </summary>
    Public Sub PoEnter(oKh As String, oKhId As Integer) Handles iKh.PoWstepnymWybraniuKhEnter
        Dim b1 As Boolean = False

        Dim t(-1) As Integer
        If oKhId > 0 Then

            For Each ii As Integer In OpcFirma.ZaznaczoneID
                If ii > 0 Then
                    Dim tmp = t.Length
                    Array.Resize(t, tmp + 1)
                    t(tmp) = ii
                End If
            Next
            Dim tmp2 = t.Length
            Array.Resize(t, tmp2 + 1)
            t(tmp2) = oKhId
            b1 = OpcFirma.ZaznaczID(t)

            F8_OFF()
        End If

        If b1 = False Then
            TipShowUni(tx_left_filtr, ToolTip1, "Nie ma kontrahenta o takim kodzie", True, 1.5)
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Resets the firm picker to "any".
    ''' </summary>
    Private Sub bt_kh_clear_Click(sender As Object, e As EventArgs) Handles bt_kh_clear.Click
        OpcFirma.ZaznaczID(-1, True)
    End Sub


End Class

''' <summary>
''' One custom date range, as stored in the period picker's list and rebuilt from templates. Omitted
''' arguments leave Date.MinValue.
''' </summary>
Public Class strPrzedzialDat
    Public DataOd, DataDo As Date

    Public Sub New(Optional LDataOd As Date = Nothing, Optional LDataDo As Date = Nothing)

        DataOd = LDataOd
        DataDo = LDataDo
    End Sub
End Class
