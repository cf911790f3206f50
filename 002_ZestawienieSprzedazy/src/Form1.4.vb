Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB
Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Returns False as soon as one filter control fails to initialise; every later step guarded by
    ''' "If init_form" is then skipped, but the unguarded steps still run.
    ''' </summary>
    Friend Function init_form() As Boolean
        init_form = True

        ' An empty setting is replaced by "-1" and written back at once, so the next start reads a
        ' stored value.
        If String.IsNullOrEmpty(VStrL8) Then
            VStrL8 = "-1"
            WriteConfig(Nothing, Nothing)
        End If

        If String.IsNullOrEmpty(VStrL9) Then
            VStrL9 = "-1"
            WriteConfig(Nothing, Nothing)
        End If

        ' When GTWersja is at least 4300 the Model column and the model filter are offered;
        ' otherwise both are left out.
        If GTWersja >= 4300 Then
            CzyJestModel = True
        Else
            CzyJestModel = False
        End If

        ' The setting must hold two comma-separated lists joined by Chr(253); a value without that
        ' separator is replaced whole by the default and saved.
        If String.IsNullOrEmpty(VStrL10) OrElse Not VStrL10.Contains(Chr(253)) Then
            VStrL10 = "10,11,12" & Chr(253) & "10,11,14"
            WriteConfig(Nothing, Nothing)
        End If


        KhPolaWlasne = ListaPolPolWlasnych(SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci,
                                           {PolaWlasneTypEnum.Tekst, PolaWlasneTypEnum.Data, PolaWlasneTypEnum.Liczba, PolaWlasneTypEnum.Kwota}, -12, "", Nothing)

        TwPolaWlasne = ListaPolPolWlasnych(SqlConn, PolaWlasneTypEnum.StandardoweTowary,
                                           {PolaWlasneTypEnum.Tekst, PolaWlasneTypEnum.Data, PolaWlasneTypEnum.Liczba, PolaWlasneTypEnum.Kwota}, -14, "", Nothing)

        ' Ordered by type, subtype and abbreviation, so rows of one document type come together.
        sql_Select(SqlConn, True, DTDokDef,
                  "SELECT dd_id,dd_Nazwa, dd_Skrot,dd_DokTyp,dd_DokPodtyp FROM dbo.dok_DokumentDefiniowalny ORDER BY dd_DokTyp, dd_DokPodtyp, dd_Skrot",
                  "Błąd ładowania listy dokumentów definiowalnych Navireo", Nothing, 1500, Nothing)

        ' Each expression is an SQL fragment, so the table aliases it uses (A, K, GK, KC, UO, BR,
        ' RG) must be defined by the query that receives it.
        KhPola.Add(New PolaWlasne(10, "Symbol Kontrahenta", "adr_Symbol", 130, "A.adr_Symbol", True))
        KhPola.Add(New PolaWlasne(11, "Nazwa Kontrahenta", "adr_Nazwa", 230, "A.adr_Nazwa", True))
        ' Line feeds become spaces so a multi-line full name fits in one grid row.
        KhPola.Add(New PolaWlasne(14, "Nazwa Pełna Kontrahenta", "adr_NazwaPelna", 230, "Replace (A.adr_NazwaPelna,char (10),' ')", True))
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
        ' LTRIM and RTRIM drop the joining space when the first or last name is missing; both
        ' missing gives an empty string.
        KhPola.Add(New PolaWlasne(25, "Opiekun", "kh_OpiekunNz", 150, "LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'')))", True))
        KhPola.Add(New PolaWlasne(26, "Branża", "bra_Nazwa", 100, "ISNULL (BR.bra_Nazwa,'')", True))
        KhPola.Add(New PolaWlasne(27, "Region", "reg_Nazwa", 100, "ISNULL (RG.reg_Nazwa,'')", True))

        ' Custom contractor fields are appended after the fixed ones, so KhPolaWlasne must be
        ' loaded before this call.
        KhPola = DodajPolaWlasneCol(KhPolaWlasne, KhPola)


        ' A row with no matching T record gets the fixed symbol 'Usl.Jednorazowa' and a name
        ' derived from P.ob_Opis.
        TwPola.Add(New PolaWlasne(10, "Symbol towaru", "adr_Symbol", 150, "ISNULL (T.tw_symbol,'Usl.Jednorazowa')", True))
        TwPola.Add(New PolaWlasne(11, "Nazwa towaru", "adr_Nazwa", 300, "ISNULL (T.tw_nazwa,dbo.fnElementUslugiJednorazowej (1,P.ob_Opis))", True))
        TwPola.Add(New PolaWlasne(12, "Opis towaru", "adr_Opis", 300, "ISNULL (T.tw_Opis,'')", True))
        TwPola.Add(New PolaWlasne(20, "Symbol dostawcy", "tw_DostSymbol", 150, "ISNULL (T.tw_DostSymbol,'')", True))
        TwPola.Add(New PolaWlasne(21, "JM", "tw_JednMiary", 40, "ISNULL (T.tw_JednMiary,'')", True))
        TwPola.Add(New PolaWlasne(13, "Kod Kreskowy", "adr_Adres", 150, "ISNULL (T.tw_PodstKodKresk,'')", True))
        TwPola.Add(New PolaWlasne(22, "Grupa", "grt_Nazwa", 100, "ISNULL (GT.grt_Nazwa,'')", True))
        TwPola.Add(New PolaWlasne(23, "Cechy", "tw_Cechy", 170, "ISNULL (TC.tw_Cechy,'')", True))
        If CzyJestModel Then
            TwPola.Add(New PolaWlasne(24, "Model", "mdt_Nazwa", 100, "ISNULL (MD.mdt_Nazwa,'')", True))
        End If
        TwPola.Add(New PolaWlasne(25, "Uwagi", "tw_Uwagi", 200, "ISNULL (T.tw_Uwagi,'')", True))
        ' The producer symbol is appended in parentheses only when a producer row is joined, e.g.
        ' name "Abc" with symbol "P1" gives "Abc (P1)".
        TwPola.Add(New PolaWlasne(26, "Producent", "tw_prod", 300, "LTRIM (RTRIM (ISNULL (PR.adr_Nazwa,'')+CASE WHEN PR.adr_IdObiektu IS NOT NULL THEN ' ('+PR.adr_Symbol+')' ELSE '' END))", True))

        TwPola = DodajPolaWlasneCol(TwPolaWlasne, TwPola)


        ' Every grouping list supplies ids 10 to 13 with the aliases adr_Symbol, adr_Nazwa,
        ' adr_Adres and adr_Opis, the same aliases the first contractor columns use; entries that
        ' only repeat the group key carry a negative width.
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
        ' This list has no key column, so constants are used: every row gets 'Razem', and CAST
        ' keeps the columns typed as text.
        OkrPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "CAST ('' as varchar)", True))
        OkrPola.Add(New PolaWlasne(11, "Razem", "adr_Nazwa", 100, "CAST ('Razem' as varchar)", True))
        OkrPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "CAST ('' as varchar)", True))
        OkrPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "CAST ('' as varchar)", True))
        OpkPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))", True))
        ' '(brak)' replaces only a missing surname; LTRIM strips the space left by a missing first
        ' name, so with both NULL the value is exactly "(brak)".
        OpkPola.Add(New PolaWlasne(11, "Opiekun", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,'(brak)')))", True))
        OpkPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))", True))
        OpkPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "RTRIM (ISNULL (UO.uz_Imie,'')+' '+ISNULL (UO.uz_Nazwisko,''))", True))
        ProdPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", 150, "LTRIM (RTRIM (ISNULL (PR.adr_Symbol,'(brak)')))", True))
        ProdPola.Add(New PolaWlasne(11, "Producent", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (PR.adr_Nazwa,'(brak)')))", True))
        ' A NULL street or city makes the whole concatenation NULL, so '(brak)' is shown instead
        ' of half an address.
        ProdPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", 300, "LTRIM (RTRIM (ISNULL (PR.adr_adres+' '+PR.adr_Miejscowosc,'(brak)')))", True))
        ProdPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (ISNULL (PR.adr_Nazwa,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(11, "Dokument wystawił", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        WystPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (ISNULL (D.dok_Wystawil,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(10, "Symbol", "adr_Symbol", -130, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(11, "Dokument wystawił", "adr_Nazwa", 200, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(12, "Adres", "adr_Adres", -130, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))
        OdebPola.Add(New PolaWlasne(13, "Opis", "adr_Opis", -130, "LTRIM (RTRIM (ISNULL (D.dok_Odebral,'(brak)')))", True))

        ' Symbol and name are joined with " - ", e.g. symbol "M1" and name "Główny" give "M1 -
        ' Główny".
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
        ' With no recorded last payment, a document whose value is zero counts as paid on its
        ' issue date, so zero-value documents always get a payment date.
        DokPola.Add(New PolaWlasne(19, "Zapłacono", "dok_DataZapl", 80, "(CASE WHEN VR.nzf_DataOstatniejSplaty IS NULL AND D.dok_KwWartosc=0 THEN D.dok_DataWyst ELSE VR.nzf_DataOstatniejSplaty END)", True))
        DokPola.Add(New PolaWlasne(16, "Mag", "dok_MagIdD", -120, "D.dok_MagId", True))
        DokPola.Add(New PolaWlasne(17, "DNR", "dok_NumR", -120, "D.dok_Nr", True))
        DokPola.Add(New PolaWlasne(18, "DT", "dok_TypD", -120, "D.dok_Typ", True))
        ' Runs only after all column lists, custom fields included, are complete.
        UstalCoWidacKolumny()


        ' Each id reads as type * &H10000 + subtype, e.g. &H20001 is type 2, subtype 1 and
        ' &H3E0000 is type 62. Every DokumentDefNavireo call below takes the same type number as
        ' the built-in entries just before it, so the list stays grouped by type.
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20000, "FS - Faktura Sprzedaży", "FS"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20001, "FSd - Faktura Sprzedaży detaliczna", "FSd"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20002, "FSz - Faktura Sprzedaży zbiorcza", "FSz"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20003, "FSzal - Faktura Sprzedaży zaliczkowa", "FSzal"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20004, "FSzc - Faktura Sprzedaży zaliczkowa cząstkowa", "FSzc"))
        DokSp.Add(New Wybor_Opcji.StrDaneOpcjiPozycje(&H20005, "FSzk - Faktura Sprzedaży zaliczkowa końcowa", "FSzk"))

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

        LOkres.Init(lk_Okres, enumWyborDatyOkresyZst.BiezacyRok, ToolTip1, False)

        ' PrgInit stays False while the filters are being filled and is set True only at the end
        ' of this method.
        PrgInit = False

        ' Lists only active warehouses (mag_Status=1) that have no sl_magazynprofil row for the
        ' current user. Unlike the calls after it, this one assigns init_form without checking it
        ' first.
        init_form = OpcMag.Init(lk_mag, "Wybierz Magazyn", SqlConn, "SELECT mag_Id, mag_Symbol +' - '+mag_Nazwa as mag_nazwa FROM dbo.sl_magazyn WHERE mag_Status=1 AND (NOT EXISTS (SELECT * FROM sl_magazynprofil WHERE pf_idObiektu = mag_id AND pf_idUzytkownika=" + GTUserId.ToString + "))", True, True, "dowolny", False, ToolTip1, Nothing, False)

        ' From here on each control is initialised only while every earlier one succeeded.
        If init_form Then init_form = OpcKhGrupa.Init(lk_KhGrupa, "Wybierz grupę kontrahentów", SqlConn, "SELECT grk_id, grk_Nazwa FROM dbo.sl_GrupaKh", True, True, "dowlona", True, ToolTip1, Nothing, False)
        ' The click handler is attached only after a successful Init.
        If init_form Then OpcKhGrupa.DodajUruchomienieProceduryPoKliknieciu(AddressOf ReloadKhGrupa)
        If init_form Then init_form = OpcTwGrupa.Init(lk_TwGrupa, "Wybierz grupę towarów", SqlConn, "SELECT grt_id, grt_Nazwa FROM dbo.sl_GrupaTw", True, True, "dowlona", True, ToolTip1, Nothing, False)

        If init_form Then init_form = OpcKhCecha.Init(lk_KhCecha, "Wybierz cechę kontrahentów", SqlConn, "SELECT ckh_id, ckh_Nazwa FROM dbo.sl_CechaKh", True, True, "dowlona", True, ToolTip1, Nothing, False)
        If init_form Then init_form = OpcTwCecha.Init(lk_TwCecha, "Wybierz cechę towarów", SqlConn, "SELECT ctw_id, ctw_Nazwa FROM dbo.sl_CechaTw", True, True, "dowlona", True, ToolTip1, Nothing, False)

        If CzyJestModel Then
            If init_form Then init_form = OpcTwModel.Init(lk_TwModel, "Wybierz model towarów", SqlConn, "SELECT mdt_id, mdt_Nazwa FROM dbo.sl_ModelTw", True, True, "dowlony", False, ToolTip1, Nothing, False)
        Else
            lk_TwModel.Visible = False
            lb_TwModel.Visible = False
        End If

        ' The ids are distinct powers of two, so any set of them sums to a unique value, e.g.
        ' Towar + Usługa = 3.
        If init_form Then init_form = OpcTwRodzaj.Init(lk_TwRodzaj, "Wybierz rodzaj towarów",
                   New List(Of Wybor_Opcji.StrDaneOpcjiPozycje) From {
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(1, "Towar", "T"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(2, "Usługa", "U"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(4, "Opakowanie", "O"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(8, "Komplet", "K"),
                                   New Wybor_Opcji.StrDaneOpcjiPozycje(16, "Opłata", "OP")},
                   True, "dowolny", False, ToolTip1, False)


        ' TOP 10000 caps the number of users offered.
        If init_form Then init_form = OpcOpiekun.Init(lk_OpiekunKh, "Wybierz opiekuna", SqlConn, "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_Imie+' '+uz_Nazwisko)) as uz_nazwa FROM dbo.pd_Uzytkownik", True, True, "dowlony", True, ToolTip1, Nothing, False)

        If init_form Then init_form = OpcWystawil.Init(lk_WystawilDok, "Wybierz wystawiającego dokument", SqlConn, "SELECT TOP 10000 uz_id, LTRIM (RTRIM (uz_imie+' '+uz_Nazwisko)) as uz_nazwa FROM dbo.pd_Uzytkownik", True, True, "dowlony", False, ToolTip1, Nothing, False)
        If init_form Then init_form = OpcKategoria.Init(lk_Kategoria, "Wybierz kategorię dokumentu", SqlConn, "SELECT TOP 10000 kat_id, kat_nazwa FROM dbo.sl_Kategoria", True, True, "dowlona", True, ToolTip1, Nothing, False)

        '----------- tylko do tej wersji dokumentow
        If init_form Then init_form = OpcWojewodztwo.Init(lk_Wojewodztwo, "Wybierz wojewodztwo", SqlConn, "SELECT woj_id, woj_Nazwa FROM dbo.sl_Wojewodztwo", True, True, "dowlone", False, ToolTip1, Nothing, False)
        If init_form Then OpcWojewodztwo.ZaznaczID(-1, True)
        OpcDokWybor.TekstLinkaBezSpacji = True
        If init_form Then init_form = OpcDokWybor.Init(lk_Dokumenty, "Wybierz dokumenty", DokSp, False, "dowolna", False, ToolTip1, False)

        ' The link is limited to 150 pixels less than the form's width at this moment; resizing
        ' the form later does not change the limit.
        lk_Kontrahent.MaximumSize = New Size(New Point(Width - 150, 15))
        If init_form Then init_form = OpcFirma.Init(lk_Kontrahent, Me, "Wybierz Firmę", SqlConn, Wybor_OpcjiKhTw.enumRodzajListy.Kontrahenci, Wybor_OpcjiKhTw.enumAktywnosc.Dowolny, "",
                                       True, True, "dowlony", True,
                                       ToolTip1, Nothing)

        ' Only distinct cities of contractor addresses with adr_TypAdresu=1 are loaded; they fill
        ' cmb_miasto further down.
        If init_form Then init_form = sql_Select(SqlConn, True, miasta, "SELECT DISTINCT adr_Miejscowosc FROM dbo.kh__kontrahent INNER JOIN adr__Ewid ON kh_id=adr_IdObiektu and adr_TypAdresu=1 ORDER BY adr_Miejscowosc",
                  "Błąd odczytu danych miast", Nothing, 1500, Nothing)


        'GT
        If init_form Then init_form = cmbM_waluta.Init(lk_Waluta, True, "(dowolna)", False, "", False)
        If init_form Then init_form = cmbM_sumowanie.Init(lk_sumowanie, False, "", False, "", False)
        If init_form Then cmbM_sumowanie.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf SumowanieZmiana)

        If init_form Then init_form = cmbM_PlatnoscDok.Init(lk_DokPlatnosc, False, "", False, "", False)
        If init_form Then cmbM_PlatnoscDok.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf PlatnoscZmiana)
        If init_form Then init_form = cmbM_PlatnoscDok.Dodaj({"Wszystkie dokumenty",
                                                  "Tylko dokumenty opłacone (bez względu na termin)",
                                                  "Tylko dokumenty opłacone w terminie + dni:"}, 1, 1)

        If init_form Then init_form = cmbM_ZyskDok.Init(lk_ZyskPlatnosc, False, "", False, "", False)
        If init_form Then cmbM_ZyskDok.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf PlatnoscZyskZmiana)
        If init_form Then init_form = cmbM_ZyskDok.Dodaj({"Bez względu na płatność",
                                                 "Tylko dokumenty opłacone (bez względu na termin)",
                                                 "Tylko dokumenty opłacone w terminie + dni:"}, 1, 1)

        If init_form Then init_form = cmbM_TwAkt.Init(lk_TwAktywny, True, "(wszystkie)", False, "", False)
        If init_form Then init_form = cmbM_TwAkt.Dodaj({"aktywne", "nieaktywne"}, 1, -2)
        ' Selects the "(wszystkie)" entry given to Init, so no activity filter applies at start.
        If init_form Then init_form = cmbM_TwAkt.WybierzDowolny

        'KH
        If init_form Then init_form = cmbM_KhAkt.Init(lk_KhAktywny, True, "(wszyscy)", False, "", False)
        If init_form Then init_form = cmbM_KhAkt.Dodaj({"aktywni", "nieaktywni"}, 1, -2)
        If init_form Then init_form = cmbM_KhAkt.WybierzDowolny
        If init_form Then init_form = cmbM_CoLiczyc.Init(lk_CoLiczyc, False, "", False, "", False)
        If init_form Then init_form = WypelnijCoLiczyc(False, False)

        If init_form Then init_form = cmbM_CoLiczyc.WybierzOpcjeID(1)
        If init_form Then cmbM_CoLiczyc.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf cmb_co_liczyc_SelectedIndexChanged)
        ' The handler is attached only after option 1 is selected, so it is called once here to
        ' apply that starting choice; this call happens even when init_form is False.
        cmb_co_liczyc_SelectedIndexChanged()

        If init_form Then init_form = cmbM_Prowizja.Init(lk_ProwJaka, False, "", False, "", False)
        If init_form Then cmbM_Prowizja.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf ProwizjaJakaZmiana)
        If init_form Then init_form = cmbM_Prowizja.Dodaj({"Liczona od zysku", "Liczona od obrotu netto"}, 1, 1)

        If init_form Then init_form = cmbM_waluta.Dodaj(SqlConn, "SELECT wl_id, wl_Symbol+' - '+wl_nazwa as wl_nazwa FROM dbo.sl_Waluta", "wl_id", "wl_nazwa", -1, Nothing, "")
        If init_form Then init_form = cmbM_waluta.WybierzDowolny()


        If init_form Then init_form = cmbM_Okres.Init(lk_Platnosc, False, "", False, "", False)
        If init_form Then init_form = cmbM_Okres.Dodaj({"Okres (Data wystawienia):", "Okres (Data Płatności):", "Okres (Data zak.dostawy):"}, 1, 1)

        If init_form Then init_form = cmbM_firma.Init(lk_Firma, False, "", False, "", False)
        If init_form Then init_form = cmbM_firma.Dodaj({"Kontrahent", "Odbiorca"}, 1, 1)
        If init_form Then cmbM_firma.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf OdbiorcaPlatnik)

        If init_form Then
            ' The ids, not the list order, identify the period: "dzień" is listed first but has id
            ' 6, and "brak" is -2.
            cmbM_sumowanie.Dodaj("dzień", 6, False, Nothing, "")
            cmbM_sumowanie.Dodaj("tydzień", 1, False, Nothing, "")
            cmbM_sumowanie.Dodaj("miesiąc", 2, True, Nothing, "")
            cmbM_sumowanie.Dodaj("kwartał", 3, False, Nothing, "")
            cmbM_sumowanie.Dodaj("półrocze", 4, False, Nothing, "")
            cmbM_sumowanie.Dodaj("rok", 5, False, Nothing, "")
            cmbM_sumowanie.Dodaj("brak", -2, False, Nothing, "")
        End If

        ' Cleared before refilling so a repeated call does not duplicate cities.
        cmb_miasto.Items.Clear()


        ' Pre-selects every listed type except those where GTTypDokumentu gives 15 or 16, type 2
        ' with subtype 1, and types found in ListDokZak, ListDokWz or ListDokPz. This loop runs
        ' even when an earlier Init failed.
        For i = 0 To DokSp.Count - 1
            If Not ((GTTypDokumentu(DokSp(i).OpcId) = 2 And GTPodTypDokumentu((DokSp(i).OpcId)) = 1) _
           Or GTTypDokumentu(DokSp(i).OpcId) = 16 Or GTTypDokumentu(DokSp(i).OpcId) = 15 Or ListDokZak.Contains(GTTypDokumentu(DokSp(i).OpcId)) _
           Or ListDokWz.Contains(GTTypDokumentu(DokSp(i).OpcId)) Or ListDokPz.Contains(GTTypDokumentu(DokSp(i).OpcId))) Then
                OpcDokWybor.ZaznaczID(DokSp(i).OpcId, False)
            End If
        Next

        If init_form Then
            ' The user's default warehouse GTMagazynId is passed as a one-element array.
            OpcMag.ZaznaczID(New Integer(0) {GTMagazynId})

            ' "(dowolne)" takes index 0, which is selected below; city names start at index 1.
            cmb_miasto.Items.Add("(dowolne)")
            For i = 0 To miasta.Rows.Count - 1
                cmb_miasto.Items.Add(miasta.Rows(i)("adr_Miejscowosc"))
            Next

            cmb_miasto.SelectedIndex = 0
            PrgInit = True
            dgv.Focus()
        End If

        ' These checks run whether or not initialisation succeeded.
        SprawdzUzytkownikKoszty()
        SprawdzUzytkownikOpiekun()
        SprawdzUzytkownikWystawca()

        ' Set True even when init_form is False.
        PrgInit = True
    End Function

End Class
