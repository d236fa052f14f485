' Gives the column names of the TaxCompany result set as shared strings, so code such as
' ApplyLinq's CLIENTID filter looks columns up by one name instead of repeating literals.
Namespace DAL.Silos.TaxCompany

    ''' <summary>
    ''' The members are public fields, not constants, so code can reassign them. Each holds its own
    ''' name in upper case, and that text is what DataRow lookups use as the column name.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' ApplyLinq filters on this column, and a null value in it makes the row visible to every
        ''' user.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public COMPANYNAME As String = "COMPANYNAME"
        Public CONTINUETOFILEYNANSWERID As String = "CONTINUETOFILEYNANSWERID"
        Public COUNTRYID As String = "COUNTRYID"
        Public EXTENSIONYNANSWERID As String = "EXTENSIONYNANSWERID"
        Public FORM5471FILEDTYPEID As String = "FORM5471FILEDTYPEID"
        Public OWNERSHIP100PERCENTYNANSWERID As String = "OWNERSHIP100PERCENTYNANSWERID"
        Public TAXCOMPANYID As String = "TAXCOMPANYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TREATASFDEYNANSWERID As String = "TREATASFDEYNANSWERID"
        Public TAXCOMPANYFULLNAME As String = "TAXCOMPANYFULLNAME"
        ''' <summary>
        ''' The names ending in _ISNO or _ISYES are listed as separate columns beside the matching
        ''' ...YNANSWERID or ...TYPEID names, so both forms need an entry here.
        ''' </summary>
        Public COMPLETEBEFOREAPRIL15YNANSWERID As String = "COMPLETEBEFOREAPRIL15YNANSWERID"
        Public HASTAXCOMPANYSOCIALSECURITYAGREEMENT As String = "HASTAXCOMPANYSOCIALSECURITYAGREEMENT"
        Public COMPLETEBEFOREAPRIL15_ISNO As String = "COMPLETEBEFOREAPRIL15_ISNO"
        Public CONTINUETOFILE_ISNO As String = "CONTINUETOFILE_ISNO"
        Public FORM5471FILEDTYPE_ISYES As String = "FORM5471FILEDTYPE_ISYES"
        Public OWNERSHIP100PERCENT_ISYES As String = "OWNERSHIP100PERCENT_ISYES"
        Public COMPANYQUESTIONNAIREYNANSWERID As String = "COMPANYQUESTIONNAIREYNANSWERID"
    End Module

End Namespace
