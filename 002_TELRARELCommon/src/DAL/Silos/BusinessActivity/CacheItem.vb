' Holds the BusinessActivity query arguments and result rows, and derives narrower copies of a
' cached result in memory. The two nullable IDs feed both the stored-procedure parameters
' (SQLParameters) and the in-memory row filter in ApplyLinq. ApplyLinq never changes the item it
' is called on. It returns a new CacheItem that carries over the cache metadata, with MasterData
' reduced to the rows that match the requested IDs. The Fields module supplies the column names
' the filter reads.
Option Explicit On
Option Strict On

Imports Microsoft.Data

Namespace DAL.Silos.BusinessActivity

#Region "CacheItem"

  Public Class CacheItem

    Inherits Framework.CacheItem

#Region "Properties"

    Public Property BusinessActivityID As Integer?
    Public Property BusinessActivityAreaID As Integer?

    ''' <summary>
    ''' A new list is built on every read, so each caller gets its own SqlParameter objects, always
    ''' two of them.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From
        {
        Helpers.ParameterHelper.CreateParameter("BusinessActivityID", SqlDbType.Int, ParameterDirection.Input, BusinessActivityID),
        Helpers.ParameterHelper.CreateParameter("BusinessActivityAreaID", SqlDbType.Int, ParameterDirection.Input, BusinessActivityAreaID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list; ApplyLinq only filters when this list is
    ''' non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim ParameterList As New List(Of SqlClient.SqlParameter)
        ParameterList.AddRange(Me.SQLParameters)
        Return ParameterList
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(BusinessActivityID As Integer?, BusinessActivityAreaID As Integer?)
      Me.BusinessActivityID = BusinessActivityID
      Me.BusinessActivityAreaID = BusinessActivityAreaID
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The arguments replace the IDs copied from this item, so the result describes the narrower
    ''' request while keeping this item's cache ID, expiry, procedure and root names, and max-rows
    ''' flag.
    ''' </summary>
    Public Overloads Function ApplyLinq(BusinessActivityID As Integer?, BusinessActivityAreaID As Integer?) As CacheItem

      Dim NewCacheItem As New CacheItem(Me.BusinessActivityID, Me.BusinessActivityAreaID)

      With NewCacheItem
        .BusinessActivityID = BusinessActivityID
        .BusinessActivityAreaID = BusinessActivityAreaID
        .CacheItemID = Me.CacheItemID
        .CacheExpiryMins = Me.CacheExpiryMins
        .ExpiryDateTime = Me.ExpiryDateTime
        .ProcName = Me.ProcName
        .RootName = Me.RootName
        .RootDisplayName = Me.RootDisplayName
        .IsMaxRows = Me.IsMaxRows
      End With

      If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
        Dim SourceRows As IEnumerable(Of DataRow)
        Try
          ' A null argument matches every row for that column, so filters combine as AND only over
          ' supplied IDs; for example ID 5 with a null area keeps rows whose BUSINESSACTIVITYID is
          ' 5 in any area.
          SourceRows = From row In MasterData Where
                           (NewCacheItem.BusinessActivityID Is Nothing OrElse (NewCacheItem.BusinessActivityID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.BUSINESSACTIVITYID) = NewCacheItem.BusinessActivityID)) AndAlso
                           (NewCacheItem.BusinessActivityAreaID Is Nothing OrElse (NewCacheItem.BusinessActivityAreaID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.BUSINESSACTIVITYAREAID) = NewCacheItem.BusinessActivityAreaID))
                       Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for BusinessActivity", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so no match falls back to Clone, which
        ' keeps the schema but no rows.
        If SourceRows IsNot Nothing AndAlso SourceRows.Count > 0 Then
          NewCacheItem.MasterData = SourceRows.CopyToDataTable
        Else
          NewCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        NewCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return NewCacheItem

    End Function

#End Region

  End Class

#End Region

#Region "Fields"
  ''' <summary>
  ''' Column names used when reading rows from MasterData.
  ''' </summary>
  Public Module Fields
    Public BUSINESSACTIVITYID As String = "BUSINESSACTIVITYID"
    Public BUSINESSACTIVITYNAME As String = "BUSINESSACTIVITYNAME"
    Public BUSINESSACTIVITYAREAID As String = "BUSINESSACTIVITYAREAID"
    Public BUSINESSACTIVITYFULLNAME As String = "BUSINESSACTIVITYFULLNAME"
  End Module
#End Region

End Namespace
