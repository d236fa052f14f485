' Column name used to read the tax year from import rows.
Namespace DAL.Silos.TaxYear_CCHTaxReturnImport

Public Module Fields

    Public TAXYEAR As String = "TAXYEAR"

End Module

End Namespace
