' Defines the pension type cache entry and the column names of its rows. CacheItem extends the
' Framework base item with an optional PensionTypeID. It sends that ID as the stored-procedure
' parameter, and ApplyLinq makes the filtered copy that API.Get returns.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.PensionType
Public Class CacheExpiry
End Class

Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property PensionTypeID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' Builds a new list on every read, holding one Int input parameter with the current
      ' PensionTypeID.
      Return New List(Of SqlParameter) From
      {
        Helpers.ParameterHelper.CreateParameter("PensionTypeID", SqlDbType.Int, ParameterDirection.Input, PensionTypeID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      ' A fresh copy of SQLParameters; ApplyLinq filters only when this list is non-empty.
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(PensionTypeID As Integer?)
    MyBase.New()
    Me.PensionTypeID = PensionTypeID
  End Sub

  ''' <summary>
  ''' Copies the cached entry's metadata and filters its MasterData to the requested ID without
  ''' changing the cached table.
  ''' </summary>
  Public Function ApplyLinq(PensionTypeID As Integer?) As CacheItem

    '-----
    ' Create the filtered copy

    Dim filteredCacheItem As New CacheItem(Me.PensionTypeID)
    ' The requested ID overwrites the one taken from the cached entry, so the copy reflects the
    ' caller's request.
    filteredCacheItem.PensionTypeID = PensionTypeID
    filteredCacheItem.CacheItemID = Me.CacheItemID
    filteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
    filteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime
    filteredCacheItem.ProcName = Me.ProcName
    filteredCacheItem.RootName = Me.RootName
    filteredCacheItem.RootDisplayName = Me.RootDisplayName
    filteredCacheItem.IsMaxRows = Me.IsMaxRows

    '-----
    ' Filter masterdata
    If (Me.LinqParameters IsNot Nothing) AndAlso (Me.LinqParameters.Count > 0) Then

      Dim filteredRows As IEnumerable(Of DataRow)
      Try
        ' A Nothing ID keeps all rows. Otherwise rows must equal the ID, and rows whose
        ' PENSIONTYPEID is null are excluded because the comparison yields Nothing.
        filteredRows = From row In Me.MasterData
                       Where (filteredCacheItem.PensionTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.PENSIONTYPEID) = filteredCacheItem.PensionTypeID)
                       Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for PensionType", ex)
      End Try

      '-----
      ' Assign the data
      If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, so the count is checked first.
        filteredCacheItem.MasterData = filteredRows.CopyToDataTable
      Else
        ' With no matching rows, the result is an empty table that keeps the cached columns.
        filteredCacheItem.MasterData = Me.MasterData.Clone
      End If
    Else
      filteredCacheItem.MasterData = Me.MasterData.Copy
    End If

    '-----
    ' Return the filtered copy
    Return filteredCacheItem
  End Function
End Class
End Namespace

Namespace DAL.Silos.PensionType
''' <summary>
''' Column names of the result rows; PENSIONTYPEID is the one used for filtering.
''' </summary>
Public Module Fields
  Public PENSIONTYPEID As String = "PENSIONTYPEID"
  Public PENSIONTYPENAME As String = "PENSIONTYPENAME"
  Public ISDEFINEDCONTRIBUTION As String = "ISDEFINEDCONTRIBUTION"
End Module
End Namespace
