' Names the columns returned for TaxCharityContribution_CodeGen data, as string fields that code
' such as CacheItem.ApplyLinq uses to read DataRow values.
Namespace DAL.Silos.TaxCharityContribution_CodeGen

    Public Module Fields
        '-----------------------------------------------------------------------------------------------------------------------------------
        '      The following fields are extracted from table: TaxCharityContribution_CodeGen - DO NOT ALTER THESE DIRECTLY                              
        '-----------------------------------------------------------------------------------------------------------------------------------
        Public CHARITY_ISUS As String = "CHARITY_ISUS"
        Public CHARITYCCHTAXCOUNTRYCODE As String = "CHARITYCCHTAXCOUNTRYCODE"
        Public CHARITYCOUNTY As String = "CHARITYCOUNTY"
        Public CHARITYNAME As String = "CHARITYNAME"
        Public CHARITYPOSTCODE As String = "CHARITYPOSTCODE"
        Public CHARITYSTREETADDRESS As String = "CHARITYSTREETADDRESS"
        Public CHARITYTOWN As String = "CHARITYTOWN"
        Public CHARITYUSSTATECODE As String = "CHARITYUSSTATECODE"
        Public COSTAMT As String = "COSTAMT"
        Public DONATIONDATEUSTEXT As String = "DONATIONDATEUSTEXT"
        Public FAIRMARKETVALUE As String = "FAIRMARKETVALUE"
        ''' <summary>
        ''' ApplyLinq reads this and the next column as non-nullable Boolean, and only when the
        ''' matching filter flag is set; a DBNull there then fails the filter.
        ''' </summary>
        Public ISFAIRMARKETVALUE5000ORLESS As String = "ISFAIRMARKETVALUE5000ORLESS"
        Public ISFAIRMARKETVALUEGREATTHAN5000 As String = "ISFAIRMARKETVALUEGREATTHAN5000"
        Public NOTES As String = "NOTES"
        Public PROPERTYACQUIREDDATEUSTEXT As String = "PROPERTYACQUIREDDATEUSTEXT"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public PAGENO As String = "PAGENO"
    End Module

End Namespace
