' Holds the column-name strings for tax alimony rows, each value equal to its member's name. These
' are Public fields rather than Const, so any code can reassign them at runtime.
Namespace DAL.Silos.TaxAlimony
Public Module Fields

    Public AGREEMENTDATE As String = "AGREEMENTDATE"
    Public ALIMONYAMT As String = "ALIMONYAMT"
    Public CLIENTID As String = "CLIENTID"
    Public CURRENCYID As String = "CURRENCYID"
    Public SOCIALSECURITYNO As String = "SOCIALSECURITYNO"
    Public TAXALIMONYID As String = "TAXALIMONYID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPEID As String = "TSJTYPEID"
    'Linq
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    ''' <summary>
    ''' These two names share a prefix but are distinct column strings, and must match exactly,
    ''' because DataRow lookups by name throw on a missing column.
    ''' </summary>
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public ALIMONYFULLNAME As String = "ALIMONYFULLNAME"
    Public VERSIONNO As String = "VERSIONNO"
    Public EXCHANGERATE As String = "EXCHANGERATE"
    Public USDALIMONYAMT As String = "USDALIMONYAMT"
    Public PRIORYEARALIMONYAMTUSD As String = "PRIORYEARALIMONYAMTUSD"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module
End Namespace
