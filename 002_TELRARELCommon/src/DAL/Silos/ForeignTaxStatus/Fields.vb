' Column names of the foreign tax status rows; ApplyLinq matches on FOREIGNTAXSTATUSID.
Namespace DAL.Silos.ForeignTaxStatus
Public Module Fields
    Public FOREIGNTAXSTATUSID As String = "FOREIGNTAXSTATUSID"
    Public FOREIGNTAXSTATUSNAME As String = "FOREIGNTAXSTATUSNAME"
End Module
End Namespace
