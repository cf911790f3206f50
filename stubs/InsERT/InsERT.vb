' Stand-in for the ERP's Sfera interop interfaces (namespace InsERT), not the real interop assembly.
' The ERP is not here and nothing implements these interfaces: they exist only so that
' GT_KhInstynkt.vb compiles. Only the members that GT_KhInstynkt.vb calls are declared.

Public Enum FiltrKontrahentRodzajEnum
    gtaFiltrKontrahentRodzajDowolny = 0
End Enum

Public Enum FiltrElementEnum
    gtaFiltrElementDowolny = 0
End Enum

' Okno aplikacji (Subiekt, Navireo, Rewizor, Gestor)
Public Interface Okno
    Property Widoczne As Boolean
    Sub Aktywuj()
End Interface

Public Interface Subiekt
    ReadOnly Property Okno As Global.InsERT.Okno
    ReadOnly Property IdentyfikatorProcesu As Integer
    ReadOnly Property KontrahenciManager As Global.InsERT.KontrahenciManager
End Interface

Public Interface Navireo
    ReadOnly Property Okno As Global.InsERT.Okno
    ReadOnly Property IdentyfikatorProcesu As Integer
    ReadOnly Property KontrahenciManager As Global.InsERT.KontrahenciManager
End Interface

Public Interface Rewizor
    ReadOnly Property Okno As Global.InsERT.Okno
    ReadOnly Property IdentyfikatorProcesu As Integer
    ReadOnly Property KontrahenciManager As Global.InsERT.KontrahenciManager
End Interface

Public Interface Gestor
    ReadOnly Property Okno As Global.InsERT.Okno
    ReadOnly Property IdentyfikatorProcesu As Integer
    ReadOnly Property KontrahenciManager As Global.InsERT.KontrahenciManager
End Interface

Public Interface KontrahenciManager
    Function Istnieje(Symbol As Object) As Boolean
    Function WczytajKontrahenta(Symbol As Object) As Kontrahent
    Function Wybierz() As KontrahenciLista
    Function DodajKontrahenta() As Kontrahent
End Interface

Public Interface Kontrahent
    ReadOnly Property Identyfikator As Object
    Property Symbol As Object
    Property Nazwa As Object
    Property NazwaPelna As Object
    Property NIP As Object
    Property Ulica As Object
    Property KodPocztowy As Object
    Property Miejscowosc As Object
    Property Panstwo As Object
    Sub Wyswietl(TylkoPodglad As Boolean)
    Sub WyswietlInformatorOKontrahencie()
    Sub Zamknij()
End Interface

Public Interface KontrahenciLista
    Property FiltrRodzaj As FiltrKontrahentRodzajEnum
    Property FiltrGrupa As FiltrElementEnum
    Property FiltrCecha As FiltrElementEnum
    Property MultiSelekcja As Boolean
    ReadOnly Property ZaznaczeniKontrahenci As System.Collections.IEnumerable
    Sub Wyswietl()
End Interface
