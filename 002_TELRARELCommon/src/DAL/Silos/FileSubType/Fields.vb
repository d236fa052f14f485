' Column names of the FileSubType result set, used to read fields from its rows, as ApplyLinq does
' when it filters.
Namespace DAL.Silos.FileSubType
Public Module Fields

#Region "Column Names"

  Public FILESUBTYPEID As String = "FILESUBTYPEID"
  Public FILESUBTYPENAME As String = "FILESUBTYPENAME"
  Public MAXFILESIZEMB As String = "MAXFILESIZEMB"
  Public EXTENSIONLIST As String = "EXTENSIONLIST"
  Public FILEFILTER As String = "FILEFILTER"
  Public ISTAXRETURNFILE As String = "ISTAXRETURNFILE"

#End Region

#Region "Table Names"


#End Region

#Region "Helper Columns"

#End Region

End Module
End Namespace
