' Column name constants for this silo, each holding its own column name.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_ReadyToSendToCCH
Public Module Fields

    Public CCHRETURNID As String = "CCHRETURNID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public CLIENTID As String = "CLIENTID"

End Module
End Namespace
