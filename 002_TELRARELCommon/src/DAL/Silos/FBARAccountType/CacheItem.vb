Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.FBARAccountType

  ''' <summary>
  ''' Cache entry keyed by FBARAccountTypeID and AccountOwnershipTypeID; callers receive copies made
  ''' by ApplyLinq, not this instance.
  ''' </summary>
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property FBARAccountTypeID As Integer?
    Public Property AccountOwnershipTypeID As Integer?

    ' Parameters to call the stored procedure
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' Each read builds a new list, so the procedure call and the stored Parameters never share
        ' one list instance.
        Return New List(Of SqlParameter) From {
          CreateParameter("FBARAccountTypeID", SqlDbType.Int, ParameterDirection.Input, Me.FBARAccountTypeID),
          CreateParameter("AccountOwnershipTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AccountOwnershipTypeID)
        }
      End Get
    End Property

    ' Parameters to filter the data linq from the cache
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim listSqlParameters As New List(Of SqlParameter)
        listSqlParameters.AddRange(Me.SQLParameters)
        Return listSqlParameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal FBARAccountTypeID As Integer?, ByVal AccountOwnershipTypeID As Integer?)
      Me.FBARAccountTypeID = FBARAccountTypeID
      Me.AccountOwnershipTypeID = AccountOwnershipTypeID
    End Sub

    ''' <summary>
    ''' Returns a copy carrying the requested FBARAccountTypeID; this item's MasterData is never
    ''' altered or handed out. When no rows match, the copy gets the schema with zero rows, because
    ''' CopyToDataTable throws on an empty sequence.
    ''' </summary>
    Public Function ApplyLinq(
      ByVal FBARAccountTypeID As Integer?
      ) As CacheItem

      ' Return a cloned cache item filtered by the parameters provided
      Dim cacheCloned As New CacheItem(Me.FBARAccountTypeID, AccountOwnershipTypeID) With {
          .FBARAccountTypeID = FBARAccountTypeID,
          .CacheItemID = Me.CacheItemID,
          .CacheExpiryMins = Me.CacheExpiryMins,
          .ExpiryDateTime = Me.ExpiryDateTime,
          .ProcName = Me.ProcName,
          .RootName = Me.RootName,
          .RootDisplayName = Me.RootDisplayName,
          .IsMaxRows = Me.IsMaxRows
        }

      ' Only perform filtering if linq parameters have been populated
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        ' Get a clone of the master data based on the where clause / parameters provided
        ' =========================================================================================
        ' Get a filtered list of rows from the cache which match one or more of the search criteria
        ' =========================================================================================
        Dim clonedRows As IEnumerable(Of DataRow)
        Try
          ' A requested ID of Nothing keeps every row; otherwise only rows whose FBARACCOUNTTYPEID
          ' equals it. A row with a null ID never matches, since the comparison yields Nothing,
          ' which counts as False.
          clonedRows = Me.MasterData.AsEnumerable _
          .Where(
            Function(row) Not cacheCloned.FBARAccountTypeID.HasValue OrElse
                          (cacheCloned.FBARAccountTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.FBARACCOUNTTYPEID) = cacheCloned.FBARAccountTypeID)
            ) _
          .Select(Function(row) row)

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for FBARAccountType", ex)
        End Try

        ' Assign cloned datatable into item returned to the client if any rows match
        If clonedRows IsNot Nothing AndAlso clonedRows.Count > 0 Then

          ' Copy cloned rows to the cacheCloned object
          cacheCloned.MasterData = clonedRows.CopyToDataTable

        Else

          ' No match in data - assign the schema from the original dataset with no rows
          cacheCloned.MasterData = Me.MasterData.Clone

        End If
      Else

        ' Return all data
        cacheCloned.MasterData = Me.MasterData.Copy

      End If

      Return cacheCloned

    End Function


  End Class

End Namespace
