Namespace DAL.Silos.TaxTrip

    ''' <summary>
    ''' Column names used with row.Field, for example CLIENTID in the row-security filter.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Holds the TaxTrip column names as strings, each spelled exactly like its field, so
        ''' callers can look up columns by name without repeating literals.
        ''' </summary>
        Public ARRIVALDATE As String = "ARRIVALDATE"
        Public DEPARTUREDATE As String = "DEPARTUREDATE"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXTRIPID As String = "TAXTRIPID"
        Public WORKINGDAYS As String = "WORKINGDAYS"
        Public CLIENTID As String = "CLIENTID"
        Public TAXTRIPFULLNAME As String = "TAXTRIPFULLNAME"
        Public TSJTYPEID As String = "TSJTYPEID"
        Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
        Public VERSIONNO As String = "VERSIONNO"
        ''' <summary>
        ''' These two names are distinct columns, and each string must match the column name exactly
        ''' for a by-name lookup to find it.
        ''' </summary>
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public USDAYS As String = "USDAYS"
        Public HASPROFORMADATA As String = "HASPROFORMADATA"

    End Module

End Namespace
