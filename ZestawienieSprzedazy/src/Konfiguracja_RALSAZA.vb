Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ADODB

''' <summary>
''' One row of ralsaza_konfiguracja per program id and konf id, with fixed typed slots. The
''' constructor loads or creates the row and WriteConfig saves it. The shared trial checks keep
''' their state in string slots of such a row.
''' </summary>
Public Class Konfiguracja_RALSAZA

    ''' <summary>
    ''' Stays False when the constructor could neither upgrade nor create the table, or could not
    ''' read it. WriteConfig then returns False before touching the database.
    ''' </summary>
    Private ReadOnly Pinitialized As Boolean = False

    ''' <summary>
    ''' The connection and both ids are set only by the constructor. WriteConfig uses PrgId and
    ''' KonfId for the first INSERT and PrgId in the UPDATE's WHERE clause.
    ''' </summary>
    Private ReadOnly PMyConnection As SqlClient.SqlConnection = Nothing
    Private ReadOnly PrgId As System.Int32 = -1
    Private ReadOnly KonfId As System.Int32 = -1
#Region "Properties"

    ''' <summary>
    ''' konf_id of the loaded row. -1 means no row exists yet, so the next WriteConfig inserts one
    ''' before updating it.
    ''' </summary>
    Private RKonfId As System.Int32 = -1


    ''' <summary>
    ''' True until a row is read from the database or a WriteConfig succeeds.
    ''' </summary>
    Public Property DefaultData() As Boolean = True

    Public Property VBool1() As Boolean = False
    Public Property VBool2() As Boolean = False
    Public Property VBool3() As Boolean = False
    Public Property VBool4() As Boolean = False
    Public Property VBool5() As Boolean = False
    Public Property VBool6() As Boolean = False
    Public Property VBool7() As Boolean = False
    Public Property VBool8() As Boolean = False
    Public Property VBool9() As Boolean = False
    Public Property VBool10() As Boolean = False


    ''' <summary>
    ''' Slots 1 to 7 are trimmed and cut to 255 characters on save, to fit varchar(255).
    ''' </summary>
    Public Property VStr1() As String = ""
    Public Property VStr2() As String = ""
    Public Property VStr3() As String = ""
    Public Property VStr4() As String = ""
    Public Property VStr5() As String = ""
    Public Property VStr6() As String = ""
    Public Property VStr7() As String = ""

    ''' <summary>
    ''' The L slots are trimmed and cut to 5000 characters on save, to fit varchar(5000).
    ''' </summary>
    Public Property VStrL8() As String = ""
    Public Property VStrL9() As String = ""
    Public Property VStrL10() As String = ""

    ''' <summary>
    ''' The SL slots are nvarchar(max): trimmed on save but never shortened.
    ''' </summary>
    Public Property VStrSL11() As String = ""
    Public Property VStrSL12() As String = ""

    ''' <summary>
    ''' -65535 marks an unset number. It is saved as that literal value, not as NULL, and a NULL
    ''' column is read back as -65535.
    ''' </summary>
    Public Property VInt1() As System.Int32 = -65535
    Public Property VInt2() As System.Int32 = -65535
    Public Property VInt3() As System.Int32 = -65535
    Public Property VInt4() As System.Int32 = -65535
    Public Property VInt5() As System.Int32 = -65535
    Public Property VInt6() As System.Int32 = -65535
    Public Property VInt7() As System.Int32 = -65535
    Public Property VInt8() As System.Int32 = -65535
    Public Property VInt9() As System.Int32 = -65535
    Public Property VInt10() As System.Int32 = -65535
    Public Property VInt11() As System.Int32 = -65535
    Public Property VInt12() As System.Int32 = -65535
    Public Property VInt13() As System.Int32 = -65535
    Public Property VInt14() As System.Int32 = -65535
    Public Property VInt15() As System.Int32 = -65535
    Public Property VInt16() As System.Int32 = -65535
    Public Property VInt17() As System.Int32 = -65535
    Public Property VInt18() As System.Int32 = -65535
    Public Property VInt19() As System.Int32 = -65535
    Public Property VInt20() As System.Int32 = -65535

    ''' <summary>
    ''' Same -65535 marker as the int slots; it is saved to the money column as a value.
    ''' </summary>
    Public Property VMoney1() As System.Decimal = -65535
    Public Property VMoney2() As System.Decimal = -65535
    Public Property VMoney3() As System.Decimal = -65535
    Public Property VMoney4() As System.Decimal = -65535
    Public Property VMoney5() As System.Decimal = -65535

    ''' <summary>
    ''' The 1800 value marks an unset date. Any date not after it is saved as NULL, and NULL is read
    ''' back as that value.
    ''' </summary>
    Public Property VDate1() As DateTime = #1/1/1800#
    Public Property VDate2() As DateTime = #1/1/1800#
    Public Property VDate3() As DateTime = #1/1/1800#
    Public Property VDateTime4() As DateTime = #1/1/1800#
    Public Property VDateTime5() As DateTime = #1/1/1800#
