' Gives the column names of the usp_GetTaxCompany_List result as shared strings. Many of these
' columns are ...NAME columns where the TaxCompany set has ...ID columns, such as COUNTRYNAME
' against COUNTRYID.
Namespace DAL.Silos.TaxCompany_List

    ''' <summary>
    ''' The members are public fields, not constants, and each holds its own name in upper case as
    ''' the column name.
    ''' </summary>
    Public Module Fields
        Public COMPANYNAME As String = "COMPANYNAME"
        Public CONTINUETOFILE_YNANSWERNAME As String = "CONTINUETOFILE_YNANSWERNAME"
        Public COUNTRYNAME As String = "COUNTRYNAME"
        Public EXTENSION_YNANSWERNAME As String = "EXTENSION_YNANSWERNAME"
        Public FILEDTYPENAME As String = "FILEDTYPENAME"
        Public OWNERSHIP100PERCENT_YNANSWERNAME As String = "OWNERSHIP100PERCENT_YNANSWERNAME"
        Public TAXCOMPANYID As String = "TAXCOMPANYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TREATASFDE_YNANSWERNAME As String = "TREATASFDE_YNANSWERNAME"
        Public COMPLETEBEFOREAPRIL15_YNANSWERNAME As String = "COMPLETEBEFOREAPRIL15_YNANSWERNAME"
        Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public COMPANYQUESTIONNAIRE_YNANSWERNAME As String = "COMPANYQUESTIONNAIRE_YNANSWERNAME"
    End Module

End Namespace
