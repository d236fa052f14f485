' Column names of the simple-list result; ApplyLinq filters on CLIENTID.
Imports System

Namespace DAL.Silos.TaxGift_FromPersonSimpleList
Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public GIFTFULLNAME As String = "GIFTFULLNAME"
  Public TAXGIFTID As String = "TAXGIFTID"
  Public TAXRETURNID As String = "TAXRETURNID"
End Module
End Namespace