#End Region

    ''' <summary>
    ''' Sprawdzenie Wersji Demo na okres 10 dni
    ''' </summary>
    ''' <param name="Demo">Zostanie zwrócone 0 gdy program nie jest zablokowany trybem Demo</param>
    ''' <param name="WersjaUprawnien">Oczekuje się maksimum</param>
    ''' <param name="Reg_Proj">Nazwa Projektu</param>
    ''' <param name="konf">Obiekt Konfiguracja_RALSAZA którego użyto do zapisywania informacji dId101</param>
    ''' <param name="DemoStringId">Numer Identyfikatora</param>
    ''' <param name="ControlWersjaDemo">Ekran formularza na którym ma być wyświetlona informacja dId101</param>
    Public Shared Function SprawdzWersjaDemo10dni(ByRef Demo As Boolean, _
                                                   WersjaDoPisania As Boolean, _
                                                   ByRef WersjaUprawnien As System.Int32, _
                                                   MySqlConn As SqlClient.SqlConnection, _
                                                   Reg_Proj As String, _
                                                   konf As Konfiguracja_RALSAZA, _
                                                   DemoStringId As System.Int32, _
                                                   ControlWersjaDemo As System.Windows.Forms.Label) As Boolean

        ' Ten-day trial stored in the caller's konf, in the string slot chosen by DemoStringId (1
        ' to 12). With any other id the slot reads as empty and nothing is stored, so every call
        ' behaves as a first run. Returns False only when the trial is over and neither fixed
        ' number matches.
        Dim SqlDt As New DateTime
        Dim DzisDzien As DateTime
        Dim DemoDo As DateTime
        Dim tmpstring As String
        Dim Tabparam() As String
        Dim StatusTestow As String = ""
        Dim Kod_Dp_OK As Boolean = True

        ' And evaluates every operand, so SprawdzNip runs even when Demo is False. When the check
        ' is skipped, the label is hidden and the result is True.
        If Demo And Not WersjaDoPisania = True And Not SprawdzNip(MySqlConn, "1234563218", False, Nothing) Then

            'Pobranie min. 2 dodatkowych parametrów informujących o statusie używania wersji demo
            'robi to poprzez zapisanie 2 nowych zakodowanych dat 
            'informacje o uruchomieniu i końcu trwania wersji testowej - tylko jako informacje dla użytkownika - pomocnicze
            'informacja o wersji startowej traktowana jest priorytetowo
            Select Case DemoStringId
                Case 1
                    StatusTestow = konf.VStr1
                Case 2
                    StatusTestow = konf.VStr2
                Case 3
                    StatusTestow = konf.VStr3
                Case 4
                    StatusTestow = konf.VStr4
                Case 5
                    StatusTestow = konf.VStr5
                Case 6
                    StatusTestow = konf.VStr6
                Case 7
                    StatusTestow = konf.VStr7
                Case 8
                    StatusTestow = konf.VStrL8
                Case 9
                    StatusTestow = konf.VStrL9
                Case 10
                    StatusTestow = konf.VStrL10
                Case 11
                    StatusTestow = konf.VStrSL11
                Case 12
                    StatusTestow = konf.VStrSL12
            End Select

            If ControlWersjaDemo IsNot Nothing Then ControlWersjaDemo.Visible = True

            ' Set on every trial path, whether or not the trial has ended.
            WersjaUprawnien = 999

            'Pobranie bieżącej daty z SQL lub zegara systemowego
            If Not sql_Select_Value(MySqlConn, True, SqlDt, "SELECT GETDATE () as DT", "DT", Nothing, Nothing, 1500, Nothing) Then SqlDt = DateTime.Now
            ' Server time is preferred over the local clock. Time of day is dropped so every
            ' comparison below is by whole day.
            DzisDzien = New DateTime(SqlDt.Year, SqlDt.Month, SqlDt.Day)


            ' An empty slot means a first run; the start is recorded below.
            If String.IsNullOrEmpty(StatusTestow) Then
                'Gdy Nie ma informacji o wersji Demo
                'jest to pierwsze uruchomienie
                '10 dni koniec wersji Demo 
                'bieżąca data - data przegladu licencji
                DemoDo = New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day)
                ' The end date is local today plus 10, while DzisDzien comes from the server.
                ' Started on day D, the program runs unlimited through D+10 inclusive and is
                ' limited from D+11.
                DemoDo = DemoDo.AddDays((10))
                ' Equal to today, so the clock-rollback check below cannot fire on a first run.
                SqlDt = DzisDzien
                'jest to pierwsze uruchomienie
                'aktywacja wersji Demo 
                info("Aktywowano próbną 10 dniową wersję testową programu " + Reg_Proj + System.Environment.NewLine + _
                       "Po minięciu okresu testowego funkcjonalność programu zostanie ograniczona do pracy z podmiotem DEMO o NIP 111-11-11-111")
            Else
                'Gdy istnieje informiacja o wersji demo
                'Program już był uruchamiany wcześniej
                'sprawdzenie czy nie był psuty

                'Pobranie max. 2 dodatkowych parametrów informujących o statusie używania wersji demo
                'robi to poprzez zapisanie 2 nowych zakodowanych dat 
                'informacje o uruchomieniu i końcu trwania wersji testowej - tylko jako informacje dla użytkownika - pomocnicze
                'informacja o wersji startowej traktowana jest priorytetowo
                Tabparam = StatusTestow.Split(Chr(&HFD))
                ' The stored value must be exactly two encoded parts separated by Chr(&HFD): the
                ' end date, then the last-run day. Any other shape counts as expired, and no
                ' rollback error is shown.
                If Tabparam.Length = 2 Then
                    'Odkodowanie pierwszej daty
                    tmpstring = PassDeCode(Tabparam(0))
                    'konwersja na datę
                    If tmpstring.Length <> 10 OrElse Not IsDate(tmpstring) OrElse _
                            Not DateTime.TryParse(tmpstring, DemoDo) Then
                        'Gdy nie udało się poprawnie sparsować
                        'ustawienie daty na styczeń 80
                        'data systemowa jest zawsze większa od tej daty
                        DemoDo = New DateTime(1980, 1, 1)
                    End If

                    'Verification for change data on computer
                    'SPR-332 - Wyłączenie wersji DEMO z okresowym dezaktywowaniem się po przestawieniu daty komputera na wcześniejszą
                    'jeśli data jest mniejsza to ustawiana na datę systemową
                    tmpstring = PassDeCode(Tabparam(1))
                    'konwersja na datę
                    If tmpstring.Length <> 10 OrElse Not IsDate(tmpstring) OrElse _
                            Not DateTime.TryParse(tmpstring, SqlDt) Then
                        'Gdy nie udało się poprawnie sparsować
                        DemoDo = New DateTime(1980, 1, 1)
                        ' An unreadable last-run day also expires the trial. Resetting it to today
                        ' keeps the rollback message from showing as well.
                        SqlDt = DzisDzien
                    End If
                Else
                    'ustawienie daty na styczeń 80
                    'data systemowa jest zawsze większa od tej daty
                    DemoDo = New DateTime(1980, 1, 1)
                    ' The 1980 value is before any current day, so this branch always ends as
                    ' expired.
                    SqlDt = DzisDzien
                End If
            End If

            ' A stored last-run day later than today means the clock went back. Example: last run
            ' D+5, today D+3 gives a negative compare. The 1980 end date set here is saved below,
            ' so the trial stays expired on later runs.
            If Date.Compare(DzisDzien, SqlDt) < 0 Then
                blad("Wykryto zmianę daty systemowej na wcześniejszą." + System.Environment.NewLine + _
                     "Wersja DEMO 10 dniowa została wyłączona !!!", Nothing, Nothing, Nothing)
                ' Once the 1980 value is stored, every later run decodes it and stays expired.
                DemoDo = New DateTime(1980, 1, 1)
            End If

            'Zakodowanie obu dat w jeden string do zapisania w bazie
            StatusTestow = PassCode(Str2Date(DemoDo, Str2DateEnum.yyyymmdd)) + Chr(&HFD) + PassCode(Str2Date(DzisDzien, Str2DateEnum.yyyymmdd))

            'Zapisanie danych w konfiguracji
            Select Case DemoStringId
                ' The end date is written back unchanged and the last-run day becomes today, so
                ' repeated starts never extend the trial.
                Case 1
                    konf.VStr1 = StatusTestow
                Case 2
                    konf.VStr2 = StatusTestow
                Case 3
                    konf.VStr3 = StatusTestow
                Case 4
                    konf.VStr4 = StatusTestow
                Case 5
                    konf.VStr5 = StatusTestow
                Case 6
                    konf.VStr6 = StatusTestow
                Case 7
                    konf.VStr7 = StatusTestow
                Case 8
                    konf.VStrL8 = StatusTestow
                Case 9
                    konf.VStrL9 = StatusTestow
                Case 10
                    konf.VStrL10 = StatusTestow
                Case 11
                    konf.VStrSL11 = StatusTestow
                Case 12
                    konf.VStrSL12 = StatusTestow
            End Select

            ' A failed save expires the trial for this run. The new value stays in konf in memory
            ' only.
            If Not konf.WriteConfig(Nothing, Nothing) Then DemoDo = New DateTime(1980, 1, 1)

            ' Compare >= 0 keeps the end day itself inside the trial.
            If Date.Compare(DemoDo, DzisDzien) >= 0 Then
                'Gdy jeszcze nie minął okres testowy
                info("Uruchomiono wersję testową programu." + System.Environment.NewLine + _
                     "Program będzie działał bez ograniczeń do dnia: " & Str2Date(DemoDo, Str2DateEnum.yyyymmdd))
                Demo = False

            Else
                'Gdy minął okres testowy Demo i nie ma podstaw do nadania kodu
                blad("Uruchomiono wersję DEMO programu. Minął 10 dniowy czas testowy." + System.Environment.NewLine + _
                     "Program bez ograniczeń działa tylko z podmiotem DEMO o numerze NIP 111-11-11-111", Nothing, Nothing, Nothing)
                ' Expired trial: Demo stays True unless one of the fixed numbers matches below.
                Kod_Dp_OK = False

            End If

            'Sprawdzenie czy nie używana jest Firma Demo                
            If SprawdzNip(MySqlConn, "111-11-11-111", False, Nothing) Or SprawdzNip(MySqlConn, "123-456-32-18", False, Nothing) Then
                ' This override also applies after a detected clock rollback. Or evaluates both
                ' calls.
                Kod_Dp_OK = True
                Demo = False
            End If


        Else
            If ControlWersjaDemo IsNot Nothing Then ControlWersjaDemo.Visible = False

        End If

        ' True whenever the trial check was skipped.
        Return Kod_Dp_OK

    End Function


    ''' <summary>
    ''' Sprawdzanie i wyświetlanie formatki Demo
    ''' </summary>
    ''' <param name="InfoDemo14Dni">Możliwe znaczniki RegProj, cr, DemoData</param>
    ''' <param name="InfoDemoTrwa">Możliwe znaczniki DemoData</param>
    ''' <returns>False gdy program kończy działanie</returns>
    ''' <remarks>Dla LicenseId równej 99999 podstawiana jest data przekroczenia licencji</remarks>
    Public Shared Function SprawdzWersjaDemoCzasowa(ByVal ProgramId As Integer, _
                                                  ByRef Demo As Boolean, _
                                                  WersjaDoPisania As Boolean, _
                                                  ByRef WersjaUprawnien As System.Int32, _
                                                  MySqlConn As SqlClient.SqlConnection, _
                                                  Reg_Proj As String, _
                                                  ByRef LicDemoData As Date, _
                                                  LicenseId As Integer, _
                                                  ControlWersjaDemo As System.Windows.Forms.Label, LicNip As String, Optional NieWyswietlajInfoDemo As Boolean = False, _
                                                  Optional InfoDemo14Dni As String = "<c><b>Aktywowano czasową wersję próbną programu <RegProj></b><cr>Wersja DEMO aktywna do dnia: <DemoData><cr>Po minięciu okresu testowego funkcjonalność programu zostanie ograniczona do pracy z podmiotem DEMO o NIP 111-11-11-111", _
                                                  Optional InfoDemoTrwa As String = "<c><b>Uruchomiono wersję testową programu.</b><cr>Program będzie działał bez ograniczeń do dnia: <DemoData>", _
                                                  Optional InfoDemoMinelo As String = "<c><b>Uruchomiono wersję DEMO programu. Minął czas testowy.</b><cr>Program bez ograniczeń działa tylko z podmiotem DEMO o numerze NIP 111-11-11-111") As Boolean

        ' Trial of 15 days, or the licence date. State lives in VStr7 of this program's own record
        ' with konf id 6. LicDemoData returns the effective end date, or the fixed far-future date
        ' when the check is skipped. The result is False when the trial is over, or when the user
        ' answers OK to the first-run notice.
        Dim SqlDt As New DateTime
        Dim DzisDzien As DateTime
        Dim DemoDo As DateTime
        Dim tmpstring As String
        Dim Tabparam() As String
        Dim konf As Konfiguracja_RALSAZA
        Dim Kod_Dp_OK As Boolean = True

        'Pobranie bieżącej daty z SQL lub zegara systemowego
        If Not sql_Select_Value(MySqlConn, True, SqlDt, "SELECT GETDATE () as DT", "DT", Nothing, Nothing, 1500, Nothing) Then SqlDt = DateTime.Now
        DzisDzien = New DateTime(SqlDt.Year, SqlDt.Month, SqlDt.Day)

        ' 9999 for the writing version or the fixed number. Otherwise it is set only on the trial
        ' path below and left unchanged when neither applies.
        If WersjaDoPisania OrElse SprawdzNip(MySqlConn, "123-456-32-18", False, Nothing) Then WersjaUprawnien = 9999

        ' AndAlso short-circuits here, so SprawdzNip is skipped when Demo is False.
        If Demo AndAlso Not WersjaDoPisania AndAlso Not SprawdzNip(MySqlConn, "123-456-32-18", False, Nothing) Then

            'Pobranie min. 2 dodatkowych parametrów informujących o statusie używania wersji demo
            'robi to poprzez zapisanie 2 nowych zakodowanych dat 
            'informacje o uruchomieniu i końcu trwania wersji testowej - tylko jako informacje dla użytkownika - pomocnicze
            'informacja o wersji startowej traktowana jest priorytetowo
            konf = New Konfiguracja_RALSAZA(MySqlConn, 6, ProgramId, Nothing)
            ' Always slot VStr7 of record 6, whatever the caller uses elsewhere.
            tmpstring = konf.VStr7

            If ControlWersjaDemo IsNot Nothing Then ControlWersjaDemo.Visible = True

            WersjaUprawnien = 9999

            If String.IsNullOrEmpty(tmpstring) Then
                'Gdy Nie ma informacji o wersji Demo
                'jest to pierwsze uruchomienie
                '15 dni koniec wersji Demo 
                'bieżąca data - data przegladu licencji
                DemoDo = New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day)
                ' On a first run the licence date replaces today+15 only for LicenseId 99999 with
                ' a matching LicNip. Otherwise, started on day D, the trial ends at D+15.
                If LicenseId = 99999 AndAlso SprawdzNip(MySqlConn, LicNip, False, Nothing) Then
                    DemoDo = LicDemoData
                Else
                    DemoDo = DemoDo.AddDays((15))
                End If
                ' Equal to today, so the rollback check cannot fire on a first run.
                SqlDt = DzisDzien
                If RALSAZADemoInfo.DemoInfoMsgBox(MySqlConn, ProgramId, _
                                  InfoDemo14Dni.Replace("<RegProj>", Reg_Proj).Replace("<DemoData>", dt2str(DemoDo, Daty2StrEnum.Dt2StrPolska)), False, True, False, False) = DialogResult.OK Then
                    ' This returns before anything is written. The slot stays empty, the next
                    ' start is again a first run, and Demo is left unchanged.
                    Return False
                End If
            Else
                'Gdy istnieje informiacja o wersji demo
                'Program już był uruchamiany wcześniej
                'sprawdzenie czy nie był psuty

                'Pobranie max. 2 dodatkowych parametrów informujących o statusie używania wersji demo
                'robi to poprzez zapisanie 2 nowych zakodowanych dat 
                'informacje o uruchomieniu i końcu trwania wersji testowej - tylko jako informacje dla użytkownika - pomocnicze
                'informacja o wersji startowej traktowana jest priorytetowo
                Tabparam = tmpstring.Split(Chr(&HFD))
                ' Same two-part rule as the ten-day check; any other shape counts as expired.
                If Tabparam.Length = 2 Then
                    'Odkodowanie pierwszej daty
                    'dla LicenseId równej 99999 podstawiana jest data przekroczenia licencji
                    'jako data startowa ale tylko dla firm posiadających licencji
                    tmpstring = PassDeCode(Tabparam(0))
                    If tmpstring.Length <> 10 OrElse Not IsDate(tmpstring) OrElse _
                            Not DateTime.TryParse(tmpstring, DemoDo) Then
                        'Gdy nie udało się poprawnie sparsować
                        'ustawienie daty na styczeń 80
                        'data systemowa jest zawsze większa od tej daty
                        DemoDo = New DateTime(1980, 1, 1)
                    End If

                    'Verification for change data on computer
                    'SPR-332 - Wyłączenie wersji DEMO z okresowym dezaktywowaniem się po przestawieniu daty komputera na wcześniejszą
                    'jeśli data jest mniejsza to ustawiana na datę systemową
                    tmpstring = PassDeCode(Tabparam(1))
                    'konwersja na datę
                    If tmpstring.Length <> 10 OrElse Not IsDate(tmpstring) OrElse Not DateTime.TryParse(tmpstring, SqlDt) Then
                        'Gdy nie udało się poprawnie sparsować
                        DemoDo = New DateTime(1980, 1, 1)
                        SqlDt = DzisDzien
                    End If

                    ' The licence date replaces only a readable stored end date. A 1980 end date
                    ' stays expired, and the rollback check below can still expire it.
                    If LicenseId = 99999 AndAlso (DemoDo > New DateTime(1980, 1, 1)) AndAlso SprawdzNip(MySqlConn, LicNip, False, Nothing) Then
                        DemoDo = LicDemoData
                    End If
                Else
                    'ustawienie daty na styczeń 80
                    'data systemowa jest zawsze większa od tej daty
                    DemoDo = New DateTime(1980, 1, 1)
                    SqlDt = DzisDzien
                End If
            End If

            ' A stored last-run day later than today sets the 1980 end date, and that value is
            ' saved below.
            If Date.Compare(DzisDzien, SqlDt) < 0 Then
                blad("Wykryto zmianę daty systemowej na wcześniejszą." + System.Environment.NewLine + _
                     "Wersja DEMO czasowa została wyłączona !!!", Nothing, Nothing, Nothing)
                DemoDo = New DateTime(1980, 1, 1)
            End If

            'Zakodowanie obu dat w jeden string do zapisania w bazie
            tmpstring = PassCode(dt2str(DemoDo, Daty2StrEnum.Dt2StrPolska)) + Chr(&HFD) + PassCode(dt2str(DzisDzien, Daty2StrEnum.Dt2StrPolska))
            ' Dates here are written with Dt2StrPolska, not the Str2Date format of the ten-day
            ' check. Each routine reads back only what it wrote to its own slot.
            konf.VStr7 = tmpstring
            'Zapisanie danych w konfiguracji
            If Not konf.WriteConfig(Nothing, Nothing) Then DemoDo = New DateTime(1980, 1, 1)

            ' Compare >= 0 keeps the end day itself inside the trial.
            If Date.Compare(DemoDo, DzisDzien) >= 0 Then
                'Gdy jeszcze nie minął okres testowy
                If Not NieWyswietlajInfoDemo Then RALSAZADemoInfo.DemoInfoMsgBox(MySqlConn, ProgramId, InfoDemoTrwa.Replace("<DemoData>", dt2str(DemoDo, Daty2StrEnum.Dt2StrPolska)), True, True, False, False)
                Demo = False
            Else
                'Gdy już minął okres testowy Demo
                RALSAZADemoInfo.DemoInfoMsgBox(MySqlConn, ProgramId, InfoDemoMinelo, True, True, False, False)

                ' LicDemoData still receives the expired end date below.
                Kod_Dp_OK = False

            End If

            'Zwracanie wyniku
            LicDemoData = DemoDo


            'Sprawdzenie czy nie używana jest Firma Demo                
            If SprawdzNip(MySqlConn, "111-11-11-111", False, Nothing) Then
                ' The demo company lifts the limit even after expiry. The other fixed number is
                ' handled before the trial path.
                Kod_Dp_OK = True
                Demo = False
            End If

        Else
            ' Skipped check: no limit, and the fixed far-future end date is returned.
            Demo = False
            LicDemoData = #12/31/2099#
            If ControlWersjaDemo IsNot Nothing Then ControlWersjaDemo.Visible = False

        End If

        Return Kod_Dp_OK

    End Function

    ''' <summary>
    ''' Funkcja zapisuje konfigurację Konfig do bazy danych do Tabeli SQL Table
    ''' </summary>
    ''' <param name="SQLConnection">Otawrte Połączenie do serwera SQL</param>
    ''' <param name="transSQL">Bieżąca transakcja, jeżeli ustawoina jest na Nothing lub nic to funkcja sama zarządza tranzakcją</param>
    ''' <returns>Funkcja zwraca wartość True Jeśli operacja zapisu do bazy SQL się powiodła</returns>
    Public Function WriteConfig(Optional SQLConnection As SqlConnection = Nothing, Optional transSQL As SqlTransaction = Nothing) As Boolean

        ' Saves every slot. With transSQL Nothing the method opens, commits or rolls back its own
        ' transaction. With a caller's transaction it leaves commit and rollback to the caller. A
        ' first save inserts the row and then updates it.
        Dim pMyConn_ As SqlClient.SqlConnection
        Dim tmpRKonfId As Integer
        Dim InsIdent_Id As Integer
        Dim transSQLtmp As SqlTransaction
        Dim rslt As Boolean = True

        ' An uninitialized instance returns before any transaction is opened.
        If Not Pinitialized Then
            Return False
        End If


        ' A passed connection overrides the one given to the constructor, for this call only.
        If SQLConnection Is Nothing Then
            pMyConn_ = PMyConnection
        Else
            pMyConn_ = SQLConnection
        End If

        'Używana tymczasowo do zapisywania danych po konwersji
        'fukcja używa RKonfId aby zapisać rekord z BD
        tmpRKonfId = RKonfId

        ' A failure to begin the transaction returns False with nothing written.
        If transSQL Is Nothing Then
            Try
                transSQLtmp = pMyConn_.BeginTransaction
            Catch ex As Exception
                blad("Błąd rozpoczęcia transakcji SQL", ex, Nothing, Nothing)
                Return False
            End Try

        Else
            transSQLtmp = transSQL
        End If

        'Gdy to pierwszy zapis
        If RKonfId = -1 Then

            ' The new konf_id comes from tbl_insIdent_max_id and must be above 0, or the save
            ' fails.
            InsIdent_Id = tbl_insIdent_max_id(pMyConn_, "ralsaza_konfiguracja", 1, transSQLtmp)

            If InsIdent_Id > 0 Then
                If sql_Exec(pMyConn_, True, "INSERT INTO ralsaza_konfiguracja (konf_id, konf_prgId, konf_konfId) VALUES (" + _
                              InsIdent_Id.ToString + "," + PrgId.ToString + "," + KonfId.ToString + ")", "Błąd dodania konfiguracji programu", transSQLtmp, Nothing, 1500) Then
                    ' Set before the UPDATE; restored at the rollback step if the rest fails, so
                    ' the next save inserts again.
                    RKonfId = InsIdent_Id
                Else
                    rslt = False
                End If
            Else
                rslt = False
            End If
        End If

        'Skompilowanie pełnego polecenia SQL
        Dim SQLcmd As String
        If rslt Then
            ' Numbers and bits are put in as literals; money, dates and strings go as parameters.
            ' The row is matched by konf_id and konf_prgId only.
            SQLcmd = "UPDATE dbo.ralsaza_konfiguracja SET " + _
                "konf_int1=" + VInt1.ToString() + _
                ", konf_int2=" + VInt2.ToString() + _
                ", konf_int3=" + VInt3.ToString() + _
                ", konf_int4=" + VInt4.ToString() + _
                ", konf_int5=" + VInt5.ToString() + _
                ", konf_int6=" + VInt6.ToString() + _
                ", konf_int7=" + VInt7.ToString() + _
                ", konf_int8=" + VInt8.ToString() + _
                ", konf_int9=" + VInt9.ToString() + _
                ", konf_int10=" + VInt10.ToString() + _
                ",  konf_int11=" + VInt11.ToString() + _
                ", konf_int12=" + VInt12.ToString() + _
                ", konf_int13=" + VInt13.ToString() + _
                ", konf_int14=" + VInt14.ToString() + _
                ", konf_int15=" + VInt15.ToString() + _
                ", konf_int16=" + VInt16.ToString() + _
                ", konf_int17=" + VInt17.ToString() + _
                ", konf_int18=" + VInt18.ToString() + _
                ", konf_int19=" + VInt19.ToString() + _
                ", konf_int20=" + VInt20.ToString() + _
                ", " & _
                (" konf_bool1=" + IIf(VBool1, "1", "0") + _
                ", konf_bool2=" + IIf(VBool2, "1", "0") + _
                ", konf_bool3=" + IIf(VBool3, "1", "0") + _
                ", konf_bool4=" + IIf(VBool4, "1", "0") + _
                ", konf_bool5=" + IIf(VBool5, "1", "0") + _
                ", ") & _
                (" konf_bool6=" + IIf(VBool6, "1", "0") + _
                ", konf_bool7=" + IIf(VBool7, "1", "0") + _
                ", konf_bool8=" + IIf(VBool8, "1", "0") + _
                ", konf_bool9=" + IIf(VBool9, "1", "0") + _
                ", konf_bool10=" + IIf(VBool10, "1", "0") + _
                ", ") & _
                " konf_money1=@vm1, konf_money2=@vm2, konf_money3=@vm3, konf_money4=@vm4, konf_money5=@vm5, konf_date1=@vd1, konf_date2=@vd2, konf_date3=@vd3, konf_date4=@vd4, konf_date5=@vd5, " & _
                " konf_str1=@vc1, konf_str2=@vc2, konf_str3=@vc3, konf_str4=@vc4, konf_str5=@vc5, konf_str6=@vc6, konf_str7=@vc7, konf_strL8=@vc8, konf_strL9=@vc9, konf_strL10=@vc10, konf_strSL11=@vc11, konf_strSL12=@vc12 WHERE konf_id=" & _
                RKonfId.ToString & " AND konf_prgId=" & PrgId.ToString


            Try
                Dim sqlComm1 As System.Data.SqlClient.SqlCommand = New SqlClient.SqlCommand()

                'Parametry SQL
                sqlComm1.Parameters.Add("@vc1", SqlDbType.VarChar).Value = Left(VStr1.Trim, 255)
                sqlComm1.Parameters.Add("@vc2", SqlDbType.VarChar).Value = Left(VStr2.Trim, 255)
                sqlComm1.Parameters.Add("@vc3", SqlDbType.VarChar).Value = Left(VStr3.Trim, 255)
                sqlComm1.Parameters.Add("@vc4", SqlDbType.VarChar).Value = Left(VStr4.Trim, 255)
                sqlComm1.Parameters.Add("@vc5", SqlDbType.VarChar).Value = Left(VStr5.Trim, 255)
                sqlComm1.Parameters.Add("@vc6", SqlDbType.VarChar).Value = Left(VStr6.Trim, 255)
                sqlComm1.Parameters.Add("@vc7", SqlDbType.VarChar).Value = Left(VStr7.Trim, 255)

                ' Cut at 5000 to match varchar(5000).
                sqlComm1.Parameters.Add("@vc8", SqlDbType.VarChar).Value = Left(VStrL8.Trim, 5000)
                sqlComm1.Parameters.Add("@vc9", SqlDbType.VarChar).Value = Left(VStrL9.Trim, 5000)
                sqlComm1.Parameters.Add("@vc10", SqlDbType.VarChar).Value = Left(VStrL10.Trim, 5000)

                ' Size -1 is nvarchar(max), so no cut.
                sqlComm1.Parameters.Add("@vc11", SqlDbType.NVarChar, -1).Value = VStrSL11.Trim
                sqlComm1.Parameters.Add("@vc12", SqlDbType.NVarChar, -1).Value = VStrSL12.Trim

                ' Unset money slots are saved as -65535.
                sqlComm1.Parameters.Add("@vm1", SqlDbType.Money).Value = (VMoney1)
                sqlComm1.Parameters.Add("@vm2", SqlDbType.Money).Value = (VMoney2)
                sqlComm1.Parameters.Add("@vm3", SqlDbType.Money).Value = (VMoney3)
                sqlComm1.Parameters.Add("@vm4", SqlDbType.Money).Value = (VMoney4)
                sqlComm1.Parameters.Add("@vm5", SqlDbType.Money).Value = (VMoney5)

                ' Dates not after the 1800 marker are saved as NULL.
                sqlComm1.Parameters.Add("@vd1", SqlDbType.DateTime).Value = If(VDate1 > #1/1/1800#, VDate1, DBNull.Value)
                sqlComm1.Parameters.Add("@vd2", SqlDbType.DateTime).Value = If(VDate2 > #1/1/1800#, VDate2, DBNull.Value)
                sqlComm1.Parameters.Add("@vd3", SqlDbType.DateTime).Value = If(VDate3 > #1/1/1800#, VDate3, DBNull.Value)
                sqlComm1.Parameters.Add("@vd4", SqlDbType.DateTime).Value = If(VDateTime4 > #1/1/1800#, VDateTime4, DBNull.Value)
                sqlComm1.Parameters.Add("@vd5", SqlDbType.DateTime).Value = If(VDateTime5 > #1/1/1800#, VDateTime5, DBNull.Value)

                sqlComm1.Transaction = transSQLtmp
                sqlComm1.Connection = pMyConn_
                ' CommandTimeout is in seconds, so 1800 is 30 minutes.
                sqlComm1.CommandTimeout = 1800
                sqlComm1.CommandType = CommandType.Text

                sqlComm1.CommandText = SQLcmd
                sqlComm1.ExecuteNonQuery()
                sqlComm1.Dispose()


            Catch ex As Exception
                blad("Błąd zapisu konfiguracji SQL", ex, Nothing, Nothing)
                rslt = False
            End Try
        End If

        Try
            ' Only a transaction opened here is committed.
            If rslt Then
                If transSQL Is Nothing Then
                    transSQLtmp.Commit()
                End If
                DefaultData = False
            Else
                ' Restores the pre-call id so a failed first save leaves the object in insert
                ' mode.
                RKonfId = tmpRKonfId
                If transSQL Is Nothing Then
                    transSQLtmp.Rollback()

                End If
            End If

        Catch ex As Exception
            ' A failing Commit or Rollback turns the result into False.
            rslt = False
        End Try

        Return rslt

    End Function

    ''' <summary>
    ''' Sprawdza czy dane konfiguracyjne są już zapisane w bazie
    ''' </summary>
    ''' <param name="sqlTrans">Jeśli ustawione to funkcja używa bieżącej transakcji</param>
    ''' <remarks>Wynik tej funkcji nie sprawdza czy dane są prawiłowe</remarks>
    Public Function ConfigurationExists(Optional sqlTrans As SqlTransaction = Nothing) As Boolean

        ' True only when the query succeeds and returns at least one row for PrgId and KonfId. A
        ' failed query reads as False.
        Dim DtCfg As New DataTable
        Dim rslt As Boolean = False

        ' Uses the constructor's connection and ids.
        If sql_Select(PMyConnection, True, DtCfg, "SELECT *, konf_bool9 as tmp1 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=" + PrgId.ToString + " and konf_konfId=" + KonfId.ToString, Nothing, sqlTrans, 1500, Nothing) AndAlso DtCfg.Rows.Count >= 1 Then
            rslt = True
        End If

        Return rslt

    End Function

    Private Function UpgradeTableData(pMyConn As SqlClient.SqlConnection, _
                             CoUpgradowac As Int32, _
                             Optional sqlTrans As SqlTransaction = Nothing) As Boolean
        ' Step 1 adds the five date columns. Step 2 rebuilds the table with the current schema and
        ' copies the rows across. Any other step leaves rslt False and rolls back an owned
        ' transaction.
        Dim DODATKOWY_SELECT As String
        Dim rslt As Boolean
        Dim pAddColumns(9) As String
        Dim transSQLSysTab As SqlTransaction

        ' With sqlTrans given, commit and rollback are left to the caller.
        If sqlTrans Is Nothing Then
            Try
                transSQLSysTab = pMyConn.BeginTransaction
            Catch ex As Exception
                blad("Błąd rozpoczęcia transakcji SQL dla konwersji konfiguracji", ex, Nothing, Nothing)
                Return False
            End Try
        Else
            transSQLSysTab = sqlTrans
        End If

        'do aktualizacji SQLa
        'do aktualizacji struktury tabeli
        Try
            Select Case CoUpgradowac
                '-------------------------------------------------------------------------------
                'kod wykonywany jednorazowo - 1 krok konwersji konfiguracji 
                '-------------------------------------------------------------------------------

                Case 1
                    'Aktualizacja danych
                    'Tylko 1 raz

                    'aktualizacja struktury ralsaza_konfiguracja
                    pAddColumns(0) = "ALTER TABLE dbo.ralsaza_konfiguracja ADD konf_date1 datetime NULL"
                    pAddColumns(1) = "ALTER TABLE dbo.ralsaza_konfiguracja SET (LOCK_ESCALATION = TABLE)"
                    pAddColumns(2) = "ALTER TABLE dbo.ralsaza_konfiguracja ADD konf_date2 datetime NULL"
                    pAddColumns(3) = "ALTER TABLE dbo.ralsaza_konfiguracja SET (LOCK_ESCALATION = TABLE)"
                    pAddColumns(4) = "ALTER TABLE dbo.ralsaza_konfiguracja ADD konf_date3 datetime NULL"
                    pAddColumns(5) = "ALTER TABLE dbo.ralsaza_konfiguracja SET (LOCK_ESCALATION = TABLE)"
                    pAddColumns(6) = "ALTER TABLE dbo.ralsaza_konfiguracja ADD konf_date4 datetime NULL"
                    pAddColumns(7) = "ALTER TABLE dbo.ralsaza_konfiguracja SET (LOCK_ESCALATION = TABLE)"
                    pAddColumns(8) = "ALTER TABLE dbo.ralsaza_konfiguracja ADD konf_date5 datetime NULL"
                    pAddColumns(9) = "ALTER TABLE dbo.ralsaza_konfiguracja SET (LOCK_ESCALATION = TABLE)"

                    ' All ten statements run in one transaction, so the columns are added together
                    ' or not at all.
                    rslt = sql_Exec(pMyConn, True, pAddColumns, Nothing, transSQLSysTab, Nothing, 1500)

                Case 2
                    ' A count of 0 skips the copy: the empty table is created anew with the
                    ' current schema.
                    Dim ILDanych As Integer = 0

                    DODATKOWY_SELECT = "SELECT COUNT (*) as il FROM dbo.ralsaza_konfiguracja"
                    'rezultat powinien być ilość rekorów w bazie
                    rslt = sql_Select_Value(pMyConn, True, ILDanych, DODATKOWY_SELECT, "il", "", transSQLSysTab, 1500, Nothing)

                    If rslt AndAlso ILDanych > 0 Then

                        'usunięcie ograniczenia PK___gkonf_id i zmiana nazwy tabeli na tymczasową
                        rslt = sql_Exec(pMyConn, rslt, _
                                          "ALTER TABLE [dbo].[ralsaza_konfiguracja]" + _
                                          " DROP CONSTRAINT [PK___gkonf_id]" + _
                                          " WITH ( ONLINE = OFF )" + _
                                          ";" + _
                                          " EXEC sp_rename '[dbo].[ralsaza_konfiguracja]', 'ralsaza_konfiguracja__tmp';", _
                                          Nothing, transSQLSysTab, Nothing, 1500)
                        ' Runs in the same transaction, so a failure rolls back the rename as
                        ' well.
                        If rslt Then rslt = init_KonfigTable(pMyConn, transSQLSysTab)
                        If rslt Then

                            Dim AddColumnData As String

                            'pobranie listy pól wspólnych
                            AddColumnData = sql_ListaPolDoSQLaDB(pMyConn, "ralsaza_konfiguracja__tmp", pMyConn.Database, "dbo", transSQLSysTab, False)

                            ' Without konf_id in the column list the rows cannot keep their ids,
                            ' so the rebuild fails and rolls back.
                            If AddColumnData.Length > 0 AndAlso AddColumnData.Contains("konf_id") Then

                                'aktualizacja zawartości listy pól do wstawienia do nowej tabeli
                                Dim KopiujDaneSQL As String = "INSERT INTO dbo.ralsaza_konfiguracja (" + AddColumnData + ")" + _
                                        " SELECT " + AddColumnData + " FROM dbo.ralsaza_konfiguracja__tmp ;" + _
                                        " DROP TABLE dbo.ralsaza_konfiguracja__tmp;"

                                ' The copy and the drop of the temporary table run as one batch.
                                rslt = sql_Exec(pMyConn, rslt, KopiujDaneSQL, "", transSQLSysTab, Nothing, 1500)
                                If rslt Then

                                    'obliczenie ilości rekorów po wykonaniu Insert
                                    Dim ILDanycha As Integer = 0
                                    DODATKOWY_SELECT = "SELECT COUNT (*) as il FROM dbo.ralsaza_konfiguracja"
                                    'rezultat powinien być ilość rekorów w bazie
                                    rslt = sql_Select_Value(pMyConn, True, ILDanycha, DODATKOWY_SELECT, "il", "", transSQLSysTab, 1500, Nothing)

                                    If rslt Then
                                        ' The row counts before and after must match, or the whole
                                        ' rebuild rolls back. Example: 3 rows before and 3 after
                                        ' commits.
                                        rslt = (ILDanych = ILDanycha)
                                    End If
                                End If
                            Else
                                rslt = False
                            End If
                        End If
                    ElseIf rslt Then
                        rslt = init_KonfigTable(pMyConn, transSQLSysTab)
                    End If

            End Select

            If rslt Then
                ' Only a transaction opened here is committed or rolled back.
                If sqlTrans Is Nothing AndAlso Not transSQLSysTab Is Nothing Then
                    transSQLSysTab.Commit()
                End If
            Else
                If sqlTrans Is Nothing AndAlso Not transSQLSysTab Is Nothing Then
                    transSQLSysTab.Rollback()
                End If
            End If

        Catch ex As Exception
            ' Errors during rollback are ignored; the result is False either way.
            Try
                If sqlTrans Is Nothing AndAlso Not transSQLSysTab Is Nothing Then
                    transSQLSysTab.Rollback()
                End If

            Catch ex2 As Exception

            End Try
            rslt = False
        End Try

        Return rslt

    End Function

    ''' <summary>
    ''' Funkcja wczytuje lub tworzy konfigurację programu
    ''' </summary>
    ''' <param name="pMyConn">Połączenie SQL używane do odczytu konfiguracji</param>
    ''' <param name="IdParam">Numeryczny identyfikator rekordu Konfiguracji</param>
    ''' <param name="IdProgram">Numeryczny identyfikator programu</param>
    Public Sub New(pMyConn As SqlClient.SqlConnection, IdParam As System.Int32, IdProgram As System.Int32, _
                Optional sqlTrans As SqlTransaction = Nothing)


        Dim DtCfg As New DataTable
        Dim pMyDt As New DataTable
        ' Stays 1 when the check itself fails, so the table is then never created anew.
        Dim ILTabel As Integer = 1

        'sprawdzenie czy jest tabela konfiguracji; bez niej nie ma czego aktualizować, tylko ją utworzyć
        sql_Select_Value(pMyConn, True, ILTabel, "SELECT COUNT (*) as il FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA=@schemat AND TABLE_NAME=@tabela", "il", "", sqlTrans, 1500,
                         {New SqlParameter("@schemat", "dbo"), New SqlParameter("@tabela", "ralsaza_konfiguracja")})

        'Sprawdzenie wymaganych pól daty
        If ILTabel > 0 AndAlso Not sql_Select(pMyConn, True, pMyDt, "SELECT TOP 1 konf_date1, konf_date5 FROM dbo.ralsaza_konfiguracja", Nothing, sqlTrans, 1500, Nothing) Then
            ' The date columns are checked first. A failing probe query is taken to mean missing
            ' columns.
            If Not UpgradeTableData(pMyConn, 1, sqlTrans) Then
                Pinitialized = False
                Exit Sub
            End If
        End If


        'sprawdzenie czy wszystkie pola są dodane do bazy
        If ILTabel > 0 AndAlso Not sql_Select(pMyConn, True, pMyDt, "SELECT TOP 1 konf_strSL11, konf_strSL12 FROM dbo.ralsaza_konfiguracja", Nothing, sqlTrans, 1500, Nothing) Then
            ' Missing SL columns start the full rebuild, which keeps the existing rows.
            If Not UpgradeTableData(pMyConn, 2, sqlTrans) Then
                Pinitialized = False
                Exit Sub
            End If
        End If


        'wczytanie danych konfiguracji
        If ILTabel > 0 AndAlso sql_Select(pMyConn, True, DtCfg, "SELECT *, konf_bool9 as tmp1 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=" + IdProgram.ToString + " AND konf_konfId=" + IdParam.ToString, Nothing, sqlTrans, 1500, Nothing) Then
            'sprawdzenie czy cos jest wczytane, jeśli nie 

            If DtCfg.Rows.Count < 1 Then
                'Utworzenie nowej konfiguracji

                'nadpisanie bieżącej konfiguracji wynikiem
                PMyConnection = pMyConn
                ' No row for this program and konf id yet. The first WriteConfig inserts one.
                Pinitialized = True
                PrgId = IdProgram
                KonfId = IdParam
                RKonfId = -1

            Else
                'wczytanie konfiguracji z bazy i ew. uzupełnieniu skasowanych pól nowymi pustymi
                'jest to normalna sytuacja dla użytkowników którzy aktualizują program
                PrgId = IdProgram
                KonfId = IdParam
                PMyConnection = pMyConn
                Pinitialized = True
                ' A row exists. Only the first row is used, and NULL columns get the slot markers.
                rewrite_values(DtCfg)

            End If

        ElseIf ILTabel = 0 Then
            ' Only a missing table is created here. A failed read of an existing table leaves
            ' the instance uninitialized and the stored rows untouched.
            'aktualizacja tabeli konfiguracji
            If Not init_KonfigTable(pMyConn, sqlTrans) Then
                ' Failed creation leaves the instance uninitialized, so WriteConfig returns False.
                PMyConnection = Nothing
                Pinitialized = False
                PrgId = -1
                KonfId = -1
                RKonfId = -1

                Exit Sub
            Else
                'nadpisanie bieżącej konfiguracji wynikiem
                PMyConnection = pMyConn
                Pinitialized = True
                PrgId = IdProgram
                KonfId = IdParam
                RKonfId = -1

            End If
        End If

    End Sub


    Private Sub rewrite_values(dt As DataTable)
        'procedura przepisuje wartości z wpisu w bazie do właściwości klasy
        Dim dr1 As DataRow


        ' An empty table changes nothing, and the defaults stay in place.
        If dt.Rows.Count > 0 Then
            dr1 = dt.Rows(0)

            DefaultData = False

            ' Later saves update this row.
            RKonfId = dr1.Item("konf_id")

            ' NULL reads back as the -65535 marker.
            VInt1 = If(IsDBNull(dr1("konf_int1")), -65535, dr1("konf_int1"))
            VInt2 = If(IsDBNull(dr1("konf_int2")), -65535, dr1("konf_int2"))
            VInt3 = If(IsDBNull(dr1("konf_int3")), -65535, dr1("konf_int3"))
            VInt4 = If(IsDBNull(dr1("konf_int4")), -65535, dr1("konf_int4"))
            VInt5 = If(IsDBNull(dr1("konf_int5")), -65535, dr1("konf_int5"))
            VInt6 = If(IsDBNull(dr1("konf_int6")), -65535, dr1("konf_int6"))
            VInt7 = If(IsDBNull(dr1("konf_int7")), -65535, dr1("konf_int7"))
            VInt8 = If(IsDBNull(dr1("konf_int8")), -65535, dr1("konf_int8"))
            VInt9 = If(IsDBNull(dr1("konf_int9")), -65535, dr1("konf_int9"))
            VInt10 = If(IsDBNull(dr1("konf_int10")), -65535, dr1("konf_int10"))
            VInt11 = If(IsDBNull(dr1("konf_int11")), -65535, dr1("konf_int11"))
            VInt12 = If(IsDBNull(dr1("konf_int12")), -65535, dr1("konf_int12"))
            VInt13 = If(IsDBNull(dr1("konf_int13")), -65535, dr1("konf_int13"))
            VInt14 = If(IsDBNull(dr1("konf_int14")), -65535, dr1("konf_int14"))
            VInt15 = If(IsDBNull(dr1("konf_int15")), -65535, dr1("konf_int15"))
            VInt16 = If(IsDBNull(dr1("konf_int16")), -65535, dr1("konf_int16"))
            VInt17 = If(IsDBNull(dr1("konf_int17")), -65535, dr1("konf_int17"))
            VInt18 = If(IsDBNull(dr1("konf_int18")), -65535, dr1("konf_int18"))
            VInt19 = If(IsDBNull(dr1("konf_int19")), -65535, dr1("konf_int19"))
            VInt20 = If(IsDBNull(dr1("konf_int20")), -65535, dr1("konf_int20"))

            VStr1 = If(IsDBNull(dr1("konf_str1")), "", dr1("konf_str1"))
            VStr2 = If(IsDBNull(dr1("konf_str2")), "", dr1("konf_str2"))
            VStr3 = If(IsDBNull(dr1("konf_str3")), "", dr1("konf_str3"))
            VStr4 = If(IsDBNull(dr1("konf_str4")), "", dr1("konf_str4"))
            VStr5 = If(IsDBNull(dr1("konf_str5")), "", dr1("konf_str5"))
            VStr6 = If(IsDBNull(dr1("konf_str6")), "", dr1("konf_str6"))
            VStr7 = If(IsDBNull(dr1("konf_str7")), "", dr1("konf_str7"))

            VStrL8 = If(IsDBNull(dr1("konf_strL8")), "", dr1("konf_strL8"))
            VStrL9 = If(IsDBNull(dr1("konf_strL9")), "", dr1("konf_strL9"))
            VStrL10 = If(IsDBNull(dr1("konf_strL10")), "", dr1("konf_strL10"))

            VStrSL11 = If(IsDBNull(dr1("konf_strSL11")), "", dr1("konf_strSL11"))
            VStrSL12 = If(IsDBNull(dr1("konf_strSL12")), "", dr1("konf_strSL12"))

            ' NULL bits read as False.
            VBool1 = If(IsDBNull(dr1("konf_bool1")), False, dr1("konf_bool1"))
            VBool2 = If(IsDBNull(dr1("konf_bool2")), False, dr1("konf_bool2"))
            VBool3 = If(IsDBNull(dr1("konf_bool3")), False, dr1("konf_bool3"))
            VBool4 = If(IsDBNull(dr1("konf_bool4")), False, dr1("konf_bool4"))
            VBool5 = If(IsDBNull(dr1("konf_bool5")), False, dr1("konf_bool5"))
            VBool6 = If(IsDBNull(dr1("konf_bool6")), False, dr1("konf_bool6"))
            VBool7 = If(IsDBNull(dr1("konf_bool7")), False, dr1("konf_bool7"))
            VBool8 = If(IsDBNull(dr1("konf_bool8")), False, dr1("konf_bool8"))
            VBool9 = If(IsDBNull(dr1("konf_bool9")), False, dr1("konf_bool9"))
            VBool10 = If(IsDBNull(dr1("konf_bool10")), False, dr1("konf_bool10"))

            VMoney1 = If(IsDBNull(dr1("konf_money1")), -65535, dr1("konf_money1"))
            VMoney2 = If(IsDBNull(dr1("konf_money2")), -65535, dr1("konf_money2"))
            VMoney3 = If(IsDBNull(dr1("konf_money3")), -65535, dr1("konf_money3"))
            VMoney4 = If(IsDBNull(dr1("konf_money4")), -65535, dr1("konf_money4"))
            VMoney5 = If(IsDBNull(dr1("konf_money5")), -65535, dr1("konf_money5"))

            ' NULL dates read back as the 1800 marker.
            VDate1 = If(IsDBNull(dr1("konf_date1")), New DateTime(1800, 1, 1), dr1("konf_date1"))
            VDate2 = If(IsDBNull(dr1("konf_date2")), New DateTime(1800, 1, 1), dr1("konf_date2"))
            VDate3 = If(IsDBNull(dr1("konf_date3")), New DateTime(1800, 1, 1), dr1("konf_date3"))
            VDateTime4 = If(IsDBNull(dr1("konf_date4")), New DateTime(1800, 1, 1), dr1("konf_date4"))
            VDateTime5 = If(IsDBNull(dr1("konf_date5")), New DateTime(1800, 1, 1), dr1("konf_date5"))

        End If
    End Sub

    Public Shared Function ZakodujParametry(ParamArray Parametry() As String) As String

        ' Joins values with the two-character separator Chr(&HFE)+Chr(&HFB). Example: {"a","b"}
        ' gives "a", the separator, "b". An empty array gives "". Values must not contain the
        ' separator or they split wrongly on decode.
        Dim rslt As String = ""
        Dim ll As System.Int32 = 0

        For Each var In Parametry

            ' The separator goes only between values, never before the first.
            rslt = rslt + If(ll > 0, Chr(&HFE) + Chr(&HFB), "") + var
            ll += 1

        Next

        Return rslt
    End Function


    Public Shared Function DekodujParametry(ParamStr As String) As String()

        Dim rslt As String()
        ' Splits on the same pair. An empty string gives one empty element, so decoding the
        ' encoding of an empty array returns {""}, not an empty array.
        rslt = ParamStr.Split(New String() {Chr(&HFE) + Chr(&HFB)}, StringSplitOptions.None)

        Return rslt
    End Function

    Private Function init_KonfigTable(mycon As SqlConnection, Optional sqlTrans As SqlTransaction = Nothing) As Boolean
        ' Drops and recreates ralsaza_konfiguracja, which removes the rows of every program, then
        ' adds the primary key. It adds the ins_ident row if missing. Commit and rollback happen
        ' here only when no transaction was passed.
        Dim TC_commands(-1) As String
        Dim transA As SqlTransaction
        Dim rslt As Boolean
        Dim insIdentTest As New DataTable


        ' Two statements always run; a third is added when ins_ident has no entry.
        Array.Resize(TC_commands, 2)
        'Usunięcie tabeli konfiguracji i utworzenie nowej 
        If sqlTrans IsNot Nothing Then
            transA = sqlTrans
        Else
            transA = mycon.BeginTransaction
        End If

        ' DROP TABLE removes all stored configuration. During the step 2 rebuild the old table has
        ' already been renamed, so nothing is lost there.
        TC_commands(0) = "if exists (select * from sysobjects where id = object_id('[dbo].[ralsaza_konfiguracja]') and xtype = 'U') drop table [dbo].[ralsaza_konfiguracja]" + vbCrLf + _
                        "CREATE TABLE [dbo].[ralsaza_konfiguracja] ([konf_id] [int] NOT NULL , [konf_prgId] [int] NOT NULL , [konf_konfId] [int] NOT NULL , [konf_int1] [int] NULL , [konf_int2] [int] NULL , [konf_int3] [int] NULL , [konf_int4] [int] NULL , [konf_int5] [int] NULL , [konf_int6] [int] NULL , [konf_int7] [int] NULL , [konf_int8] [int] NULL , [konf_int9] [int] NULL , [konf_int10] [int] NULL , [konf_int11] [int] NULL , [konf_int12] [int] NULL , [konf_int13] [int] NULL , [konf_int14] [int] NULL , [konf_int15] [int] NULL , [konf_int16] [int] NULL , [konf_int17] [int] NULL , [konf_int18] [int] NULL , [konf_int19] [int] NULL , [konf_int20] [int] NULL , [konf_money1] [money] NULL , [konf_money2] [money] NULL , [konf_money3] [money] NULL , [konf_money4] [money] NULL , [konf_money5] [money] NULL , [konf_bool1] [bit] NULL , [konf_bool2] [bit] NULL , [konf_bool3] [bit] NULL , [konf_bool4] [bit] NULL , [konf_bool5] [bit] NULL , [konf_bool6] [bit] NULL , [konf_bool7] [bit] NULL , [konf_bool8] [bit] NULL , [konf_bool9] [bit] NULL , [konf_bool10] [bit] NULL , [konf_str1] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_str2] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_str3] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_str4] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_str5] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_str6] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_str7] [varchar] (255) COLLATE Polish_CI_AS NULL , [konf_strL8] [varchar] (5000) COLLATE Polish_CI_AS NULL , [konf_strL9] [varchar] (5000) COLLATE Polish_CI_AS NULL , [konf_strL10] [varchar] (5000) COLLATE Polish_CI_AS NULL, [konf_strSL11] [nvarchar] (MAX) COLLATE Polish_CI_AS NULL, [konf_strSL12] [nvarchar] (MAX) COLLATE Polish_CI_AS NULL, [konf_date1] [datetime] NULL , [konf_date2] [datetime] NULL , [konf_date3] [datetime] NULL , [konf_date4] [datetime] NULL , [konf_date5] [datetime] NULL ) ON [PRIMARY]" + vbCrLf

        TC_commands(1) = "ALTER TABLE [dbo].[ralsaza_konfiguracja] ADD" + vbCrLf
        ' Step 2 drops this same constraint name before renaming the table.
        TC_commands(1) += "CONSTRAINT [PK___gkonf_id] PRIMARY KEY  CLUSTERED ([konf_id])  ON [PRIMARY]" + vbCrLf

        'sprawdzanie czy jest wpis w tabeli ins_ident dla konfiguracji
        If sql_Select(mycon, True, insIdentTest, "SELECT * FROM [dbo].[ins_ident] WHERE ido_nazwa='ralsaza_konfiguracja'", "Błąd sprawdzania ID", transA, 1500, Nothing) Then
            ' If this check query fails, no ins_ident row is added and the table is still created.
            If insIdentTest.Rows.Count = 0 Then
                Array.Resize(TC_commands, 3)
                ' Ids for this table start from this entry with value 1.
                TC_commands(2) = "INSERT INTO [dbo].[ins_ident] (ido_wartosc, ido_nazwa, ido_minIdValue) VALUES (1, 'ralsaza_konfiguracja', 0)"
            End If
        End If

        rslt = sql_Exec(mycon, True, TC_commands, "Błąd tworzenia tabel konfiguracji", transA, Nothing, 1500)

        ' Commit or rollback only an owned transaction. An error here makes the result False.
        Try
            If sqlTrans Is Nothing Then
                If rslt Then
                    transA.Commit()
                Else
                    transA.Rollback()
                End If

            End If
        Catch ex As Exception
            rslt = False
        End Try

        Return rslt
    End Function

End Class
