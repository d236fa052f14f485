' Column-name strings for reading TaxEmployment_List rows by name. They are public module fields
' rather than constants, so they can be reassigned.
Namespace DAL.Silos.TaxEmployment_List

    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public INCOMEAMT As String = "INCOMEAMT"
        Public TAXAMT As String = "TAXAMT"
        Public TAXEMPLOYMENTID As String = "TAXEMPLOYMENTID"
        Public USDINCOMEAMT As String = "USDINCOMEAMT"
        Public USDTAXAMT As String = "USDTAXAMT"
        ''' <summary>
        ''' These two share names with the keys that API.Get caches and queries by.
        ''' </summary>
        Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public TAXPERIODNAME As String = "TAXPERIODNAME"
        Public COMPOSITEINCOMETYPENAME As String = "COMPOSITEINCOMETYPENAME"
        Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
    End Module

End Namespace
