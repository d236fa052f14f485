' Names the columns of the TaxPayment result tables, so code that reads MasterData rows, such as
' the CLIENTID check in ApplyLinq, uses one shared spelling. Each value equals its field name.
Namespace DAL.Silos.TaxPayment
Public Module Fields

#Region "Fields - Constants"

    ''' <summary>
    ''' These are Public String fields, not Const values, so they are read at run time and could be
    ''' reassigned. A reassignment would change the column that every reader looks up.
    ''' </summary>
    Public CURRENCYID As String = "CURRENCYID"
    Public TAXAMT As String = "TAXAMT"
    Public TAXDATE As String = "TAXDATE"
    Public TAXPAYMENTID As String = "TAXPAYMENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public COUNTRYID As String = "COUNTRYID"
    Public USSTATEID As String = "USSTATEID"
    Public EXCHANGERATE As String = "EXCHANGERATE"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public CLIENTID As String = "CLIENTID"

#End Region

#Region "Fields - Formatted"

    Public TAXPAYMENTFULLNAME As String = "TAXPAYMENTFULLNAME"
    Public TAXTYPEID As String = "TAXTYPEID"
    Public PAYMENTBASISTYPEID As String = "PAYMENTBASISTYPEID"
    Public TAXPAYMENTTYPEID As String = "TAXPAYMENTTYPEID"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public VERSIONNO As String = "VERSIONNO"
    Public ISVERSION2ORGREATER As String = "ISVERSION2ORGREATER"
    Public TAXPAYMENTTYPEID_ISPAYMENT As String = "TAXPAYMENTTYPEID_ISPAYMENT"
    Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

#End Region

End Module
End Namespace
