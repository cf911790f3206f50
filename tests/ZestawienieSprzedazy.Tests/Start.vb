Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as a user does: Form1 is shown, its Form1_Shown runs, the database dialog and the login are
''' filled in, and every other window the program opens modally (messages, the trial notice) is answered with Esc and
''' its text kept in Komunikaty. The stand-in (stubs/start-standin) must be up.
''' </summary>
Public Module Start
    Public Const Serwer As String = "127.0.0.1", LoginSQL As String = "sa", HasloSQL As String = "StandIn_1", Baza As String = "firma_demo"
    Public ReadOnly Komunikaty As New List(Of String)
    Private Uzytkownik, Haslo As String
    Private ReadOnly Obsluzone As New HashSet(Of Form)
    Private WithEvents Zegar As New Timer With {.Interval = 100}

    Public Function Uruchom(Optional Uzytkownik As String = "Szef", Optional Haslo As String = "szef1") As Form1
        Start.Uzytkownik = Uzytkownik
        Start.Haslo = Haslo
        Komunikaty.Clear()
        Zegar.Start()
        ' As in a fresh process: init_form appends to Form1's Shared column lists, and a form left open by a failed test
        ' would share DTwynik with this one.
        For Each p In GetType(Form1).GetFields(BindingFlags.Public Or BindingFlags.Static).Where(Function(x) x.FieldType Is GetType(List(Of PolaWlasne)))
            p.GetValue(Nothing).Clear()
        Next
        For Each stary In Application.OpenForms.OfType(Of Form1).ToList
            stary.Close()
        Next
        Dim f As New Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Runs what a click runs and lets the windows it opens be answered.</summary>
    Public Sub Kliknij(c As Object)
        Zegar.Start()
        c.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs akcja (a click) while odpowiedz answers the modal windows it opens (False: not ready yet, asked again
    ''' on the next tick). The fixture's own answering (Esc) is paused meanwhile, or it would close them first. Mono runs
    ''' no tick inside a tick: an answer whose click opens another window must post that click (BeginInvoke).
    ''' </summary>
    Public Sub KliknijIOdpowiedz(akcja As Action, odpowiedz As Func(Of Form, Boolean))
        Dim obsluzone As New HashSet(Of Form)
        Dim proby As Integer = 0
        Dim odpowiadajacy As New Timer With {.Interval = 50}
        AddHandler odpowiadajacy.Tick,
            Sub()
                For Each okno In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal AndAlso o.Visible AndAlso Not obsluzone.Contains(o)).ToList
                    obsluzone.Add(okno)
                    If Not odpowiedz(okno) Then
                        obsluzone.Remove(okno)
                        proby += 1
                        If proby > 200 Then okno.Close()
                    End If
                Next
            End Sub
        Zegar.Stop()
        odpowiadajacy.Start()
        Try
            akcja()
            Application.DoEvents()
        Finally
            odpowiadajacy.Dispose()
            Zegar.Start()
        End Try
    End Sub

    Public Function Pole(o As Object, nazwa As String) As Object
        ' A WithEvents field is a property over the field _nazwa.
        Dim wszystkie = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p As PropertyInfo = o.GetType.GetProperty(nazwa, wszystkie)
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType.GetField(nazwa, wszystkie).GetValue(o))
    End Function

    ''' <summary>The text of the last balloon that TipShowUni showed through ToolTip1 (Mono keeps it in the ToolTip's
    ''' own window).</summary>
    Public Function Podpowiedz(f As Form1) As String
        Return CType(Pole(f.ToolTip1, "tooltip_window"), Control).Text
    End Function

    ''' <summary>A figure of a result or totals cell; an empty (NULL) cell is 0.</summary>
    Public Function D(o As Object) As Decimal
        Return If(IsDBNull(o), 0D, CDec(o))
    End Function

    Public Function Wywolaj(o As Object, nazwa As String, ParamArray args() As Object) As Object
        Return o.GetType.GetMethod(nazwa, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Function

    Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
        For Each okno As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not okno.Modal OrElse Not okno.Visible OrElse Not Obsluzone.Add(okno) Then Continue For
            Select Case okno.GetType.Name
                Case "fm_konfiguracja_bazy"
                    Pole(okno, "txt_serwer").Text = Serwer
                    Pole(okno, "txt_login").Text = LoginSQL
                    Pole(okno, "txt_haslo").Text = HasloSQL
                    Pole(okno, "bt_polacz").PerformClick()
                    Pole(okno, "lst_bazy").SelectedItem = Baza
                    Pole(okno, "bt_ok").PerformClick()
                Case "GT_Login"
                    Dim lista As ComboBox = Pole(okno, "cmb_uzytkownik")
                    lista.SelectedIndex = lista.Items.Cast(Of String).ToList.FindIndex(Function(s) s.StartsWith(Uzytkownik & " "))
                    Pole(okno, "txt_haslo").Text = Haslo
                    Pole(okno, "bt_ok").PerformClick()
                    If okno.Visible Then Pole(okno, "bt_anuluj").PerformClick()
                Case Else
                    Dim tekst As FieldInfo = okno.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Komunikaty.Add(okno.Text & ": " & If(tekst Is Nothing, String.Join(" ", okno.Controls.Cast(Of Control).Select(Function(c) c.Text)), tekst.GetValue(okno)))
                    okno.Close()
            End Select
        Next
    End Sub
End Module
