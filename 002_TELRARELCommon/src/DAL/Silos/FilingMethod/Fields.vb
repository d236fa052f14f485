' Column names of the FilingMethod result set for reading fields from its rows.
Namespace DAL.Silos.FilingMethod
Public Module Fields

#Region "Column Names"

  Public FILINGMETHODID As String = "FILINGMETHODID"
  Public FILINGMETHODNAME As String = "FILINGMETHODNAME"

#End Region

#Region "Table Names"

#End Region

#Region "Helper Columns"

#End Region

End Module
End Namespace
