' Holds the column names used to read TaxCharityContribution data rows, split into columns taken
' from the table and extra custom columns; CacheItem.ApplyLinq reads CLIENTID through this module.
Namespace DAL.Silos.TaxCharityContribution

    Public Module Fields
        '-----------------------------------------------------------------------------------------------------------------------------------
        '      The following fields are extracted from table: TaxCharityContribution - DO NOT ALTER THESE DIRECTLY                         
        '-----------------------------------------------------------------------------------------------------------------------------------
        Public CHARITYADDRESSID As String = "CHARITYADDRESSID"
        ''' <summary>
        ''' Each value matches its field name. These are plain Public String fields, not Const, so
        ''' an assignment anywhere changes the name every reader looks up.
        ''' </summary>
        Public CHARITYNAME As String = "CHARITYNAME"
        ''' <summary>
        ''' ApplyLinq reads this column as a nullable Integer, and rows where it is null pass the
        ''' row-security filter.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public COSTAMT As String = "COSTAMT"
        Public DONATIONDATE As String = "DONATIONDATE"
        Public NOTES As String = "NOTES"
        Public PROPERTYACQUIREDDATE As String = "PROPERTYACQUIREDDATE"
        Public TAXCHARITYCONTRIBUTIONID As String = "TAXCHARITYCONTRIBUTIONID"
        Public TAXRETURNID As String = "TAXRETURNID"
        '-----------------------------------------------------------------------------------------------------------------------------------
        '      The following fields are custom fields - add in additional 'custom' fields below                                             
        '-----------------------------------------------------------------------------------------------------------------------------------
        Public CHARITYFULLADDRESS As String = "CHARITYFULLADDRESS"
        Public CONTRIBUTIONFULLNAME As String = "CONTRIBUTIONFULLNAME"
        Public HASADDRESSID As String = "HASADDRESSID"
        Public HASNOADDRESSID As String = "HASNOADDRESSID"
        Public FAIRMARKETVALUE As String = "FAIRMARKETVALUE"
    End Module

End Namespace
