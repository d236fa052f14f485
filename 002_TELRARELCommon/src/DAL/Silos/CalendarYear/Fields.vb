' Column names of the CalendarYear result set, which CacheItem.ApplyLinq uses to read the Boolean
' flag columns, so each value must match the column name the stored procedure returns.
Namespace DAL.Silos.CalendarYear

  Public Module Fields

    Public CALENDARYEAR As String = "CALENDARYEAR"
    Public ISTAXFILEYEAR As String = "ISTAXFILEYEAR"
    Public ISTAXYEAR As String = "ISTAXYEAR"
    Public ISCURRENTORPAST As String = "ISCURRENTORPAST"
    Public HASTAXTHRESHOLD As String = "HASTAXTHRESHOLD"
    Public ISPAST As String = "ISPAST"
    Public ISLEAVEYEAR As String = "ISLEAVEYEAR"
    Public ISNEXTORCURRENTORPAST As String = "ISNEXTORCURRENTORPAST"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public ISEXCHANGERATEYEAR As String = "ISEXCHANGERATEYEAR"
    Public ISNEXT2ORCURRENTORPAST As String = "ISNEXT2ORCURRENTORPAST"

  End Module

End Namespace
