''' <summary>
''' Lets a form pick contractors or goods through a LinkLabel, keeping the chosen ids in LrWybraneId
''' and showing them as the link's text. Init reads the candidates from SQL into DTDaneOpcji,
''' optionally adding the special "any" row (id -1) and "none" row (id 0), and hooks the link's
''' click. A click opens the matching picker list, copies the returned ids back, and raises
''' PoZmianieWyboruOpcji. Every public selection method first filters the ids against DTDaneOpcji
''' through SprawdzIstnienieId, then rebuilds the text with ZrobTekstLinka. Init must succeed first:
''' until then, most members return False, Nothing or do nothing.
''' </summary>
Public Class Wybor_OpcjiKhTw

    ''' <summary>
    ''' Raised only at the end of a link click, after the selection and the link text are updated;
    ''' the programmatic ZaznaczID/OdZnaczID calls do not raise it.
    ''' </summary>
    Public Event PoZmianieWyboruOpcji()

    Private lnk As LinkLabel = Nothing
    ''' <summary>
    ''' Holds one row per option, with the id column, the name column and the alias column
    ''' TekstLinka, as built by the second query in Init.
    ''' </summary>
    Private DTDaneOpcji As New DataTable
    Private LInited As Boolean = False
    Private StrNazwaOkna As String
    Private StrIDPole As String
    Private StrNazwaPole As String
    Private StrLinkTekst As String
    Private LBOpcjaDowolnyNazwa As String
    Private LBOpcjaDowolny As Boolean
    Private LBOpcjaBrak As Boolean


    ''' <summary>
    ''' Current selection. -1 means the "any" option and 0 means the "none" option; other values are
    ''' row ids from DTDaneOpcji.
    ''' </summary>
    Private LrWybraneId As New List(Of Integer)
    Private TTTip As ToolTip

    ''' <summary>
    ''' During Init this holds a source column name used inside the SQL. From Init onward it is the
    ''' alias "TekstLinka", so link text and name lookups by link name read that column.
    ''' </summary>
    Private StrPoleNazwyLink As String = Nothing

    ''' <summary>
    ''' Text the LinkLabel had before Init; Zakoncz puts it back.
    ''' </summary>
    Private PierwotnyTekstLinka As String = ""

    Private LSqlConn As SqlClient.SqlConnection
    Private LSqlWhereOptional As String = ""

    Private LWinForm As Form
    ''' <summary>
    ''' Optional extra callback, invoked with this object as sender before PoZmianieWyboruOpcji is
    ''' raised.
    ''' </summary>
    Private ProcToRunAfterClick As EventHandler = Nothing

    Private LAktywny As enumAktywnosc = enumAktywnosc.Aktywny

    Public Enum enumAktywnosc
        Dowolny = 0
        Aktywny = 1
    End Enum

    Public Enum enumRodzajListy
        Towary = 1
        Kontrahenci = 2
    End Enum

    ''' <summary>
    ''' Starts at 0, which matches neither enum member, so any value other than Kontrahenci goes
    ''' down the goods branch in Init and lnk_click.
    ''' </summary>
    Private LRodzajListy As enumRodzajListy = 0

    ''' <summary>
    ''' One option entry; the default id -9999999 marks an entry built with no id.
    ''' </summary>
    Public Class StrDaneOpcjiPozycje
        Public OpcId As Integer
        Public OpcNazwa As String
        Public OpcLinkNazwa As String
        Public Sub New(Optional IdNazwy As Integer = -9999999, Optional Nazwa As String = "", Optional NazwaDoLinka As String = "")
            OpcId = IdNazwy
            OpcNazwa = Nazwa
            OpcLinkNazwa = NazwaDoLinka
        End Sub
    End Class

    ''' <summary>
    ''' When True, ZrobTekstLinka joins the names with "," instead of ", ".
    ''' </summary>
    Public TekstLinkaBezSpacji As Boolean = False

    ReadOnly Property Zainicjowany As Boolean
        Get
            Return LInited
        End Get
    End Property

    Public Property MaxIloscPozycji As Integer = 0


    ''' <summary>
    ''' True when the "any" row (id -1) is among the selected ids.
    ''' </summary>
    ReadOnly Property IsDowolneChecked As Boolean
        Get
            Dim lRet As Boolean = False
            If LInited = True Then
                lRet = LrWybraneId.Contains(-1)
            End If
            Return lRet
        End Get
    End Property
    ReadOnly Property IsBrakChecked As Boolean
        Get
            Dim lRet As Boolean = False
            If LInited = True Then
                lRet = LrWybraneId.Contains(0)
            End If
            Return lRet
        End Get
    End Property
    ''' <summary>
    ''' Default indexer, so instance(5) tells whether id 5 is selected.
    ''' </summary>
    Default ReadOnly Property CzyJestWybraneId(Id As Integer) As Boolean
        Get
            If LInited = True Then Return LrWybraneId.Contains(Id) Else Return False
        End Get
    End Property

    ReadOnly Property ZaznaczoneID As Integer()
        Get
            If LInited Then Return LrWybraneId.ToArray Else Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Names come out in DTDaneOpcji row order, not in selection order; the special rows are
    ''' included when they are selected.
    ''' </summary>
    ReadOnly Property ZaznaczoneNazwy As String()
        Get
            Dim Strs As New List(Of String)
            If LInited Then
                For Each Row As DataRow In DTDaneOpcji.Rows
                    If LrWybraneId.Contains(Row(StrIDPole)) Then
                        Strs.Add(Row(StrNazwaPole).ToString)
                    End If
                Next
                Return Strs.ToArray
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ids in selection order joined by ", ", for example {4, 9} gives "4, 9"; no selection gives
    ''' an empty string.
    ''' </summary>
    ReadOnly Property ZaznaczoneIdSQLStr As String
        Get
            Dim T As String = ""
            For Each aID As Integer In LrWybraneId
                T += IIf(T.Length = 0, "", ", ") & aID.ToString
            Next
            Return T
        End Get
    End Property

    ''' <summary>
    ''' Covers every row of DTDaneOpcji, so the -1 and 0 rows appear here when Init added them.
    ''' </summary>
    ReadOnly Property WszystkieIdSQLStr As String
        Get
            Dim strRet As String = ""
            If LInited Then
                For Nr As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                    strRet += IIf(strRet.Length = 0, "", ", ") + DTDaneOpcji.Rows(Nr)(StrIDPole).ToString
                Next
            End If
            Return strRet
        End Get
    End Property

    ''' <summary>
    ''' The array grows by one element per row; the result is empty, not Nothing, when the object is
    ''' not initialised.
    ''' </summary>
    ReadOnly Property WszystkieID As Integer()
        Get
            Dim XArr() As Integer = {}
            If LInited Then
                For Nr As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                    ReDim Preserve XArr(Nr)
                    XArr(Nr) = CType(DTDaneOpcji.Rows(Nr)(StrIDPole), Integer)
                Next
            End If
            Return XArr
        End Get
    End Property

    ''' <summary>
    ''' Chr(253) separates the pieces, the same separator that Str2Id, Str2LId, Str2IdSQL and
    ''' ZaznaczNazwy split on.
    ''' </summary>
    ReadOnly Property WszystkieIdStrToSplit As String
        Get
            Dim T As String = ""
            For Nr As Integer = 0 To DTDaneOpcji.Rows.Count - 1
                T += IIf(T.Length = 0, "", Chr(253)) + DTDaneOpcji.Rows(Nr)(StrIDPole).ToString
            Next
            Return T
        End Get
    End Property

    ''' <summary>
    ''' Selection in its current order, Chr(253)-separated, suitable for storing and later passing
    ''' back to ZaznaczID(String).
    ''' </summary>
    ReadOnly Property ZaznaczoneIdStrToSplit As String
        Get
            Dim T As String = ""
            For Each aID As Integer In LrWybraneId
                T += IIf(T.Length = 0, "", Chr(253)) & aID.ToString
            Next
            Return T
        End Get
    End Property

    ReadOnly Property ZaznaczoneNazwyStrToSplit(Optional ByVal WedlugNazwyDoLinka As Boolean = False) As String
        Get
            Dim T As String = ""
            Dim StrPoleNazwyUzyc As String
            ' With WedlugNazwyDoLinka the TekstLinka column is used, otherwise the name column
            ' (for example "Name (SYMBOL)").
            If WedlugNazwyDoLinka = True Then StrPoleNazwyUzyc = Me.StrPoleNazwyLink Else StrPoleNazwyUzyc = Me.StrNazwaPole
            For Each Row As DataRow In DTDaneOpcji.Rows
                If LrWybraneId.Contains(Row(StrIDPole)) Then
                    T += IIf(T.Length > 0, Chr(253), "") & Row(StrPoleNazwyUzyc).ToString.Trim
                End If
            Next
            Return T
        End Get
    End Property

    ReadOnly Property LinkTekst As String
        Get
            If LInited Then
                Return StrLinkTekst
            Else
                Return ""
            End If
        End Get
    End Property

    ReadOnly Property DT_DaneOpcji() As DataTable
        Get
            If LInited Then
                Return DTDaneOpcji
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property Visible As Boolean
        Get
            Return lnk.Visible
        End Get
        Set(value As Boolean)
            lnk.Visible = value
        End Set
    End Property

    Public Shared Function PozycjaOpcji(ByVal OpcjaId As Integer, ByVal OpcjaNazwa As String, Optional ByVal OpcjaNazwaDoLinka As String = "") As StrDaneOpcjiPozycje
        Return New StrDaneOpcjiPozycje(OpcjaId, OpcjaNazwa, OpcjaNazwaDoLinka)
    End Function

    ''' <summary>
    ''' Returns False if the connection cannot be opened or either query fails; only on True are the
    ''' link, handler and default selection set up. Repeated calls are allowed, because the click
    ''' handler is removed before it is added again.
    ''' </summary>
    Function Init(ByVal LinkLabelWinForm As LinkLabel, ByRef MeWinForm As Form,
                  ByVal NazwaOkna As String, ByVal SqlConn As SqlClient.SqlConnection, ByVal RodzajListy As enumRodzajListy,
                  Optional Aktywny As enumAktywnosc = enumAktywnosc.Dowolny,
                  Optional SqlWhereOptional As String = "",
                  Optional SqlNameSort As Boolean = False,
                  Optional OpcjaDowolna As Boolean = False,
                  Optional NazwaOpcjiDowolna As String = "dowolna",
                  Optional OpcjaBrak As Boolean = False, Optional TTToolTip As ToolTip = Nothing,
                  Optional PoleNazwyDoLinka As String = Nothing) As Boolean
        Dim LRet As Boolean = False
        Dim SqlStr As String
        Dim SqlBazowy As String
        Dim DtTmp As New Data.DataTable
        StrNazwaOkna = NazwaOkna
        LBOpcjaDowolny = OpcjaDowolna
        LBOpcjaDowolnyNazwa = NazwaOpcjiDowolna
        LBOpcjaBrak = OpcjaBrak
        ' A tooltip passed as Nothing keeps any tooltip set by an earlier Init.
        If TTToolTip Is Nothing = False Then
            TTTip = TTToolTip
        End If
        ' An open failure is swallowed and reported only through the False result.
        Try
            If SqlConn.State <> ConnectionState.Open Then
                SqlConn.Open()
            End If
        Catch ex As Exception
            Return False
        End Try

        LSqlConn = SqlConn
        PierwotnyTekstLinka = LinkLabelWinForm.Text
        LWinForm = MeWinForm
        LRodzajListy = RodzajListy
        LAktywny = Aktywny

        ' Both queries put the id first and the "name (symbol)" column second; contractors are
        ' limited to the address type 1 row and to non-one-off records. SqlWhereOptional is
        ' appended with AND when it is not blank.
        If RodzajListy = enumRodzajListy.Kontrahenci Then
            SqlBazowy = "SELECT TOP 100000000 kh_id, adr_Nazwa+' ('+kh_Symbol+')' as kh_nazwasymbol, kh_symbol, adr_NazwaPelna, adr_Nazwa" &
                " FROM dbo.kh__Kontrahent K INNER JOIN dbo.adr__Ewid A ON (A.adr_TypAdresu=1 AND A.adr_IdObiektu=K.kh_id)" &
                " WHERE kh_jednorazowy=0" & If(String.IsNullOrEmpty(SqlWhereOptional.Trim), "", " AND " & SqlWhereOptional)
        Else
            SqlBazowy = "SELECT TOP 100000000 tw_id, tw_nazwa+' ('+tw_symbol+')' as tw_nazwasymbol, tw_nazwa, tw_symbol, tw_Opis" &
                " FROM dbo.tw__Towar" &
                " WHERE 1=1" & If(String.IsNullOrEmpty(SqlWhereOptional.Trim), "", " AND " & SqlWhereOptional)
        End If
        ' Kept for the picker dialogs that lnk_click opens.
        LSqlWhereOptional = SqlWhereOptional

        ' The first query runs the base SELECT only to learn the id and name column names; its
        ' rows are discarded at the end of Init.
        If sql_Select(SqlConn, True, DtTmp, SqlBazowy, "Błąd odczytu danych dla opcji " & NazwaOkna,
                  Nothing, 1500, Nothing) Then

            ' Column names come from the first query (kh_id/kh_nazwasymbol or
            ' tw_id/tw_nazwasymbol), and the second query is built from them, so column order in
            ' SqlBazowy matters.
            StrIDPole = DtTmp.Columns(0).ColumnName
            StrNazwaPole = DtTmp.Columns(1).ColumnName
            ' PoleNazwyDoLinka must name a column of the base query, for example kh_symbol, since
            ' it goes straight into the outer SELECT.
            If String.IsNullOrEmpty(PoleNazwyDoLinka) Then StrPoleNazwyLink = Me.StrNazwaPole.Trim Else StrPoleNazwyLink = PoleNazwyDoLinka.Trim
            ' The outer SELECT is left open so that the special rows can be UNIONed in before it
            ' is closed as GT.
            SqlStr = "SELECT * FROM (SELECT " & StrIDPole & "," & StrNazwaPole & ", " & StrPoleNazwyLink & " as TekstLinka" & " FROM (" & SqlBazowy & ") AS GTMP"
            ' Single quotes in the "any" label are doubled so that the literal stays valid; the
            ' label is shown in brackets, for example "(dowolna)".
            If OpcjaDowolna Then SqlStr += " UNION SELECT -1, " & "'(" & NazwaOpcjiDowolna.Trim.Replace("'", "''") & ")', '(" & NazwaOpcjiDowolna.Trim.Replace("'", "''") & ")'"
            If OpcjaBrak Then SqlStr += "  UNION SELECT 0, '(brak)', '(brak)' "
            ' The sort key is the id itself for ids of 0 or less and 1 for all others, so the
            ' order is -1, 0, then the real rows. Only SqlNameSort orders the real rows by name.
            SqlStr += ") GT ORDER BY CASE WHEN " & StrIDPole & "<=0 THEN " & StrIDPole & " ELSE 1 END"
            If SqlNameSort Then SqlStr += ", " & StrNazwaPole

            If sql_Select(SqlConn, True, DTDaneOpcji, SqlStr, "Błąd odczytu danych dla opcji: " & NazwaOkna,
                      Nothing, 1500, Nothing) Then

                lnk = LinkLabelWinForm
                ' Removing first keeps a repeated Init from attaching lnk_click twice.
                RemoveHandler lnk.LinkClicked, AddressOf lnk_click
                AddHandler lnk.LinkClicked, AddressOf lnk_click
                ' With the "any" option the initial selection is -1; otherwise nothing is selected
                ' and the link reads "Wybierz".
                If OpcjaDowolna Then
                    LrWybraneId.Clear()
                    LrWybraneId.Add(-1)
                Else
                    LrWybraneId.Clear()
                End If
                ' Switched to the alias so that ZrobTekstLinka reads the TekstLinka column of
                ' DTDaneOpcji rather than the source column name.
                StrPoleNazwyLink = "TekstLinka"

                ZrobTekstLinka()

                LRet = True
                UstawLinka()
            End If
        End If
        DtTmp.Dispose()
        LInited = LRet
        StrPoleNazwyLink = "TekstLinka"
        Return LRet
    End Function

    ''' <summary>
    ''' This runs after the first ZrobTekstLinka, so the width limit is set only once the initial
    ''' text is in place.
    ''' </summary>
    Private Sub UstawLinka()
        lnk.ActiveLinkColor = SystemColors.Highlight
        lnk.AutoSize = True
        lnk.LinkBehavior = Windows.Forms.LinkBehavior.AlwaysUnderline
        lnk.LinkColor = SystemColors.WindowText
        lnk.MinimumSize = New System.Drawing.Size(0, 20)

        ' Only fills in a limit that the form did not set: parent width minus the left offset
        ' minus 20. For example a parent of 400 and X of 100 gives 280. The label's current width
        ' is used when that is smaller.
        If lnk.MaximumSize.Width = 0 Then
            lnk.MaximumSize = New System.Drawing.Size(lnk.Parent.Width - lnk.Location.X - 20, lnk.Size.Height)
            If lnk.MaximumSize.Width < lnk.Size.Width Then
                lnk.MaximumSize = New Size(lnk.Size.Width, lnk.Size.Height)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Undoes Init: restores the text, detaches the click handler and disposes the data. Afterwards
    ''' the getters behave as uninitialised until Init runs again.
    ''' </summary>
    Public Sub Zakoncz()
        If LInited Then
            lnk.Text = PierwotnyTekstLinka
            RemoveHandler lnk.LinkClicked, AddressOf lnk_click
            DTDaneOpcji.Dispose()
            LInited = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces the selection. Each non-empty Chr(253)-separated name selects every row whose
    ''' chosen name column matches, so duplicate names select several ids. Returns True even when
    ''' not initialised.
    ''' </summary>
    Public Function ZaznaczNazwy(ByVal NazwySplitString As String, Optional ByVal WedlugNazwyDoLinka As Boolean = False) As Boolean
        If LInited Then
            Dim Arr() As String = NazwySplitString.Split(Chr(253))
            Dim iTmp As Integer
            Dim StrPoleNazwyUzyc As String

            If WedlugNazwyDoLinka = True Then StrPoleNazwyUzyc = Me.StrPoleNazwyLink Else StrPoleNazwyUzyc = Me.StrNazwaPole
            LrWybraneId.Clear()
            For iTmp = 0 To Arr.Length - 1
                If String.IsNullOrEmpty(Arr(iTmp)) = False Then
                    For Each RowX As DataRow In DTDaneOpcji.Rows
                        ' StrComp returns 0 only for equal strings; the value is not trimmed here,
                        ' while ZaznaczoneNazwyStrToSplit trims what it outputs.
                        If StrComp(RowX(StrPoleNazwyUzyc), Arr(iTmp)) = 0 Then
                            LrWybraneId.Add(RowX(StrIDPole))
                        End If
                    Next
                End If
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes the parsed ids from the selection; unparsable pieces are ignored by Str2Id.
    ''' </summary>
    Public Function OdZnaczID(ByVal IDSplitString As String) As Boolean
        Dim WybraneId() As Integer = {}
        If LInited Then
            WybraneId = Str2Id(IDSplitString)

            For Each XID In WybraneId
                LrWybraneId.Remove(XID)
            Next

            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Array form of the removal. Each List.Remove drops one occurrence, which is enough because
    ''' SprawdzIstnienieId keeps ids unique.
    ''' </summary>
    Public Function OdZnaczID(ByVal WybraneId() As Integer) As Boolean
        If LInited Then
            For Each XID In WybraneId
                LrWybraneId.Remove(XID)
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removing an id that is not selected leaves the selection unchanged, but the link text is
    ''' still rebuilt.
    ''' </summary>
    Public Function OdZnaczID(ByVal WybraneId As Integer) As Boolean
        If LInited Then
            LrWybraneId.Remove(WybraneId)
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Leaves the selection empty, even when the "any" option exists, so the link shows "Wybierz".
    ''' </summary>
    Public Function OdZnaczWszystkie() As Boolean
        If LInited Then
            LrWybraneId.Clear()
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function


    ''' <summary>
    ''' Replaces the whole selection with the parsed ids; ids with no row in DTDaneOpcji are then
    ''' dropped.
    ''' </summary>
    Public Function ZaznaczID(ByVal IDSplitString As String) As Boolean
        Dim WybraneId() As Integer = {}
        If LInited Then
            LrWybraneId.Clear()
            WybraneId = Str2Id(IDSplitString)

            For Each XID In WybraneId
                LrWybraneId.Add(XID)
            Next

            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    Public Function ZaznaczID(ByVal WybraneId() As Integer) As Boolean
        If LInited Then
            LrWybraneId.Clear()
            For Each XID In WybraneId
                LrWybraneId.Add(XID)
            Next
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function

    ''' <summary>
    ''' With WyczyscWczesniejWybrane False the id is added to the current selection; adding an id
    ''' that is already selected leaves one copy after the filter.
    ''' </summary>
    Public Function ZaznaczID(ByVal WybraneId As Integer, Optional ByVal WyczyscWczesniejWybrane As Boolean = True) As Boolean
        If LInited Then
            If WyczyscWczesniejWybrane Then LrWybraneId.Clear()
            LrWybraneId.Add(WybraneId)
            SprawdzIstnienieId()
            ZrobTekstLinka()
        End If

        Return True
    End Function


    ''' <summary>
    ''' The first column of each result row is taken as an id. On a query failure, or if not
    ''' initialised, the selection is left as it was and False is returned.
    ''' </summary>
    Public Function ZaznaczID(SqlConn As SqlClient.SqlConnection, ByVal SqlString As String) As Boolean
        Dim DTemp As New DataTable

        Dim LRet As Boolean = False
        If LInited Then
            If sql_Select(SqlConn, True, DTemp, SqlString, "Błąd odczytu danych dla zaznaczonych pozycji." & Environment.NewLine & "Dla: " & StrNazwaOkna,
                      Nothing, 1500, Nothing) Then
                LrWybraneId.Clear()
                For Each Row As DataRow In DTemp.Rows
                    ' The first column must hold integers, because LrWybraneId is a List(Of
                    ' Integer).
                    LrWybraneId.Add(Row.Item(0))
                Next
                SprawdzIstnienieId()
                ZrobTekstLinka()
                LRet = True
            End If
        End If
        Return LRet
    End Function

    ''' <summary>
    ''' Keeps only ids that exist in DTDaneOpcji, each once, in first-seen order. For example {5, 5,
    ''' 99} against rows {-1, 5, 7} becomes {5}.
    ''' </summary>
    Private Sub SprawdzIstnienieId()
        Dim TmpLId As New List(Of Integer)

        For Each CndId As Integer In LrWybraneId
            ' An id already kept is a duplicate, so it skips the row scan and is not added again.
            Dim Istnieje As Boolean = TmpLId.Contains(CndId)
            If Istnieje = False Then
                For Each Row As DataRow In DTDaneOpcji.Rows
                    If Row.Item(Me.StrIDPole) = CndId Then
                        Istnieje = True
                    End If
                Next
                If Istnieje Then TmpLId.Add(CndId)
            End If
        Next
        Me.LrWybraneId = TmpLId
    End Sub

    ''' <summary>
    ''' Only one callback is kept; a later call replaces the earlier one.
    ''' </summary>
    Public Sub DodajUruchomienieProceduryPoKliknieciu(AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure
    End Sub

    ''' <summary>
    ''' Link text is built from TekstLinka and the tooltip from the name column, one name per line,
    ''' both in table order. An empty selection shows "Wybierz" with an empty tooltip.
    ''' </summary>
    Private Sub ZrobTekstLinka()
        Dim LTekstDoWyswietlenia As String = ""
        Dim LToolTip As String = ""

        For Each Row As DataRow In DTDaneOpcji.Rows
            If LrWybraneId.Contains(Row(StrIDPole)) Then

                ' For example rows "A" and "B" give "A, B", or "A,B" when TekstLinkaBezSpacji is
                ' set.
                LTekstDoWyswietlenia += IIf(LTekstDoWyswietlenia.Length > 0, "," & IIf(TekstLinkaBezSpacji, "", " "), "") & Row(StrPoleNazwyLink).ToString.Trim
                LToolTip += IIf(LToolTip.Length > 0, Environment.NewLine, "") & Row(StrNazwaPole).ToString.Trim
            End If
        Next

        If LrWybraneId.Count = 0 Then
            LTekstDoWyswietlenia = "Wybierz"
            LToolTip = ""
        End If

        ' The limit is lifted so that AutoSize can measure the full text. If it is wider than the
        ' limit, the text becomes "Wybrano: N", and the limit is then put back.
        If lnk.MaximumSize.Width > 0 Then
            Dim LSize As System.Drawing.Size = lnk.MaximumSize
            lnk.MaximumSize = New System.Drawing.Size(0, 0)
            lnk.Text = LTekstDoWyswietlenia & " ▼"
            If lnk.Width > LSize.Width Then
                LTekstDoWyswietlenia = "Wybrano: " & LrWybraneId.Count.ToString
            End If
            lnk.MaximumSize = LSize
        End If
        If TTTip Is Nothing = False Then
            TTTip.SetToolTip(lnk, LToolTip)
        End If
        StrLinkTekst = LTekstDoWyswietlenia
        lnk.Text = LTekstDoWyswietlenia & " ▼"
    End Sub

    ''' <summary>
    ''' Opens the contractor or goods picker with the current selection. A non-empty result replaces
    ''' the selection, while an empty result leaves it unchanged. Afterwards the link is redrawn,
    ''' the callback runs and the change event is raised.
    ''' </summary>
    Private Sub lnk_click(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If LRodzajListy = enumRodzajListy.Kontrahenci Then
            Dim LrZaznaczeniKontrahenci As List(Of GT_KhList.StrKhResult) = GT_KhList.GTKhListInit(LWinForm,
                                                                        LSqlConn, GT_KhList.RodzajKontrahentowEnum.OdbirocyDostawcy,
                                                                        LAktywny = enumAktywnosc.Aktywny, False,
                                                                        True, True, False, True, True,
                                                                        LSqlWhereOptional, Me.LrWybraneId, LBOpcjaDowolny, LBOpcjaDowolnyNazwa,
                                                                        LBOpcjaBrak)

            ' Cleared here and set again by ZrobTekstLinka below.
            StrLinkTekst = ""
            If LrZaznaczeniKontrahenci.Count > 0 Then
                LrWybraneId.Clear()
                For Each Kh As GT_KhList.StrKhResult In LrZaznaczeniKontrahenci
                    LrWybraneId.Add(Kh.KhId)
                Next
            End If
        Else
            Dim LrZaznaczeniTowary As List(Of GT_TwList.StrTwResult) = GT_TwList.GTTwListInit(LWinForm,
                                                                        LSqlConn, GT_TwList.RodzajTowarowEnum.Wszystkie,
                                                                        LAktywny = enumAktywnosc.Aktywny, True,
                                                                        True, False, True, True,
                                                                        LSqlWhereOptional, Me.LrWybraneId, "RalsaZaTwLista",
                                                                        "")


            StrLinkTekst = ""
            If LrZaznaczeniTowary.Count > 0 Then
                LrWybraneId.Clear()
                For Each Row As GT_TwList.StrTwResult In LrZaznaczeniTowary
                    LrWybraneId.Add(Row.twId)
                Next
            End If
        End If

        ' If every row with id 0 or more is selected, the selection collapses to -1. The "none"
        ' row (id 0) counts too, so when it exists it must also be selected.
        If LBOpcjaDowolny Then
            Dim LDowolnyTrue As Boolean = LrWybraneId.Contains(-1)
            If LDowolnyTrue = False Then
                LDowolnyTrue = True
                For Each XRow As DataRow In DTDaneOpcji.Rows
                    If XRow(Me.StrIDPole) >= 0 Then

                        If LrWybraneId.Contains(XRow(Me.StrIDPole)) = False Then
                            LDowolnyTrue = False
                            Exit For
                        End If
                    End If
                Next
                If LDowolnyTrue Then
                    LrWybraneId.Clear()
                    LrWybraneId.Add(-1)
                End If
            End If
        End If

        ZrobTekstLinka()
        ' Called with Nothing as the EventArgs.
        If ProcToRunAfterClick Is Nothing = False Then ProcToRunAfterClick.Invoke(Me, Nothing)
        RaiseEvent PoZmianieWyboruOpcji()
    End Sub

    ''' <summary>
    ''' Splits on Chr(253) and keeps the pieces that Integer.TryParse accepts. For example "3", "x",
    ''' "7" joined by Chr(253) give {3, 7}, and an empty string gives an empty array.
    ''' </summary>
    Public Shared Function Str2Id(ByVal IDSplitString As String) As Integer()
        Dim Arr() As Integer
        Dim Arrtemp As String() = IDSplitString.Split(Chr(253))
        Dim itmp As Integer
        ReDim Arr(-1)

        For Nr As Integer = 0 To Arrtemp.Length - 1
            If Integer.TryParse(Arrtemp(Nr), itmp) Then
                ' Grows the array by one for each valid piece, keeping the earlier values.
                ReDim Preserve Arr(Arr.Length)
                Arr(Arr.Length - 1) = itmp
            End If
        Next

        Return Arr
    End Function


    ' 20161018 dodanie funkcji zwracającej listę Int
    Public Shared Function Str2LId(ByVal IDSplitString As String) As List(Of Integer)
        ' Same parsing as Str2Id, but returns a List(Of Integer).
        Dim Lid As New List(Of Integer)
        Dim Arrtemp As String() = IDSplitString.Split(Chr(253))
        Dim itmp As Integer
        For Nr As Integer = 0 To Arrtemp.Length - 1
            If Integer.TryParse(Arrtemp(Nr), itmp) Then
                Lid.Add(itmp)
            End If
        Next
        Return Lid
    End Function


    ''' <summary>
    ''' Builds a ", "-separated SQL list. IsNumeric accepts decimals, which Val and CInt then round,
    ''' so "2.6" becomes 3.
    ''' </summary>
    Public Shared Function Str2IdSQL(ByVal IDSplitString As String) As String
        Dim strRet As String = ""
        Dim Arr() As String = IDSplitString.Split(Chr(253))
        For iTmp As Integer = 0 To Arr.Length - 1
            If IsNumeric(Arr(iTmp)) Then
                Try
                    ' A value too large for Integer throws here and is skipped by the empty Catch.
                    Dim TmpId As Integer = CInt(Val(Arr(iTmp)))
                    If strRet.Length > 0 Then
                        strRet += ", " & TmpId.ToString
                    Else
                        strRet += TmpId.ToString
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
        Return strRet
    End Function
End Class
