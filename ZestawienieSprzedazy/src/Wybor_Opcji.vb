''' <summary>
''' Binds a WinForms LinkLabel to a list of options with integer ids and lets the user pick a subset
''' of them. An Init overload fills DTDaneOpcji from a DataTable, list, array or SQL query, and can
''' add the special rows -1 and 0. It also hooks the link's click and seeds the selected-id list
''' LrWybraneId; most other members do nothing until Init has succeeded and set LInited. Clicking
''' the link opens fm_wybor_opcji, copies its chosen ids back, may fold a full selection into -1,
''' redraws the link text, then runs the registered handler and raises PoZmianieWyboruOpcji.
''' Selections can also be set or cleared in code and read back as arrays, names, or strings joined
''' with ", " or Chr(253), and Zakoncz restores the link's original text and detaches the click
''' handler.
''' </summary>
Public Class Wybor_Opcji

    ''' <summary>
    ''' One option as passed to the array and list Init overloads; when OpcLinkNazwa is empty or
    ''' blank, Init shows OpcNazwa on the link instead.
    ''' </summary>
    Public Class StrDaneOpcjiPozycje
        Public OpcId As Integer
        Public OpcNazwa As String
        Public OpcLinkNazwa As String

        Sub New(Optional IdNazwy As Integer = -9999999, Optional Nazwa As String = "", Optional NazwaDoLinka As String = "")
            OpcId = IdNazwy
            OpcNazwa = Nazwa
            OpcLinkNazwa = NazwaDoLinka
        End Sub

    End Class

    ''' <summary>
    ''' Set by Init and used by every member that touches the control, so Visible, Zakoncz and the
    ''' text helpers expect Init to have run first.
    ''' </summary>
    Private lnk As LinkLabel = Nothing
    ''' <summary>
    ''' Working option table; the in-memory Init builds columns Id, Nazwa and TekstLinka, while the
    ''' SQL Init replaces it with the query result, keeping the query's own id and name column
    ''' names.
    ''' </summary>
    Private DTDaneOpcji As New DataTable
    ''' <summary>
    ''' Takes the result of the last Init that reached its end and is cleared by Zakoncz; most
    ''' setters and getters check it before doing anything.
    ''' </summary>
    Private LInited As Boolean  'false gdy Wyb_opcji niezainicjowana

    Private StrNazwaOkna As String 'ogolna nazwa okna ktore przekaze do wyboru opcji
    Private StrIDPole As String
    Private StrNazwaPole As String

    ''' <summary>
    ''' Link text without the trailing arrow, as last built by ZrobTekstLinka; exposed through
    ''' LinkTekst.
    ''' </summary>
    Private StrLinkTekst As String 'tekst jaki jest dla Nazwa dla aktualnego zestawu wybranych opcji

    Private LBOpcjaDowolny As Boolean

    Private LBOpcjaBrak As Boolean

    ''' <summary>
    ''' Currently selected ids, where -1 stands for the "any" row and 0 for the "(brak)" row; after
    ''' each change SprawdzIstnienieId leaves only ids present in DTDaneOpcji, without duplicates.
    ''' </summary>
    Private LrWybraneId As List(Of Integer) = New List(Of Integer)

    Private TTTip As ToolTip

    ''' <summary>
    ''' Column whose values are joined into the link text; after any Init finishes it always names
    ''' the TekstLinka column.
    ''' </summary>
    Private StrPoleNazwyLink As String = Nothing
    ''' <summary>
    ''' Captured in Init so that Zakoncz can put the link back as it was.
    ''' </summary>
    Private PierwotnyTekstLinka As String = ""

    ''' <summary>
    ''' Holds one procedure only; each call to DodajUruchomienieProceduryPoKliknieciu replaces it.
    ''' </summary>
    Private ProcToRunAfterClick As EventHandler = Nothing

    ''' <summary>
    ''' Stays -1 until an Init is called with CzcionkaLinku set; the value is passed to the dialog
    ''' on every click.
    ''' </summary>
    Private LCzcionkaLinku As Single = -1

    ''' <summary>
    ''' When True the link text joins names with "," instead of ", ".
    ''' </summary>
    Public TekstLinkaBezSpacji As Boolean = False

    ''' <summary>
    ''' Raised after every closing of the click dialog, after ProcToRunAfterClick, whether or not
    ''' the selection changed.
    ''' </summary>
    Public Event PoZmianieWyboruOpcji()

    ''' <summary>
    ''' Double quotes are replaced first, then each character reported by
    ''' Path.GetInvalidFileNameChars; for example "a:b" becomes "a_b" on Windows.
    ''' </summary>
    Friend Shared Function ReplaceCharFileName(Tekst As String) As String
        Tekst = Tekst.Replace("""", "_")
        For Each Znak As Char In System.IO.Path.GetInvalidFileNameChars()
            Tekst = Tekst.Replace(CStr(Znak), "_")
        Next
        Return Tekst
    End Function

    Public Shared Function PozycjaOpcji(OpcjaId As Integer, OpcjaNazwa As String, Optional OpcjaNazwaDoLinka As String = "") As StrDaneOpcjiPozycje
        Return New StrDaneOpcjiPozycje(OpcjaId, OpcjaNazwa, OpcjaNazwaDoLinka)
    End Function

    ''' <summary>
    ''' Copies each row's id and name cells into an option array with empty link text and hands it
    ''' to the array overload. Any exception while reading or converting the cells is reported
    ''' through blad and turns into False.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, DtOpcjeWyboru As DataTable, NazwaPolaId As String, NazwaPolaOpcji As String, Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        Dim arOpcje(-1) As StrDaneOpcjiPozycje
        Dim i As Integer

        Try
            For i = 0 To DtOpcjeWyboru.Rows.Count - 1
                ' The array grows by one slot per row, so after the loop it holds exactly
                ' Rows.Count items.
                Array.Resize(arOpcje, i + 1)
                arOpcje(i) = New StrDaneOpcjiPozycje(DtOpcjeWyboru.Rows(i).Item(NazwaPolaId), DtOpcjeWyboru.Rows(i).Item(NazwaPolaOpcji), "")
            Next
            Return Init(LinkLabelWinForm, NazwaOkna, arOpcje, OpcjaDowolna, NazwaOpcjiDowolna, OpcjaBrak, TTToolTip, CzcionkaLinku)
        Catch ex As Exception
            Call blad("Błąd inicjalizacji " & LinkLabelWinForm.Name, ex, Nothing, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts the list to an array and uses the array overload unchanged.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, OpcjeWyboru As List(Of StrDaneOpcjiPozycje), Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        Return Init(LinkLabelWinForm, NazwaOkna, OpcjeWyboru.ToArray(), OpcjaDowolna, NazwaOpcjiDowolna, OpcjaBrak, TTToolTip, CzcionkaLinku)
    End Function

    ''' <summary>
    ''' Rebuilds the option table from scratch, with any special rows first, then the given options
    ''' in their order. It resets the selection, hooks the click and renders the link. It returns
    ''' True when it reaches the end; it catches no exceptions itself.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, OpcjeWyboru() As StrDaneOpcjiPozycje, Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean
        Dim Wynik As Boolean = False
        Dim Wiersz As DataRow

        ' Without CzcionkaLinku the previously stored size, initially -1, is left in place.
        If CzcionkaLinku = True Then
            LCzcionkaLinku = LinkLabelWinForm.Font.Size
        End If


        LBOpcjaDowolny = OpcjaDowolna
        LBOpcjaBrak = OpcjaBrak

        StrNazwaOkna = NazwaOkna


        ' A Nothing tooltip keeps whatever tooltip an earlier Init stored.
        If TTToolTip IsNot Nothing Then TTTip = TTToolTip
        PierwotnyTekstLinka = LinkLabelWinForm.Text

        ' Clearing rows and columns lets a repeated Init rebuild the schema without clashing with
        ' the old columns.
        DTDaneOpcji.Clear()
        DTDaneOpcji.Rows.Clear()
        DTDaneOpcji.Columns.Clear()

        DTDaneOpcji.Columns.Add("Id", System.Type.GetType("System.Int32"))
        DTDaneOpcji.Columns.Add("Nazwa", System.Type.GetType("System.String"))
        DTDaneOpcji.Columns.Add("TekstLinka", System.Type.GetType("System.String"))
        StrIDPole = "ID"
        StrNazwaPole = "Nazwa"
        StrPoleNazwyLink = "TekstLinka"



        ' The name is wrapped in parentheses, so the default "dowolna" appears as "(dowolna)",
        ' both in the list and on the link.
        If OpcjaDowolna Then
            Wiersz = DTDaneOpcji.NewRow
            Wiersz("ID") = -1
            Wiersz("Nazwa") = "(" & NazwaOpcjiDowolna & ")"
            Wiersz("TekstLinka") = Wiersz("Nazwa")
            DTDaneOpcji.Rows.Add(Wiersz)
        End If

        If OpcjaBrak Then
            Wiersz = DTDaneOpcji.NewRow
            Wiersz("ID") = 0
            Wiersz("Nazwa") = "(brak)"
            Wiersz("TekstLinka") = Wiersz("Nazwa")
            DTDaneOpcji.Rows.Add(Wiersz)
        End If

        For Each OpcjaZTablicy In OpcjeWyboru
            Wiersz = DTDaneOpcji.NewRow
            Wiersz("ID") = OpcjaZTablicy.OpcId
            Wiersz("Nazwa") = OpcjaZTablicy.OpcNazwa
            ' A blank link name falls back to the full name, so every row has something to show on
            ' the link.
            If String.IsNullOrEmpty(OpcjaZTablicy.OpcLinkNazwa.Trim()) Then
                Wiersz("TekstLinka") = OpcjaZTablicy.OpcNazwa
            Else
                Wiersz("TekstLinka") = OpcjaZTablicy.OpcLinkNazwa
            End If
            DTDaneOpcji.Rows.Add(Wiersz)
        Next

        lnk = LinkLabelWinForm
        ' Removing before adding keeps a repeated Init on the same LinkLabel from attaching
        ' lnk_click twice.
        RemoveHandler lnk.LinkClicked, AddressOf lnk_click
        AddHandler lnk.LinkClicked, AddressOf lnk_click

        ' Initial selection is the "any" row when it exists, otherwise nothing, which shows as
        ' "Wybierz".
        If OpcjaDowolna = True Then
            LrWybraneId.Clear()
            LrWybraneId.Add(-1)
        Else
            LrWybraneId.Clear()
        End If

        ' The text is set before UstawLinka, so on first use the width limit is computed from the
        ' link already sized to its text.
        Call ZrobTekstLinka()
        Wynik = True
        Call UstawLinka()

        Init = Wynik
        LInited = Wynik
    End Function

    ''' <summary>
    ''' The query must return the id in its first column and the name in its second. A closed
    ''' connection is opened first; if that fails the method returns False at once, leaving LInited
    ''' and the earlier state untouched.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, NazwaOkna As String, SqlConn As SqlClient.SqlConnection, SqlString As String, Optional SqlNameSort As Boolean = False, Optional OpcjaDowolna As Boolean = False, Optional NazwaOpcjiDowolna As String = "dowolna", Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing, Optional PoleNazwyDoLinka As String = Nothing, Optional CzcionkaLinku As Boolean = False) As Boolean

        Dim Wynik As Boolean = False
        Dim SqlStr As String
        Dim SqlDTDane As New DataTable

        If CzcionkaLinku = True Then
            LCzcionkaLinku = LinkLabelWinForm.Font.Size
        End If


        StrNazwaOkna = NazwaOkna
        LBOpcjaDowolny = OpcjaDowolna
        LBOpcjaBrak = OpcjaBrak

        If TTToolTip IsNot Nothing Then TTTip = TTToolTip

        Try
            If SqlConn.State <> ConnectionState.Open Then SqlConn.Open()
        Catch ex As Exception
            Init = False
            Exit Function
        End Try

        PierwotnyTekstLinka = LinkLabelWinForm.Text

        ' This first run only discovers the column names; its rows are dropped when SqlDTDane is
        ' disposed.
        If sql_Select(SqlConn, True, SqlDTDane, SqlString, "Błąd odczytu danych dla opcji " & NazwaOkna, Nothing, 1500, Nothing) Then
            StrIDPole = SqlDTDane.Columns(0).ColumnName
            StrNazwaPole = SqlDTDane.Columns(1).ColumnName
            ' PoleNazwyDoLinka picks a column of the query for the short link text; by default the
            ' name column is used.
            If String.IsNullOrEmpty(PoleNazwyDoLinka) Then
                StrPoleNazwyLink = StrNazwaPole.Trim
            Else
                StrPoleNazwyLink = PoleNazwyDoLinka.Trim
            End If

            ' Wraps the caller's query as derived table GTMP, aliases the link column as
            ' TekstLinka, appends the special rows with UNION and wraps the whole as GT so it can
            ' be ordered.
            SqlStr = "SELECT * FROM (SELECT " & StrIDPole & "," & StrNazwaPole & ", " & StrPoleNazwyLink & " as TekstLinka FROM ("

            SqlStr = SqlStr & SqlString & ") AS GTMP"
            If OpcjaDowolna Then
                ' Single quotes in the "any" name are doubled so the text stays a valid SQL
                ' literal.
                SqlStr = SqlStr & " UNION SELECT -1, '(" & NazwaOpcjiDowolna.Trim.Replace("'", "''") & ")', '(" & NazwaOpcjiDowolna.Trim.Replace("'", "''") & ")'"
            End If

            If OpcjaBrak Then
                SqlStr = SqlStr & "  UNION SELECT 0, '(brak)', '(brak)' "
            End If

            ' The CASE key keeps ids at or below zero as they are and maps the rest to 1. For ids
            ' 5, -1, 0, 3 the keys are 1, -1, 0, 1, so "(dowolna)" comes first, then "(brak)",
            ' then 5 and 3. With SqlNameSort set, those last rows are further ordered by name.
            SqlStr = SqlStr & ") GT ORDER BY CASE WHEN " & StrIDPole & "<=0 THEN " & StrIDPole & " ELSE 1 END"
            If SqlNameSort Then SqlStr = SqlStr & ", " & StrNazwaPole

            ' The final query loads straight into DTDaneOpcji; the link is hooked and the
            ' selection reset only when it succeeds.
            If sql_Select(SqlConn, True, DTDaneOpcji, SqlStr, "Błąd odczytu danych dla opcji: " & NazwaOkna, Nothing, 1500, Nothing) Then
                lnk = LinkLabelWinForm
                RemoveHandler lnk.LinkClicked, AddressOf lnk_click
                AddHandler lnk.LinkClicked, AddressOf lnk_click

                If OpcjaDowolna = True Then
                    LrWybraneId.Clear()
                    LrWybraneId.Add(-1)
                Else
                    LrWybraneId.Clear()
                End If

                ' The outer query aliased the link column, so from here on it is read as
                ' TekstLinka.
                StrPoleNazwyLink = "TekstLinka"
                Call ZrobTekstLinka()

                Wynik = True
                Call UstawLinka()
            End If
        End If


        ' LInited mirrors the outcome, so a failed query leaves the instance uninitialized even if
        ' an earlier Init had succeeded.
        SqlDTDane.Dispose()
        Init = Wynik
        LInited = Wynik

        StrPoleNazwyLink = "TekstLinka"
    End Function

    ''' <summary>
    ''' Styles the link and, when no maximum width is set yet, limits it to the parent's width right
    ''' of the link less 20. For a 400-pixel parent and X = 100 that gives 280; if the link is
    ''' already wider, its current width is kept. ZrobTekstLinka relies on this positive limit to
    ''' decide when to shorten the text.
    ''' </summary>
    Private Sub UstawLinka()
        With lnk
            .ActiveLinkColor = SystemColors.Highlight
            .AutoSize = True
            .LinkBehavior = LinkBehavior.AlwaysUnderline
            .LinkColor = SystemColors.WindowText
            .MinimumSize = New Size(0, 20)

            If .MaximumSize.Width = 0 Then
                .MaximumSize = New Size(lnk.Parent.Width - lnk.Location.X - 20, lnk.Size.Height)
                If .MaximumSize.Width < .Size.Width Then
                    .MaximumSize = New Size(.Size.Width, lnk.Size.Height)
                End If
            End If
        End With
    End Sub

    Public ReadOnly Property Zainicjowany() As Boolean
        Get
            Return LInited
        End Get
    End Property

    ''' <summary>
    ''' Does nothing on an uninitialized instance; otherwise restores the original text, detaches
    ''' the click handler and releases the table.
    ''' </summary>
    Public Sub Zakoncz() 'jesli bylo Zainicjowany, to konczy czyli likwiduje eventy itp.
        If LInited Then
            lnk.Text = PierwotnyTekstLinka
            RemoveHandler lnk.LinkClicked, AddressOf lnk_click
            DTDaneOpcji.Dispose()
            LInited = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces the selection with ids of rows whose name, or link text when WedlugNazwyDoLinka is
    ''' set, equals one of the Chr(253)-separated names. Empty parts and unknown names are skipped,
    ''' and a name found in several rows selects all of them. The method returns True even when
    ''' nothing happened.
    ''' </summary>
    Public Function ZaznaczNazwy(NazwySplitString As String, Optional WedlugNazwyDoLinka As Boolean = False) As Boolean
        Dim i As Integer
        Dim ArNazwy() As String
        Dim NazwaPola As String

        If LInited Then
            If WedlugNazwyDoLinka Then
                NazwaPola = StrPoleNazwyLink
            Else
                NazwaPola = StrNazwaPole
            End If

            ArNazwy = NazwySplitString.Split(Chr(253))
            LrWybraneId.Clear()
            For i = 0 To ArNazwy.Length - 1
                If Not String.IsNullOrEmpty(ArNazwy(i)) Then
                    For Each Wiersz As DataRow In DTDaneOpcji.Rows
                        If StrComp(Wiersz.Item(NazwaPola), ArNazwy(i)) = 0 Then
                            LrWybraneId.Add(Wiersz.Item(StrIDPole))
                        End If
                    Next
                End If
            Next
            ' Duplicates from names that map to the same id are removed here before the text is
            ' rebuilt.
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes each id parsed from the Chr(253)-separated string; parts that are not integers are
    ''' ignored by Str2Id. List.Remove drops only one occurrence, which suffices because the list is
    ''' kept free of duplicates.
    ''' </summary>
    Public Function OdZnaczID(IDSplitString As String) As Boolean
        Dim WybraneId() As Integer = {}

        If LInited Then

            WybraneId = Str2Id(IDSplitString)
            For Each Wid As Integer In WybraneId
                LrWybraneId.Remove(Wid)
            Next
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same as the string overload but takes the ids directly; emptying the selection makes the
    ''' link show "Wybierz".
    ''' </summary>
    Public Function OdZnaczID(WybraneId() As Integer) As Boolean
        If LInited Then
            For Each Wid As Integer In WybraneId
                LrWybraneId.Remove(Wid)
            Next
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removing an id that is not selected leaves the selection unchanged but still redraws the
    ''' link.
    ''' </summary>
    Public Function OdZnaczID(WybraneId As Integer) As Boolean 'wartosc kontrolki Id z DtOpcjeWyboru
        If LInited _
        Then
            LrWybraneId.Remove(WybraneId)
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Leaves the selection empty, so the link shows "Wybierz"; it does not switch back to the
    ''' "any" row.
    ''' </summary>
    Public Function OdZnaczWszystkie() As Boolean
        If LInited Then
            LrWybraneId.Clear()
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Replaces the selection with the parsed ids, after which ids missing from the table are
    ''' dropped. With table ids 3 and 5, the string "3", Chr(253), "x", Chr(253), "99" ends as {3}.
    ''' </summary>
    Public Function ZaznaczID(IDSplitString As String) As Boolean
        Dim WybraneId() As Integer = {}

        If LInited Then

            LrWybraneId.Clear()

            WybraneId = Str2Id(IDSplitString)

            For Each Wid As Integer In WybraneId
                LrWybraneId.Add(Wid)
            Next
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function


    ''' <summary>
    ''' Same as the string overload but takes an array; an empty array clears the selection.
    ''' </summary>
    Public Function ZaznaczID(WybraneId() As Integer) As Boolean
        If LInited Then

            LrWybraneId.Clear()

            For Each Wid As Integer In WybraneId
                LrWybraneId.Add(Wid)
            Next
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function

    ''' <summary>
    ''' With WyczyscWczesniejWybrane False the id is added to the existing ones; adding -1 this way
    ''' does not remove other selected ids.
    ''' </summary>
    Public Function ZaznaczID(WybraneId As Integer, Optional WyczyscWczesniejWybrane As Boolean = True) As Boolean
        'wartosc kontrolki Id z DtOpcjeWyboru
        If LInited Then
            If WyczyscWczesniejWybrane = True Then LrWybraneId.Clear()
            LrWybraneId.Add(WybraneId)
            Call SprawdzIstnienieId()
            Call ZrobTekstLinka()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Takes the new selection from the first column of every row the query returns. It returns
    ''' False and leaves the selection as it was when not initialized or when sql_Select fails.
    ''' </summary>
    Public Function ZaznaczID(ByVal SqlConn As SqlClient.SqlConnection, SqlString As String) As Boolean
        Dim SqlDtId As New DataTable
        Dim Wynik As Boolean = False

        If LInited Then
            If sql_Select(SqlConn, True, SqlDtId, SqlString, "Błąd odczytu danych dla zaznaczonych pozycji." & vbNewLine & "Dla: " & StrNazwaOkna, Nothing, 1500, Nothing) Then
                LrWybraneId.Clear()
                For Each Wiersz As DataRow In SqlDtId.Rows
                    LrWybraneId.Add(Wiersz(0))
                Next

                Call SprawdzIstnienieId()
                Call ZrobTekstLinka()
                Wynik = True
            End If
        End If
        Return Wynik
    End Function

    ''' <summary>
    ''' Passes straight through to the LinkLabel, so it needs Init to have set lnk.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return lnk.Visible
        End Get
        Set(value As Boolean)
            lnk.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the selection, keeping the first occurrence of each id that exists in the table and
    ''' keeping the original order. For {5, 3, 5, 99} with table ids 3 and 5 the result is {5, 3}.
    ''' </summary>
    Private Sub SprawdzIstnienieId()
        Dim tmp_LrWybraneId As New List(Of Integer)
        Dim Istnieje As Boolean

        For Each WybraneId As Integer In LrWybraneId
            Istnieje = tmp_LrWybraneId.Contains(WybraneId)
            If Not Istnieje Then 'zeby nie sprawdzac, jak kolejny raz ta cyfra ja juz wyszukiwaleś
                For Each Wiersz As DataRow In DTDaneOpcji.Rows()
                    ' The row scan does not stop at a match, so each new id costs a full pass over
                    ' the table.
                    If Wiersz.Item(StrIDPole) = WybraneId Then
                        Istnieje = True
                    End If
                Next
                If Istnieje Then
                    tmp_LrWybraneId.Add(WybraneId)
                End If
            End If
        Next

        LrWybraneId = tmp_LrWybraneId

    End Sub

    Public ReadOnly Property IsDowolneChecked As Boolean
        Get
            Dim Wynik As Boolean = False

            If LInited Then
                Wynik = LrWybraneId.Contains(-1)
            End If

            Return Wynik
        End Get
    End Property

    Public ReadOnly Property IsBrakChecked As Boolean
        Get
            Dim Wynik As Boolean = False

            If LInited Then
                Wynik = LrWybraneId.Contains(0)
            End If

            Return Wynik
        End Get
    End Property

    ''' <summary>
    ''' Default property, so callers can write instance(id) to test one id; it returns False before
    ''' Init.
    ''' </summary>
    Default Public ReadOnly Property CzyJestWybraneId(Id As Integer) As Boolean
        Get
            Return If(LInited, LrWybraneId.Contains(Id), False)
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy, so changing the array does not affect the selection.
    ''' </summary>
    Public ReadOnly Property ZaznaczoneID() As Integer()
        Get
            Return If(LInited, LrWybraneId.ToArray, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Names come in table order, not in the order the ids were selected.
    ''' </summary>
    Public ReadOnly Property ZaznaczoneNazwy() As String()
        Get
            Dim ArWybraneNazwy As New List(Of String)
            If LInited Then
                For Each wiersz As DataRow In DTDaneOpcji.Rows
                    If LrWybraneId.Contains(wiersz(StrIDPole)) Then
                        ArWybraneNazwy.Add(wiersz(StrNazwaPole).ToString)
                    End If
                Next
                Return ArWybraneNazwy.ToArray
            Else
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' Joins the selected ids with ", " for use in an SQL IN list; {3, 5} gives "3, 5" and an empty
    ''' selection gives "".
    ''' </summary>
    Public ReadOnly Property ZaznaczoneIdSQLStr() As String
        Get
            Dim ZwrotStr As String = ""
            Dim Separator As String = "", IDStr As String

            For Each ZID In LrWybraneId
                Separator = IIf(ZwrotStr.Length = 0, "", ", ")
                IDStr = ZID.ToString
                ZwrotStr = ZwrotStr & Separator & IDStr
            Next
            Return ZwrotStr
        End Get
    End Property

    ''' <summary>
    ''' Includes the special ids -1 and 0 when those rows exist, since they are ordinary table rows.
    ''' </summary>
    Public ReadOnly Property WszystkieIdSQLStr() As String
        Get
            Dim ZwrotStr As String = ""
            Dim Separator As String = ""

            If LInited Then
                For Nr As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                    Separator = IIf(ZwrotStr.Length = 0, "", ", ")
                    ZwrotStr = ZwrotStr & Separator & DTDaneOpcji.Rows(Nr).Item(StrIDPole).ToString
                Next
            End If

            Return ZwrotStr
        End Get
    End Property

    ''' <summary>
    ''' Like WszystkieIdSQLStr, the array includes the special rows and follows table order.
    ''' </summary>
    Public ReadOnly Property WszystkieID() As Integer()
        Get
            Dim Zwrot(-1) As Integer

            If LInited Then
                For Nr As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                    Array.Resize(Zwrot, Nr + 1)
                    Zwrot(Nr) = DTDaneOpcji.Rows(Nr).Item(StrIDPole)
                Next
            End If

            Return Zwrot
        End Get
    End Property

    ''' <summary>
    ''' Joined with Chr(253), the same separator that Str2Id, ZaznaczID and OdZnaczID split on.
    ''' </summary>
    Public ReadOnly Property WszystkieIdStrToSplit() As String
        Get
            Dim ZwrotStr As String = ""
            Dim Separator As String

            Dim i As Integer

            For i = 0 To DTDaneOpcji.Rows.Count - 1
                Separator = IIf(ZwrotStr.Length = 0, "", Chr(253))
                ZwrotStr = ZwrotStr & Separator & DTDaneOpcji.Rows(i).Item(StrIDPole).ToString
            Next

            Return ZwrotStr
        End Get
    End Property

    ''' <summary>
    ''' Uses selection order; the result can be fed back to ZaznaczID to restore the same selection.
    ''' </summary>
    Public ReadOnly Property ZaznaczoneIdStrToSplit() As String
        Get
            Dim ZwrotStr As String = "", Separator As String

            For Each ZID In LrWybraneId
                Separator = IIf(ZwrotStr.Length = 0, "", Chr(253))
                ZwrotStr = ZwrotStr & Separator & ZID.ToString
            Next
            Return ZwrotStr
        End Get
    End Property

    ''' <summary>
    ''' Follows table order and trims each name; with WedlugNazwyDoLinka it returns link texts, the
    ''' form ZaznaczNazwy accepts with the same flag.
    ''' </summary>
    Public ReadOnly Property ZaznaczoneNazwyStrToSplit(Optional WedlugNazwyDoLinka As Boolean = False) As String
        Get
            Dim ZwrotStr As String = "", NazwaPola As String

            If WedlugNazwyDoLinka Then
                NazwaPola = StrPoleNazwyLink
            Else
                NazwaPola = StrNazwaPole
            End If

            For Each Wiersz As DataRow In DTDaneOpcji.Rows
                If LrWybraneId.Contains(Wiersz.Item(StrIDPole)) Then
                    ZwrotStr = ZwrotStr & IIf(ZwrotStr.Length > 0, Chr(253), "") & Wiersz.Item(NazwaPola).ToString.Trim
                End If
            Next
            Return ZwrotStr
        End Get
    End Property

    Public ReadOnly Property LinkTekst() As String
        Get
            Return If(LInited, StrLinkTekst, "")
        End Get
    End Property

    ''' <summary>
    ''' Returns the live table, so changes made by the caller affect the dialog and the link text.
    ''' </summary>
    Public ReadOnly Property DT_DaneOpcji() As DataTable
        Get
            Return If(LInited, DTDaneOpcji, Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Passing Nothing stops the extra call after a click.
    ''' </summary>
    Public Sub DodajUruchomienieProceduryPoKliknieciu(AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure

    End Sub

    ''' <summary>
    ''' Builds the link text from the link-text column and the tooltip from full names, one per
    ''' line, both in table order. With nothing selected the link reads "Wybierz" and the tooltip is
    ''' cleared.
    ''' </summary>
    Private Sub ZrobTekstLinka()
        Dim StrTekstLinka As String = "", TekstPodpowiedzi As String = ""
        Dim NewSize As Size

        For Each row As DataRow In DTDaneOpcji.Rows
            If LrWybraneId.Contains(row.Item(StrIDPole)) Then
                StrTekstLinka = StrTekstLinka + IIf(StrTekstLinka.Length > 0, "," & IIf(TekstLinkaBezSpacji = True, "", " "), "") & row.Item(StrPoleNazwyLink).ToString.Trim
                TekstPodpowiedzi = TekstPodpowiedzi + IIf(TekstPodpowiedzi.Length > 0, Environment.NewLine, "") & row.Item(StrNazwaPole).ToString.Trim
            End If
        Next

        If LrWybraneId.Count = 0 Then
            StrTekstLinka = "Wybierz"
            TekstPodpowiedzi = ""
        End If

        ' The limit is lifted for a moment so that AutoSize measures the full text. If that is
        ' wider than the limit, the count is shown instead, for example "Wybrano: 7 ▼", and then
        ' the limit is restored.
        If lnk.MaximumSize.Width > 0 Then
            NewSize = lnk.MaximumSize
            lnk.MaximumSize = New Size(0, 0)
            lnk.Text = StrTekstLinka & " ▼"

            If lnk.Width > NewSize.Width Then StrTekstLinka = "Wybrano: " & LrWybraneId.Count.ToString

            lnk.MaximumSize = NewSize

        End If
        If TTTip IsNot Nothing Then TTTip.SetToolTip(lnk, TekstPodpowiedzi)

        StrLinkTekst = StrTekstLinka
        ' The arrow is added only to the control; StrLinkTekst keeps the text without it.
        lnk.Text = StrTekstLinka & " ▼"
    End Sub

    ''' <summary>
    ''' Opens the modal dialog with the table, column names, a copy of the current selection, the
    ''' font size and MaxIloscPozycji. After it closes, the selection is taken from ArPolaWybrane
    ''' whatever it contains.
    ''' </summary>
    Private Sub lnk_click(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim WyborForm As New fm_wybor_opcji
        Dim Wiersz As DataRow
        Dim LBDowolneZmiana As Boolean = False
        Dim i As Integer

        WyborForm.LMaxIloscPozycji = MaxIloscPozycji
        WyborForm.InitForm(StrNazwaOkna, DTDaneOpcji, StrIDPole, StrNazwaPole, LrWybraneId.ToArray, LCzcionkaLinku)
        WyborForm.ShowDialog()

        LrWybraneId.Clear()
        For Each i In WyborForm.ArPolaWybrane
            LrWybraneId.Add(i)
        Next
        ' Overwritten again by ZrobTekstLinka below, so the link always shows text built from the
        ' table.
        StrLinkTekst = WyborForm.StrPolaWybrane
        WyborForm.Close()
        WyborForm.Dispose()

        'sprawdzenie, czy wszystkie wybrane to tak naprawde opcja 'dowolna'
        If LBOpcjaDowolny Then
            ' When every row with id >= 0 is selected, the selection collapses to {-1}. For table
            ' -1, 3, 5, picking 3 and 5 gives {-1} and the link shows "(dowolna)". Because 0
            ' passes the test, an existing "(brak)" row must also be picked for this to happen.
            LBDowolneZmiana = LrWybraneId.Contains(-1) ' w taki sposob zeby przy wybraniu dowolna po basnieciu nikogo z listy byla ikona dowolnej

            If LBDowolneZmiana = False Then ' jesli nie byla wybrana jako dowolna i nie stala sie teraz, to moze jednak sprawdzic, czy zapiac dowolna?
                LBDowolneZmiana = True
                For Each Wiersz In DTDaneOpcji.Rows
                    If Wiersz.Item(StrIDPole) >= 0 Then
                        If Not LrWybraneId.Contains(Wiersz.Item(StrIDPole)) Then
                            LBDowolneZmiana = False
                            Exit For
                        End If
                    End If
                Next
                If LBDowolneZmiana Then
                    LrWybraneId.Clear()
                    LrWybraneId.Add(-1)
                End If
            End If
        End If

        Call ZrobTekstLinka()

        ' The registered procedure gets this instance as sender and Nothing as event arguments,
        ' and runs before PoZmianieWyboruOpcji is raised.
        If ProcToRunAfterClick IsNot Nothing Then
            ProcToRunAfterClick.Invoke(Me, Nothing)
        End If


        RaiseEvent PoZmianieWyboruOpcji()

    End Sub

    ''' <summary>
    ''' Splits on Chr(253) and keeps only the parts Int32.TryParse accepts. For example "4",
    ''' Chr(253), "a", Chr(253), "-1" gives {4, -1}, and an empty string gives an empty array.
    ''' </summary>
    Public Shared Function Str2Id(IDSplitString As String) As Integer()

        Dim ArZwrot() As Integer = {}
        Dim ArTmpId() As String
        Dim TmpId As Integer

        ArTmpId = IDSplitString.Split(Chr(253))
        For i As Integer = 0 To ArTmpId.Length - 1
            If Int32.TryParse(ArTmpId(i), TmpId) Then
                Array.Resize(ArZwrot, ArZwrot.Length + 1)
                ArZwrot(ArZwrot.Length - 1) = TmpId
            End If
        Next

        Return ArZwrot
    End Function

    ''' <summary>
    ''' Same parsing as Str2Id, returning a List instead of an array.
    ''' </summary>
    Public Shared Function Str2LId(IDSplitString As String) As List(Of Integer)
        Dim ArTmpId() As String
        Dim TmpId As Integer

        Dim LrZwrot As New List(Of Integer)

        ArTmpId = IDSplitString.Split(Chr(253))
        For i As Integer = 0 To ArTmpId.Length - 1
            If Int32.TryParse(ArTmpId(i), TmpId) Then
                LrZwrot.Add(TmpId)
            End If
        Next

        Return LrZwrot


    End Function

    ''' <summary>
    ''' Keeps parts accepted by IsNumeric and converts them with Val, joining them with ", ". A part
    ''' such as "1E20" passes IsNumeric, but the conversion to Integer overflows; the exception is
    ''' caught and that part is left out.
    ''' </summary>
    Public Shared Function Str2IdSQL(IDSplitString As String) As String

        Dim ZwrotStr As String = ""

        Dim ArTmpId() As String
        Dim TmpId As Integer

        ArTmpId = IDSplitString.Split(Chr(253))
        For i As Integer = 0 To ArTmpId.Length - 1
            If IsNumeric(ArTmpId(i)) Then
                Try
                    TmpId = Val(ArTmpId(i))
                    If ZwrotStr.Length > 0 Then
                        ZwrotStr = ZwrotStr & ", " & TmpId.ToString
                    Else
                        ZwrotStr = ZwrotStr & TmpId.ToString
                    End If
                Catch ex As Exception

                End Try
            End If
        Next

        Return ZwrotStr

    End Function

    ''' <summary>
    ''' Copied into the dialog's LMaxIloscPozycji on every click; it defaults to 0.
    ''' </summary>
    Public Property MaxIloscPozycji As Integer = 0
End Class
