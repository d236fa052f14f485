' Holds upper-case name strings for EngagementLetter fields, one per member, each equal to its
' member name.
Namespace DAL.Silos.EngagementLetter
Public Module Fields
    Public CALENDARYEAR As String = "CALENDARYEAR"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ENGAGEMENTLETTERID As String = "ENGAGEMENTLETTERID"
    Public CURRENCYID As String = "CURRENCYID"
    Public ENGAGEMENTLETTERNAME As String = "ENGAGEMENTLETTERNAME"
End Module
End Namespace
