' Holds one cached FileSubType result together with the two keys that requested it. The keys
' become stored procedure parameters for the database call. Later, ApplyLinq filters the cached
' table by the same keys to build the item returned to callers.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.FileSubType
Public Class CacheItem
  Inherits Framework.CacheItem

  ''' <summary>
  ''' Nothing means all sub-types were requested.
  ''' </summary>
  Public Property FileSubTypeID As Integer?
  ''' <summary>
  ''' False means no tax-return restriction; True limits rows to tax-return files.
  ''' </summary>
  Public Property IsTaxReturnFile As Boolean

  ''' <summary>
  ''' Each read builds new parameter objects through ParameterHelper, so lists from separate reads
  ''' share no instances.
  ''' </summary>
  Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
            ParameterHelper.CreateParameter("FileSubTypeID", SqlDbType.Int, ParameterDirection.Input, FileSubTypeID),
            ParameterHelper.CreateParameter("IsTaxReturnFile", SqlDbType.Bit, ParameterDirection.Input, IsTaxReturnFile)
          }
    End Get
  End Property

  ''' <summary>
  ''' Always holds the same two parameters, so ApplyLinq always takes its filtering branch for this
  ''' type.
  ''' </summary>
  Public Overloads ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(FileSubTypeID As Integer?, IsTaxReturnFile As Boolean)
    Me.FileSubTypeID = FileSubTypeID
    Me.IsTaxReturnFile = IsTaxReturnFile
  End Sub

  ''' <summary>
  ''' Builds a new item carrying the requested keys and this entry's metadata, with its own table so
  ''' the cached MasterData stays untouched.
  ''' </summary>
  Public Function ApplyLinq(FileSubTypeID As Integer?, IsTaxReturnFile As Boolean) As CacheItem

    Dim resultItem As New CacheItem(Me.FileSubTypeID, Me.IsTaxReturnFile)
    resultItem.FileSubTypeID = FileSubTypeID
    resultItem.IsTaxReturnFile = IsTaxReturnFile

    resultItem.CacheItemID = CacheItemID
    resultItem.CacheExpiryMins = CacheExpiryMins
    resultItem.ExpiryDateTime = ExpiryDateTime
    resultItem.ProcName = ProcName
    resultItem.RootName = RootName
    resultItem.RootDisplayName = RootDisplayName
    resultItem.IsMaxRows = IsMaxRows

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim processedList As IEnumerable(Of DataRow)
      Try
        ' Keeps all rows when FileSubTypeID is Nothing, else only rows with that ID; when
        ' IsTaxReturnFile is True, keeps only rows whose ISTAXRETURNFILE is True. E.g. (Nothing,
        ' True) over a full cache returns just the tax-return types.
        processedList = From row In MasterData.AsEnumerable
                        Where
                        (resultItem.FileSubTypeID Is Nothing OrElse If(resultItem.FileSubTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.FILESUBTYPEID) = resultItem.FileSubTypeID)) AndAlso
                        (Not resultItem.IsTaxReturnFile OrElse (resultItem.IsTaxReturnFile AndAlso row.Field(Of Boolean)(Fields.ISTAXRETURNFILE)))
                        Select row
        ' Runs the query now, so a bad column or type fails inside this Try.
        processedList = processedList.ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for FileSubType", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so no match yields an empty table with the
      ' cached schema instead.
      If processedList IsNot Nothing AndAlso processedList.Count > 0 Then
        resultItem.MasterData = processedList.CopyToDataTable
      Else
        resultItem.MasterData = MasterData.Clone
      End If
    Else
      resultItem.MasterData = MasterData.Copy
    End If

    Return resultItem

  End Function

End Class
End Namespace
