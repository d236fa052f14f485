' Names the columns of the TaxGift_FromPersonList result set for lookups by field name. Each value
' equals its own name, and the members are public fields rather than constants, so any code can
' reassign them.
Imports System

Namespace DAL.Silos.TaxGift_FromPersonList
Public Module Fields
  Public COMPOSITERELATIONSHIPTEXT As String = "COMPOSITERELATIONSHIPTEXT"
  Public CURRENCYCODE As String = "CURRENCYCODE"
  Public GIFTAMT As String = "GIFTAMT"
  Public GIFTDATE As String = "GIFTDATE"
  Public GIFTDESC As String = "GIFTDESC"
  Public GIFTREASONTEXT As String = "GIFTREASONTEXT"
  Public GIFTTOFROMTEXT As String = "GIFTTOFROMTEXT"
  Public TAXGIFTID As String = "TAXGIFTID"
  Public TAXRETURNID As String = "TAXRETURNID"
  Public TSJTYPENAME As String = "TSJTYPENAME"
  Public USDGIFTAMT As String = "USDGIFTAMT"
  Public COMPOSITEEXCHANGERATEDATETEXT As String = "COMPOSITEEXCHANGERATEDATETEXT"
End Module
End Namespace
