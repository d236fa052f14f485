' Column names used to read tax-return list rows by name.
Namespace DAL.Silos.TaxYear_AddTaxReturnList

Public Module Fields

    Public CLIENTID As String = "CLIENTID"

    Public HASCOPYABLETAXRETURN As String = "HASCOPYABLETAXRETURN"

    Public HASPROFORMA As String = "HASPROFORMA"

    Public ISACTIVE As String = "ISACTIVE"

    Public TAXYEAR As String = "TAXYEAR"

End Module

End Namespace
