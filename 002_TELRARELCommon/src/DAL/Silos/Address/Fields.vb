Namespace DAL.Silos.Address
''' <summary>
''' Column names read from usp_GetAddress rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each string equals its field's name, so code that reads a row through one of these depends
    ''' on usp_GetAddress returning a column of exactly that name; a renamed column means changing
    ''' the value here as well.
    ''' </summary>
    Public ADDRESSID As String = "ADDRESSID"
    Public APARTMENTNO As String = "APARTMENTNO"
    Public COUNTRYID As String = "COUNTRYID"
    Public COUNTY As String = "COUNTY"
    Public FULLADDRESS As String = "FULLADDRESS"
    Public ISUK As String = "ISUK"
    Public ISUS As String = "ISUS"
    Public POSTCODE As String = "POSTCODE"
    Public POSTCODEURL As String = "POSTCODEURL"
    Public SHORTADDRESS As String = "SHORTADDRESS"
    Public STREETADDRESS As String = "STREETADDRESS"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TOWN As String = "TOWN"
    Public USSTATEID As String = "USSTATEID"
    Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
