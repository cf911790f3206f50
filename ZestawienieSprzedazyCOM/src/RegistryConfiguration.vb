' Stores per-project settings as values under a project subkey of a fixed key in SOFTWARE, in
' either HKEY_LOCAL_MACHINE or HKEY_CURRENT_USER. Init fixes the project name and hive. Until Init
' runs with a non-empty name, writes return False and the reads return an empty string or 0. A
' read of an absent value writes the default back, so the first read creates the entry. Writes
' create the parent and project keys on demand, using CheckRegKey to test for them.
Imports Microsoft.Win32

Public Class RegistryConfiguration

    Dim Inited As Boolean = False
    Dim Projekt As String
    Dim RegHKLM As Boolean

    Public Sub New(Optional NazwaProjektuKrotka As String = "", Optional HKLM As Boolean = False)

        ' A blank or whitespace name leaves the object uninitialised, so Init must be called
        ' before reads or writes have any effect.
        If NazwaProjektuKrotka.Trim.Length > 0 Then Init(NazwaProjektuKrotka, HKLM)

    End Sub

    Public Sub Init(NazwaProjektuKrotka As String, HKLM As Boolean)

        ' A call with an empty name keeps the earlier project and hive.
        If NazwaProjektuKrotka.Length > 0 Then
            Projekt = NazwaProjektuKrotka
            RegHKLM = HKLM
            Inited = True
        End If

    End Sub

    Public Function WriteRegConfigKey(RegistryKey As String, RegValue As Object) As Boolean
        WriteRegConfigKey = False

        If Inited = True Then
            Try
                Dim oOD As RegistryKey
                ' If the project key is absent, the fixed parent is created under SOFTWARE first,
                ' then the project key under it, and the value is set on the new key. CreateSubKey
                ' also opens a key that already exists, so an existing parent does no harm.
                If CheckRegKey("SOFTWARE\\RALSAZA\\" & Projekt) = False Then

                    If RegHKLM = True Then
                        oOD = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                    Else
                        oOD = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
                    End If
                    oOD.CreateSubKey("RALSAZA").Close()
                    oOD.Close()

                    If RegHKLM = True Then
                        oOD = Registry.LocalMachine.OpenSubKey("SOFTWARE\\RALSAZA", True)
                    Else
                        oOD = Registry.CurrentUser.OpenSubKey("SOFTWARE\\RALSAZA", True)
                    End If
                    Dim oOD2 As RegistryKey
                    oOD2 = oOD.CreateSubKey(Projekt)
                    oOD2.SetValue(RegistryKey, RegValue)
                    oOD2.Close()
                    oOD.Close()
                Else

                    If RegHKLM = True Then
                        oOD = Registry.LocalMachine.OpenSubKey("Software\\RALSAZA\\" & Projekt, True)
                    Else
                        oOD = Registry.CurrentUser.OpenSubKey("Software\\RALSAZA\\" & Projekt, True)
                    End If
                    oOD.SetValue(RegistryKey, RegValue)
                    oOD.Close()
                End If
                ' Any registry error, for example no write access to HKEY_LOCAL_MACHINE, falls
                ' into the empty Catch, and the result stays False.
                Return True

            Catch ex2 As Exception

            End Try
        End If

    End Function

    Public Function ReadRegConfigKey(RegistryKey As String, DefaultValue As String) As String
        ReadRegConfigKey = ""
        Dim sti As String

        If Inited = True Then
            ' Any exception here returns an empty string, not DefaultValue.
            Try
                Dim oOD As RegistryKey
                If RegHKLM = True Then
                    oOD = Registry.LocalMachine.OpenSubKey("Software\\RALSAZA\\" & Projekt, False)
                Else
                    oOD = Registry.CurrentUser.OpenSubKey("Software\\RALSAZA\\" & Projekt, False)
                End If

                If Not oOD Is Nothing Then
                    ' The marker default separates an absent value from a stored one. An absent
                    ' value or a missing key both store DefaultValue and return it.
                    sti = oOD.GetValue(RegistryKey, "1__!__1")
                    oOD.Close()
                Else
                    sti = "1__!__1"
                End If

                If sti.ToString.Trim = "1__!__1" Then
                    WriteRegConfigKey(RegistryKey, DefaultValue)
                    sti = DefaultValue
                End If
                Return sti

            Catch ex As Exception
            End Try
        End If

    End Function

    Public Function ReadRegConfigKey(RegistryKey As String, DefaultValue As Integer) As Integer
        ReadRegConfigKey = 0
        Dim sti As Integer

        If Inited = True Then
            Try
                Dim oOD As RegistryKey
                If RegHKLM = True Then
                    oOD = Registry.LocalMachine.OpenSubKey("Software\\RALSAZA\\" & Projekt, False)
                Else
                    oOD = Registry.CurrentUser.OpenSubKey("Software\\RALSAZA\\" & Projekt, False)
                End If
                ' If the key is missing, oOD is Nothing and this throws, so the Catch returns
                ' DefaultValue without writing it. A stored value equal to the marker number
                ' counts as absent.
                sti = oOD.GetValue(RegistryKey, 987576931)
                oOD.Close()
                If sti = 987576931 Then
                    WriteRegConfigKey(RegistryKey, DefaultValue)
                    sti = DefaultValue
                End If
                Return sti
            Catch ex As Exception
                sti = DefaultValue
                Return sti
            End Try
        End If
    End Function

    Public Function CheckRegKey(RegistryKey As String) As Boolean
        CheckRegKey = False
        Dim sti As String
        Dim oOD As RegistryKey
        Try                                 ' jest taki klucz
            If RegHKLM = True Then
                oOD = Registry.LocalMachine.OpenSubKey(RegistryKey, False)
            Else
                oOD = Registry.CurrentUser.OpenSubKey(RegistryKey, False)
            End If

            ' True only when the key opens for reading in the hive chosen by RegHKLM. A missing
            ' key or an access error gives False.
            If Not oOD Is Nothing Then
                sti = oOD.GetValue("Wartosc", "brak")                       ' odczyt wartosci
                oOD.Close()                                                 ' zamkniecie klucza
                Return True
            End If

        Catch ex As Exception
        End Try
    End Function

End Class
