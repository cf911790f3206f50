' Turns a LinkLabel into a multi-choice picker. One of the Init overloads fills an internal table
' with the columns Id, Nazwa and TekstLinka, optionally led by an "any" row with id -1 and a
' "none" row with id 0. The chosen ids live in LrWybraneId. Every change to the selection, whether
' from code or from the dialog opened by clicking the link, goes through SprawdzIstnienieId to
' drop duplicates and unknown ids, then through ZrobTekstLinka to redraw the link text and
' tooltip. Most readers return Nothing, empty or False until Init succeeds and again after
' Zakoncz.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data.SqlClient
Public Class Wybor_Opcji_Dok

    Private lnk As LinkLabel = Nothing
    ''' <summary>
    ''' Option rows in display order; rebuilt by every Init call and passed to the selection dialog
    ''' as the same table object.
    ''' </summary>
    Private DTDaneOpcji As New DataTable
    ''' <summary>
    ''' Set from the result of Init and cleared by Zakoncz; most members check it before touching
    ''' the table or the selection.
    ''' </summary>
    Private LInited As Boolean = False
    Private StrNazwaOkna As String
    ''' <summary>
    ''' Column names used to read ids, names and link texts from DTDaneOpcji. The data-table and
    ''' array overloads fix them to ID, Nazwa and TekstLinka, while the SQL overload takes the first
    ''' two from the query result.
    ''' </summary>
    Private StrIDPole As String
    Private StrNazwaPole As String
    Private StrLinkTekst As String

    Private LBOpcjaDowolny As Boolean
    Private LBOpcjaBrak As Boolean

    ''' <summary>
    ''' Selected ids in selection order; -1 stands for the "any" row and 0 for the "none" row.
    ''' </summary>
    Private LrWybraneId As New List(Of Integer)
    Private TTTip As ToolTip
    Private StrPoleNazwyLink As String = Nothing
    Private PierwotnyTekstLinka As String = ""

    Private ProcToRunAfterClick As EventHandler = Nothing
    ''' <summary>
    ''' Font size handed to the dialog; it stays -1 unless an Init call asks for the link's font
    ''' size.
    ''' </summary>
    Private LCzcionkaLinku As Single = -1

    ''' <summary>
    ''' When True, the link text joins items with "," instead of ", ".
    ''' </summary>
    Public TekstLinkaBezSpacji As Boolean = False

    Public Event PoZmianieWyboruOpcji()

    Public ReadOnly Property Zainicjowany As Boolean
        Get
            Return LInited
        End Get
    End Property

    Public Property MaxIloscPozycji As Integer = 0
    Public ReadOnly Property IsDowolneChecked As Boolean
        Get
            IsDowolneChecked = False
            If LInited = True Then
                ' Only the id -1 counts, so "any" reads as checked only while that row itself is
                ' selected, not when every concrete row is.
                IsDowolneChecked = LrWybraneId.Contains(-1)
            End If
        End Get
    End Property
    Public ReadOnly Property IsBrakChecked As Boolean
        Get
            IsBrakChecked = False
            If LInited = True Then
                IsBrakChecked = LrWybraneId.Contains(0)
            End If
        End Get
    End Property
    ' ----------------------- Zwraca czy element o id jest ustawiony na łatce -----------------------------------------------------
    Default Public ReadOnly Property CzyJestWybraneId(Id As Integer) As Boolean
        Get
            If LInited = True Then
                ' Default property, so Wybor(5) is True only when id 5 is currently selected and
                ' the object is initialised.
                CzyJestWybraneId = LrWybraneId.Contains(Id)
            Else
                CzyJestWybraneId = False
            End If

        End Get
    End Property

    ' Zwraca zdefinowane id
    Public ReadOnly Property ZaznaczoneID As Integer()
        Get
            If LInited = True Then
                Return LrWybraneId.ToArray
            Else
                Return Nothing
            End If

        End Get
    End Property
    ' Zwraca wybrane nazwy
    Public ReadOnly Property ZaznaczoneNazwy As String()
        Get
            Dim lr As New List(Of String)

            If LInited = True Then
                ' Walks the table rather than the selection, so names come out in table order:
                ' with rows 5 and 7, selecting 7 and then 5 still yields the name of 5 first.
                For Each dtr As DataRow In DTDaneOpcji.Rows
                    If LrWybraneId.Contains(dtr.Item(StrIDPole)) = True Then
                        lr.Add(dtr.Item(StrNazwaPole).ToString)
                    End If
                Next
                Return lr.ToArray
            Else
                Return Nothing
            End If

        End Get
    End Property

    ' Zwraca id pozycji do wstawienia do SQL
    Public ReadOnly Property ZaznaczoneIdSQLStr As String
        Get
            ' Unlike most readers, this one does not test LInited. With no selection it yields an
            ' empty text, and with ids 3 and 8 it yields "3, 8".
            Dim Id As String = ""

            For Each i As Integer In LrWybraneId
                Id += IIf(Id.Length = 0, "", ", ") & i.ToString
            Next

            Return Id
        End Get
    End Property

    'Zwraca id wszystkich par do wstawienia do SQL
    Public ReadOnly Property WszystkieIdSQLStr As String
        Get
            Dim Id As String = ""
            If LInited = True Then

                For i As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                    Id += IIf(Id.Length = 0, "", ", ") + DTDaneOpcji.Rows(i).Item(StrIDPole).ToString
                Next
            End If
            Return Id
        End Get
    End Property
    Public ReadOnly Property WszystkieID As Integer()
        Get
            Dim id As Integer() = {}
            If LInited = True Then

                For i As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                    Array.Resize(id, i + 1)
                    id(i) = DTDaneOpcji.Rows(i).Item(StrIDPole)
                Next
            End If
            Return id
        End Get
    End Property

    Public ReadOnly Property WszystkieIdStrToSplit As String
        Get
            Dim Id As String = ""

            For i As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                ' Items are separated by Chr(253) so that Str2Id, Str2LId and Str2IdSQL can split
                ' the result back.
                Id += IIf(Id.Length = 0, "", Chr(253)) + DTDaneOpcji.Rows(i).Item(StrIDPole).ToString

            Next

            Return Id
        End Get
    End Property
    Public ReadOnly Property ZaznaczoneIdStrToSplit As String
        Get
            Dim Id As String = ""

            For Each i As Integer In LrWybraneId
                Id += IIf(Id.Length = 0, "", Chr(253)) & i.ToString
            Next

            Return Id
        End Get
    End Property

    ''' <summary>
    ''' WedlugNazwyDoLinka reads the link-text column instead of the name column; values are trimmed
    ''' and listed in table order.
    ''' </summary>
    Public ReadOnly Property ZaznaczoneNazwyStrToSplit(Optional WedlugNazwyDoLinka As Boolean = False) As String
        Get
            Dim Nazwa As String = ""
            Dim StrNazDoCalosci As String

            If WedlugNazwyDoLinka = True Then
                StrNazDoCalosci = StrPoleNazwyLink
            Else
                StrNazDoCalosci = StrNazwaPole
            End If

            For Each dtr As DataRow In DTDaneOpcji.Rows
                If LrWybraneId.Contains(dtr.Item(StrIDPole)) = True Then
                    Nazwa += IIf(Nazwa.Length > 0, Chr(253), "") & dtr.Item(StrNazDoCalosci).ToString.Trim
                End If
            Next

            Return Nazwa
        End Get
    End Property

    Public ReadOnly Property LinkTekst As String
        Get
            If LInited = True Then
                Return StrLinkTekst
            Else
                Return ""
            End If
        End Get
    End Property

    ' Pobiera tabele z kompletem danych opcji (ID, Nazwa)
    Public ReadOnly Property DT_DaneOpcji As DataTable
        Get
            If LInited = True Then
                Return DTDaneOpcji
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property Visible As Boolean
        Get
            ' lnk is assigned by Init, so this property needs a prior Init call.
            Return lnk.Visible
        End Get
        Set(value As Boolean)
            lnk.Visible = value
        End Set
    End Property

    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, DtOpcjeWyboru As DataTable, NazwaPolaId As String, NazwaPolaOpcji As String, Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        ' Copies each row into a StrDaneOpcjiPozycje with an empty link name, so the array
        ' overload falls back to the plain name for the link text.
        Dim StrDane(-1) As Wybor_Opcji.StrDaneOpcjiPozycje

        Try
            For i As Integer = 0 To DtOpcjeWyboru.Rows.Count - 1
                Array.Resize(StrDane, i + 1)
                StrDane(i) = New Wybor_Opcji.StrDaneOpcjiPozycje(DtOpcjeWyboru.Rows(i).Item(NazwaPolaId), DtOpcjeWyboru.Rows(i).Item(NazwaPolaOpcji), "")
            Next
            Init = Init(LinkLabelWinForm, NazwaOkna, StrDane, OpcjaDowolna, NazwaOpcjiDowolna, OpcjaBrak, TTToolTip, CzcionkaLinku)
        Catch ex As Exception
            ' Any failure while reading the rows, for example a missing column, is reported
            ' through Wspolne_RALSAZA.blad, and Init returns False.
            Wspolne_RALSAZA.blad("Błąd inicjalizacji " + LinkLabelWinForm.Name, ex, Nothing, Nothing)
            Init = False
        End Try

    End Function
    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, OpcjeWyboru As List(Of Wybor_Opcji.StrDaneOpcjiPozycje), Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        Init = Init(LinkLabelWinForm, NazwaOkna, OpcjeWyboru.ToArray, OpcjaDowolna, NazwaOpcjiDowolna, OpcjaBrak, TTToolTip, CzcionkaLinku)
    End Function

    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, OpcjeWyboru() As Wybor_Opcji.StrDaneOpcjiPozycje, Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        Dim Wyn As Boolean = False

        ' Without the flag, LCzcionkaLinku keeps its previous value, which is -1 on a fresh
        ' object.
        If CzcionkaLinku = True Then LCzcionkaLinku = LinkLabelWinForm.Font.Size

        LBOpcjaDowolny = OpcjaDowolna
        LBOpcjaBrak = OpcjaBrak
        StrNazwaOkna = NazwaOkna
        If TTToolTip IsNot Nothing Then TTTip = TTToolTip
        PierwotnyTekstLinka = LinkLabelWinForm.Text

        ' The table is cleared down to its schema so that repeated Init calls start from an empty
        ' column set.
        DTDaneOpcji.Clear()
        DTDaneOpcji.Rows.Clear()
        DTDaneOpcji.Columns.Clear()
        DTDaneOpcji.Columns.Add("Id", Type.GetType("System.Int32"))
        DTDaneOpcji.Columns.Add("Nazwa", Type.GetType("System.String"))
        DTDaneOpcji.Columns.Add("TekstLinka", Type.GetType("System.String"))

        ' The column was added as "Id"; DataTable column lookup falls back to a case-insensitive
        ' match, so "ID" finds it.
        StrIDPole = "ID"
        StrNazwaPole = "Nazwa"
        StrPoleNazwyLink = "TekstLinka"

        ' The special rows are added first, giving the order -1, 0, then the caller's items.
        If OpcjaDowolna Then
            Dim dr As DataRow
            dr = DTDaneOpcji.NewRow
            dr.Item("ID") = -1
            dr.Item("Nazwa") = "(" + NazwaOpcjiDowolna + ")"
            dr.Item("TekstLinka") = "(" + NazwaOpcjiDowolna + ")"
            DTDaneOpcji.Rows.Add(dr)
        End If

        If OpcjaBrak = True Then
            Dim dr As DataRow
            dr = DTDaneOpcji.NewRow
            dr.Item("ID") = 0
            dr.Item("Nazwa") = "(brak)"
            dr.Item("TekstLinka") = "(brak)"
            DTDaneOpcji.Rows.Add(dr)
        End If
        Dim sw As Wybor_Opcji.StrDaneOpcjiPozycje
        For Each sw In OpcjeWyboru
            Dim dr As DataRow
            dr = DTDaneOpcji.NewRow
            dr.Item("ID") = sw.OpcId
            dr.Item("Nazwa") = sw.OpcNazwa
            ' A blank link name makes the link show the regular name.
            If String.IsNullOrEmpty(sw.OpcLinkNazwa.Trim) Then
                dr.Item("TekstLinka") = sw.OpcNazwa
            Else
                dr.Item("TekstLinka") = sw.OpcLinkNazwa
            End If
            DTDaneOpcji.Rows.Add(dr)
        Next

        lnk = LinkLabelWinForm
        ' Removing the handler before adding it keeps exactly one handler attached when Init runs
        ' more than once on the same label.
        RemoveHandler lnk.LinkClicked, AddressOf lnk_click
        AddHandler lnk.LinkClicked, AddressOf lnk_click

        ' A fresh selection starts at "any" when that row exists; otherwise it starts empty.
        If OpcjaDowolna = True Then
            LrWybraneId.Clear()
            LrWybraneId.Add(-1)
        Else
            LrWybraneId.Clear()
        End If

        ' The text is built before UstawLinka fixes the maximum width, and LInited becomes True
        ' only after both steps.
        ZrobTekstLinka()
        Wyn = True
        UstawLinka()

        Init = Wyn
        LInited = Wyn

    End Function

    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, SqlConn As SqlConnection, SqlString As String, Optional SqlNameSort As Boolean = False, Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional PoleNazwyDoLinka As String = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        Dim Wyn As Boolean = False
        Dim TmpDT As New DataTable
        Dim SqlTmp As String

        If CzcionkaLinku = True Then LCzcionkaLinku = LinkLabelWinForm.Font.Size

        StrNazwaOkna = NazwaOkna
        LBOpcjaDowolny = OpcjaDowolna
        LBOpcjaBrak = OpcjaBrak
        If TTToolTip IsNot Nothing Then TTTip = TTToolTip
        ' Test czy połączenie do bazy jest otwarte, jeżeli nie to je otworz
        Try
            ' A connection that cannot be opened makes Init return False without touching the
            ' table, the link or LInited.
            If SqlConn.State <> ConnectionState.Open Then
                SqlConn.Open()
            End If
        Catch ex As Exception
            Init = False
            Exit Function
        End Try


        PierwotnyTekstLinka = LinkLabelWinForm.Text

        ' This first query runs only to learn the column names: column 0 becomes the id and column
        ' 1 the name. Its rows are discarded.
        If Wspolne_RALSAZA.sql_Select(SqlConn, True, TmpDT, SqlString, "Błąd odczytu danych dla opcji " + NazwaOkna, Nothing, 1500, Nothing) = True Then

            StrIDPole = TmpDT.Columns(0).ColumnName
            StrNazwaPole = TmpDT.Columns(1).ColumnName
            If String.IsNullOrEmpty(PoleNazwyDoLinka) Then
                StrPoleNazwyLink = StrNazwaPole.Trim
            Else
                StrPoleNazwyLink = PoleNazwyDoLinka.Trim
            End If

            ' The caller's query is wrapped so that the chosen link-text column appears under the
            ' alias TekstLinka and the special rows can be joined with UNION.
            SqlTmp = "SELECT * FROM (SELECT " + StrIDPole + "," + StrNazwaPole + ", " + StrPoleNazwyLink + " as TekstLinka FROM (" + SqlString + ") AS GTMP"

            If OpcjaDowolna = True Then
                ' Single quotes in the "any" label are doubled so the literal stays a valid SQL
                ' string.
                SqlTmp += " UNION SELECT -1, '(" + NazwaOpcjiDowolna.Trim.Replace("'", "''") + ")', '(" + NazwaOpcjiDowolna.Trim.Replace("'", "''") + ")'"
            End If

            If OpcjaBrak = True Then
                SqlTmp += "  UNION SELECT 0, '(brak)', '(brak)' "
            End If

            ' Ids at or below zero sort by their own value and all others by 1, so ids -1, 0, 5, 7
            ' get the keys -1, 0, 1, 1. That puts "any" first, then "none", then the rest, ordered
            ' by name when SqlNameSort is set.
            SqlTmp += ") GT ORDER BY CASE WHEN " + StrIDPole + "<=0 THEN " + StrIDPole + " ELSE 1 END"

            If SqlNameSort = True Then
                SqlTmp += ", " + StrNazwaPole
            End If

            If Wspolne_RALSAZA.sql_Select(SqlConn, True, DTDaneOpcji, SqlTmp, "Błąd odczytu danych dla opcji: " + NazwaOkna, Nothing, 1500, Nothing) = True Then

                lnk = LinkLabelWinForm
                RemoveHandler lnk.LinkClicked, AddressOf lnk_click
                AddHandler lnk.LinkClicked, AddressOf lnk_click

                If OpcjaDowolna = True Then
                    LrWybraneId.Clear()
                    LrWybraneId.Add(-1)

                Else
                    LrWybraneId.Clear()
                End If
                ' From here on, link texts are read from the alias column rather than the caller's
                ' column name.
                StrPoleNazwyLink = "TekstLinka"
                ZrobTekstLinka()
                Wyn = True
                UstawLinka()

            End If

        End If
        TmpDT.Dispose()
        Init = Wyn
        LInited = Wyn
        ' Reset even when loading failed, so later reads by link name always use the alias column.
        StrPoleNazwyLink = "TekstLinka"
    End Function

    Private Sub UstawLinka()
        lnk.ActiveLinkColor = SystemColors.Highlight
        lnk.AutoSize = True
        lnk.LinkBehavior = LinkBehavior.AlwaysUnderline
        lnk.LinkColor = SystemColors.WindowText
        lnk.MinimumSize = New Size(0, 20)

        ' A zero width means no limit is set. The limit becomes the room up to 20 pixels before
        ' the parent's right edge, but never less than the label's current width. Example: a
        ' parent 400 wide with the label at X 100 and 150 wide gives 280.
        If lnk.MaximumSize.Width = 0 Then
            lnk.MaximumSize = New Size(lnk.Parent.Width - lnk.Location.X - 20, lnk.Size.Height)
            If lnk.MaximumSize.Width < lnk.Size.Width Then
                lnk.MaximumSize = New Size(lnk.Size.Width, lnk.Size.Height)
            End If
        End If

    End Sub

    Public Sub Zakoncz()
        If LInited = True Then

            ' Restores the text captured by Init and detaches the click handler. The table is
            ' disposed, so a new Init is needed before further use.
            lnk.Text = PierwotnyTekstLinka
            RemoveHandler lnk.LinkClicked, AddressOf lnk_click

            DTDaneOpcji.Dispose()
            LInited = False
        End If
    End Sub

    ' ----------------------- Zaznacza/odznacza element o nazwie ====================================================================
    Public Function ZaznaczNazwy(NazwySplitString As String, Optional WedlugNazwyDoLinka As Boolean = False) As Boolean
        Dim ar() As String
        Dim StrNazDoPorownania As String

        If LInited = True Then

            If WedlugNazwyDoLinka = True Then
                StrNazDoPorownania = StrPoleNazwyLink
            Else
                StrNazDoPorownania = StrNazwaPole
            End If

            ' Each non-empty piece selects every row whose name or link text matches it by
            ' StrComp. Duplicates this creates are removed by SprawdzIstnienieId.
            ar = NazwySplitString.Split(Chr(253))
            LrWybraneId.Clear()

            For i As Integer = 0 To ar.Length - 1
                If String.IsNullOrEmpty(ar(i)) = False Then
                    ' ----------------------- Możemy zaznaczać ----------------------------------------------------------------
                    For Each d As DataRow In DTDaneOpcji.Rows
                        If StrComp(d.Item(StrNazDoPorownania), ar(i)) = 0 Then LrWybraneId.Add(d.Item(StrIDPole))
                    Next
                End If
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If
        ' Returns True even when the object is not initialised or nothing matched.
        ZaznaczNazwy = True
    End Function

    Public Function OdZnaczID(IDSplitString As String) As Boolean
        Dim id() As Integer = {}

        If LInited = True Then
            ' Pieces that are not integers are skipped by Str2Id, and each parsed id removes one
            ' occurrence from the selection.
            id = Str2Id(IDSplitString)

            For Each i As Integer In id
                LrWybraneId.Remove(i)
            Next

            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function
    Public Function OdZnaczID(WybraneId() As Integer) As Boolean
        If LInited = True Then
            For Each i As Integer In WybraneId
                LrWybraneId.Remove(i)
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If
        Return True
    End Function
    Public Function OdZnaczID(WybraneId As Integer) As Boolean
        If LInited = True Then
            LrWybraneId.Remove(WybraneId)
            SprawdzIstnienieId()
            ZrobTekstLinka()

        End If
        Return True
    End Function

    Public Function OdZnaczWszystkie() As Boolean
        If LInited = True Then
            LrWybraneId.Clear()
            SprawdzIstnienieId()
            ZrobTekstLinka()

        End If
        Return True
    End Function


    Public Function ZaznaczID(IDSplitString As String) As Boolean
        Dim id() As Integer = {}

        If LInited = True Then
            LrWybraneId.Clear()
            id = Str2Id(IDSplitString)
            For Each i As Integer In id
                LrWybraneId.Add(i)
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    Public Function ZaznaczID(WybraneId() As Integer) As Boolean
        If LInited = True Then
            LrWybraneId.Clear()
            For Each i As Integer In WybraneId
                LrWybraneId.Add(i)
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If
        Return True
    End Function
    Public Function ZaznaczID(WybraneId As Integer, Optional WyczyscWczesniejWybrane As Boolean = True) As Boolean
        If LInited = True Then
            ' With WyczyscWczesniejWybrane False, the id is added to the current selection; a
            ' repeated or unknown id is then dropped by SprawdzIstnienieId.
            If WyczyscWczesniejWybrane = True Then LrWybraneId.Clear()
            LrWybraneId.Add(WybraneId)
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If
        Return True
    End Function

    Public Function ZaznaczID(SqlConn As SqlConnection, SqlString As String) As Boolean
        Dim Dt As New DataTable
        Dim Wyn As Boolean = False

        If LInited = True Then

            ' The first column of every returned row becomes a selected id. If the query fails,
            ' the selection is left unchanged and False is returned.
            If (Wspolne_RALSAZA.sql_Select(SqlConn, True, Dt, SqlString, "Błąd odczytu danych dla zaznaczonych pozycji." + Environment.NewLine + "Dla: " + StrNazwaOkna, Nothing, 1500, Nothing)) = True Then
                LrWybraneId.Clear()
                For Each dta As DataRow In Dt.Rows
                    LrWybraneId.Add(dta.Item(0))
                Next
                SprawdzIstnienieId()
                ZrobTekstLinka()
                Wyn = True
            End If

        End If

        Return Wyn
    End Function

    ''' <summary>
    ''' Rebuilds the selection, keeping in original order the first occurrence of each id that
    ''' exists in the table. Example: the selection 5, 5, 99, 3 with table ids 3 and 5 becomes 5, 3.
    ''' The list is replaced by a new object, so arrays taken earlier keep the old contents.
    ''' </summary>
    Private Sub SprawdzIstnienieId()
        Dim Tmplr As New List(Of Integer)
        Dim CzyIstnieje As Boolean
        For Each l As Integer In LrWybraneId

            CzyIstnieje = Tmplr.Contains(l)

            If CzyIstnieje = False Then
                For Each dtr As DataRow In DTDaneOpcji.Rows
                    If dtr.Item(StrIDPole) = l Then CzyIstnieje = True
                Next
                If CzyIstnieje = True Then
                    Tmplr.Add(l)
                End If
            End If
        Next
        LrWybraneId = Tmplr
    End Sub


    Public Sub DodajUruchomienieProceduryPoKliknieciu(AddressOfProcedure As EventHandler)
        ' Only one procedure is kept, and a new call replaces the previous one. It runs after each
        ' dialog closes, before PoZmianieWyboruOpcji is raised.
        ProcToRunAfterClick = AddressOfProcedure
    End Sub

    Private Sub ZrobTekstLinka()

        Dim TmpLinkTekst As String = ""
        Dim TmpLinkZawartosc As String = ""
        Dim LSize As Size

        ' ====================================================  Tworzenie linijki tytulu opcji ===================================================
        For Each dtr As DataRow In DTDaneOpcji.Rows
            ' The link shows TekstLinka values joined by commas, while the tooltip lists full
            ' names one per line; both follow table order.
            If LrWybraneId.Contains(dtr.Item(StrIDPole)) = True Then
                TmpLinkTekst += IIf(TmpLinkTekst.Length > 0, "," & IIf(TekstLinkaBezSpacji = True, "", " "), "") & dtr.Item(StrPoleNazwyLink).ToString.Trim
                TmpLinkZawartosc += IIf(TmpLinkZawartosc.Length > 0, Environment.NewLine, "") & dtr.Item(StrNazwaPole).ToString.Trim
            End If
        Next

        If LrWybraneId.Count = 0 Then
            TmpLinkTekst = "Wybierz"
            TmpLinkZawartosc = ""
        End If

        ' When a width limit is set, it is lifted for a moment so the AutoSize label can grow to
        ' the full text. If the label then becomes wider than the saved limit, the text is
        ' replaced by a count, so three long names become "Wybrano: 3 ▼".
        If lnk.MaximumSize.Width > 0 Then
            LSize = lnk.MaximumSize
            lnk.MaximumSize = New Size(0, 0)

            lnk.Text = TmpLinkTekst + " ▼"
            If lnk.Width > LSize.Width Then
                TmpLinkTekst = "Wybrano: " + LrWybraneId.Count.ToString
            End If

            lnk.MaximumSize = LSize

        End If

        ' The tooltip is set only when one was supplied to Init; an empty selection gives it empty
        ' text.
        If TTTip IsNot Nothing Then TTTip.SetToolTip(lnk, TmpLinkZawartosc)
        StrLinkTekst = TmpLinkTekst
        lnk.Text = TmpLinkTekst + " ▼"

    End Sub

    ' ======================================================================================================================================
    '                                           Wchodzimy do zaznaczania/odznaczania
    ' ======================================================================================================================================
    Private Sub lnk_click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim fm As New fm_wybor_opcji_Dok
        Dim Wyn As Boolean = False

        ' The dialog receives the table, the column names, the current selection and the font
        ' size. After it closes, its chosen ids replace the whole selection.
        fm.LMaxIloscPozycji = MaxIloscPozycji

        fm.InitForm(StrNazwaOkna, DTDaneOpcji, StrIDPole, StrNazwaPole, LrWybraneId.ToArray, LCzcionkaLinku)
        fm.ShowDialog()
        LrWybraneId.Clear()
        For Each i As Integer In fm.ArPolaWybrane
            LrWybraneId.Add(i)
        Next
        ' This text from the dialog is overwritten by ZrobTekstLinka below.
        StrLinkTekst = fm.StrPolaWybrane
        fm.Close()
        fm.Dispose()

        ' When the "any" row exists and was not chosen, choosing every row with id 0 or more
        ' collapses the selection to -1. Example: with rows -1, 0, 5, 7, choosing 0, 5 and 7 gives
        ' just -1, while 5 and 7 alone stay as they are. If the table holds only the -1 row, any
        ' result collapses to -1.
        If LBOpcjaDowolny = True Then
            Wyn = LrWybraneId.Contains(-1)
            If Wyn = False Then
                Wyn = True
                For Each dtr As DataRow In DTDaneOpcji.Rows
                    If dtr.Item(StrIDPole) >= 0 Then
                        If LrWybraneId.Contains(dtr.Item(StrIDPole)) = False Then
                            Wyn = False
                            Exit For
                        End If
                    End If
                Next
                If Wyn = True Then
                    LrWybraneId.Clear()
                    LrWybraneId.Add(-1)
                End If
            End If
        End If

        ' The order is: link text first, then the registered procedure with this object as sender
        ' and no event arguments, then the event.
        ZrobTekstLinka()
        If ProcToRunAfterClick IsNot Nothing Then
            ProcToRunAfterClick.Invoke(Me, Nothing)
        End If
        RaiseEvent PoZmianieWyboruOpcji()

    End Sub


    Public Shared Function Str2Id(IDSplitString As String) As Integer()
        Dim id() As Integer = {}
        Dim TmpId As Integer
        Dim ar() As String

        ' Splits on Chr(253) and keeps, in order, only the pieces Integer.TryParse accepts, so the
        ' pieces "5", "x" and "7" give 5 and 7.
        ar = IDSplitString.Split(Chr(253))

        For i As Integer = 0 To ar.Length - 1
            If Integer.TryParse(ar(i), TmpId) = True Then
                Array.Resize(id, id.Length + 1)
                id(id.Length - 1) = TmpId
            End If
        Next

        Return id
    End Function

    ''' <summary>
    ''' Same parsing as Str2Id, but the ids are returned in a List.
    ''' </summary>
    Public Shared Function Str2LId(IDSplitString As String) As List(Of Integer)
        Dim id As New List(Of Integer)
        Dim TmpId As Integer
        Dim ar() As String

        ar = IDSplitString.Split(Chr(253))

        For i As Integer = 0 To ar.Length - 1
            If Integer.TryParse(ar(i), TmpId) = True Then
                id.Add(TmpId)
            End If
        Next

        Return id
    End Function

    Public Shared Function Str2IdSQL(IDSplitString As String) As String
        Dim id As String = ""
        Dim TmpId As Integer
        Dim ar() As String

        ar = IDSplitString.Split(Chr(253))

        For i As Integer = 0 To ar.Length - 1
            ' IsNumeric accepts more than plain integers. Val converts the piece, and the
            ' assignment to Integer rounds it, so "3.7" becomes 4. Values outside the Integer
            ' range throw and are skipped by the Catch. The result is a comma list such as "4,
            ' 12".
            If IsNumeric(ar(i)) = True Then
                Try
                    TmpId = Val(ar(i))
                    If id.Length > 0 Then
                        id += ", " + TmpId.ToString
                    Else
                        id += TmpId.ToString
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

        Return id
    End Function


End Class
