' A stand-in for the host's ZestManLib plug-in interfaces (not the real type library): only the members that are called.
' The enum values are this stand-in's own numbers.

Public Enum ProgramType
    pGTSubiekt = 1
    pGTStronaWWW = 2
End Enum

''' <summary>What the host hands to a plug-in when it runs it.</summary>
Public Interface IZestawienieComDane
    ReadOnly Property Connection As ADODB.Connection
    ReadOnly Property PersonelIdentyfikator As String
    ReadOnly Property MagazynId As Integer
    ReadOnly Property Program As ProgramType
    ReadOnly Property WersjaBazyDanych As String
End Interface

''' <summary>A plug-in report the host lists and runs.</summary>
Public Interface IZestawienieWlasne
    ReadOnly Property Nazwa As String
    ReadOnly Property Opis As String
    ReadOnly Property Programy As Integer
    Sub Wykonaj(pZestawienieComDane As IZestawienieComDane)
End Interface
