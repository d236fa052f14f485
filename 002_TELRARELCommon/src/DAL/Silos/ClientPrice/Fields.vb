Namespace DAL.Silos.ClientPrice
''' <summary>
''' Column-name keys for client price rows. These are Public fields, not Const, so assigning one
''' changes every lookup that uses it.
''' </summary>
Public Module Fields

    ''' <summary>
    ''' Each key's text is identical to its field name, so a lookup through the field and one
    ''' through the same literal string reach the same column, as long as the field is never
    ''' reassigned. Module members are promoted to the namespace, so callers can write these without
    ''' the Fields prefix.
    ''' </summary>
    Public CALENDARYEAR As String = "CALENDARYEAR"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTPRICE As String = "CLIENTPRICE"
    Public CLIENTPRICEID As String = "CLIENTPRICEID"
    Public CURRENCYID As String = "CURRENCYID"
    Public FORMQTY As String = "FORMQTY"
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public PROJECTTYPEID As String = "PROJECTTYPEID"
    Public CLIENTPRICEPERCENT As String = "CLIENTPRICEPERCENT"
    Public STANDARDPRICE As String = "STANDARDPRICE"

    Public CLIENTFULLPRICETEXT As String = "CLIENTFULLPRICETEXT"
    Public PREVYEARCLIENTFULLPRICETEXT As String = "PREVYEARCLIENTFULLPRICETEXT"
    Public STANDARDFULLPRICETEXT As String = "STANDARDFULLPRICETEXT"

    ''' <summary>
    ''' Two of these keys are the current-year names CLIENTPRICE and CURRENCYID with PREVYEAR added
    ''' in front.
    ''' </summary>
    Public PREVYEARCLIENTPRICETEXT As String = "PREVYEARCLIENTPRICETEXT"
    Public PREVYEARCLIENTPRICE As String = "PREVYEARCLIENTPRICE"
    Public PREVYEARCURRENCYID As String = "PREVYEARCURRENCYID"

    ''' <summary>
    ''' A tax-year range is held as two separate keys, one for each end.
    ''' </summary>
    Public TAXYEARFROM As String = "TAXYEARFROM"
    Public TAXYEARTO As String = "TAXYEARTO"

    Public CLIENTPRICEFULLNAME As String = "CLIENTPRICEFULLNAME"

    Public ENGAGEMENTLETTERID As String = "ENGAGEMENTLETTERID"

    Public CURRENCYCODE As String = "CURRENCYCODE"

End Module
End Namespace
