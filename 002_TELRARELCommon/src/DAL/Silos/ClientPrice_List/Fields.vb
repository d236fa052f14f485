Namespace DAL.Silos.ClientPrice_List
''' <summary>
''' WARNING!!! THIS IS AUTOMATICALLY GENERATED CLASS - CHANGE WILL BE OVERWRITTEN LATER!!! (generated at 26/02/2025 01:13:57 PM )
''' </summary>
Public Module Fields

    ''' <summary>
    ''' int
    ''' </summary>
    Public CALENDARYEAR As String = "CALENDARYEAR"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public CLIENTFULLPRICETEXT As String = "CLIENTFULLPRICETEXT"

    ''' <summary>
    ''' int
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public CLIENTNAME As String = "CLIENTNAME"

    ''' <summary>
    ''' int
    ''' </summary>
    Public CLIENTPRICEID As String = "CLIENTPRICEID"

    ''' <summary>
    ''' decimal
    ''' </summary>
    Public CLIENTPRICEPERCENT As String = "CLIENTPRICEPERCENT"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public CLIENTPRICETEXT As String = "CLIENTPRICETEXT"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public CLIENTREF As String = "CLIENTREF"

    ''' <summary>
    ''' int
    ''' </summary>
    Public FORMQTY As String = "FORMQTY"

    ''' <summary>
    ''' bit
    ''' </summary>
    Public HASPRICE As String = "HASPRICE"

    ''' <summary>
    ''' int
    ''' </summary>
    Public OFFICEID As String = "OFFICEID"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public OFFICENAME As String = "OFFICENAME"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public PREVYEARCLIENTFULLPRICETEXT As String = "PREVYEARCLIENTFULLPRICETEXT"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public PREVYEARCLIENTPRICETEXT As String = "PREVYEARCLIENTPRICETEXT"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public PROJECTTYPECODE As String = "PROJECTTYPECODE"

    ''' <summary>
    ''' int
    ''' </summary>
    Public PROJECTTYPEID As String = "PROJECTTYPEID"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public STANDARDFULLPRICETEXT As String = "STANDARDFULLPRICETEXT"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public STANDARDPRICETEXT As String = "STANDARDPRICETEXT"

    ''' <summary>
    ''' int
    ''' </summary>
    Public TAXCONTACTUID As String = "TAXCONTACTUID"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"

    ''' <summary>
    ''' int
    ''' </summary>
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    ''' <summary>
    ''' money
    ''' </summary>
    Public CLIENTPRICE As String = "CLIENTPRICE"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public PROJECTTYPENAME As String = "PROJECTTYPENAME"

    ''' <summary>
    ''' varchar
    ''' </summary>
    Public TAXYEARTEXT As String = "TAXYEARTEXT"

    ''' <summary>
    ''' int
    ''' </summary>
    Public ITEMQTY As String = "ITEMQTY"

    ''' <summary>
    ''' Every value here must equal a column name in the DataTable filled from the stored procedure,
    ''' because rows are read by these names. ApplyLinq reads CALENDARYEAR, CLIENTID, OFFICEID,
    ''' PROJECTTYPEID, TAXCONTACTUID and ENGAGEMENTLETTERID as nullable integers and HASPRICE as a
    ''' Boolean. Changing those columns' types in the procedure would make that filter fail. These
    ''' are Public fields rather than constants, so other code can reassign them at run time.
    ''' </summary>
    Public ENGAGEMENTLETTERSTATUSNAME As String = "ENGAGEMENTLETTERSTATUSNAME"

    ''' <summary>
    ''' int
    ''' </summary>
    Public ENGAGEMENTLETTERID As String = "ENGAGEMENTLETTERID"

    ''' <summary>
    ''' int
    ''' </summary>
    Public PREVTAXYEARFROM As String = "PREVTAXYEARFROM"

    ''' <summary>
    ''' int
    ''' </summary>
    Public TAXYEARFROM As String = "TAXYEARFROM"

End Module
End Namespace
