' Column-name strings for reading TaxEmployment_CodeGen rows; ApplyLinq filters on TAXEMPLOYERID.
Namespace DAL.Silos.TaxEmployment_CodeGen

    Public Module Fields
        Public TAXRETURNID As String = "TAXRETURNID"
        Public COMPOSITEINCOMETYPENAME As String = "COMPOSITEINCOMETYPENAME"
        Public TOTALUSDINCOMEAMT As String = "TOTALUSDINCOMEAMT"
        Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
    End Module

End Namespace
