' Column-alias constants for the import result set. Each value matches its own name, so rows can
' be indexed without literals.
Namespace DAL.Silos.ExchangeRateDate_Import
Public Module Fields

    'Aliases
    Public HASEXCHANGERATEDATEIMPORT As String = "HASEXCHANGERATEDATEIMPORT"
    Public HASINVALIDIMPORT As String = "HASINVALIDIMPORT"
    Public HASVALIDIMPORT As String = "HASVALIDIMPORT"
    Public INVALIDCOUNT As String = "INVALIDCOUNT"
    Public VALIDCOUNT As String = "VALIDCOUNT"

End Module
End Namespace
