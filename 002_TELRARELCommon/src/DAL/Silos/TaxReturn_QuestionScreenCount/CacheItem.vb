' Holds one cached TaxReturn_QuestionScreenCount result set, which API.Get stores in its cache and
' matches on TaxReturnID. That ID is also the only stored-procedure parameter. ApplyLinq returns a
' per-user copy: metadata is copied over and rows are filtered by the user's row-security client
' IDs. The cached MasterData is left as loaded.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_QuestionScreenCount

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Property TaxReturnID As Integer?

    ''' <summary>
    ''' Built afresh on each read; API.Get reads it once for Parameters and again for the command's
    ''' parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Wraps the same TaxReturnID parameter in a list separate from SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim rtn As New List(Of SqlClient.SqlParameter)
            rtn.AddRange(SQLParameters)
            Return rtn
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)

        Me.TaxReturnID = TaxReturnID

    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim cachedItem As New CacheItem(TaxReturnID)
        cachedItem.CacheItemID = Me.CacheItemID
        cachedItem.CacheExpiryMins = Me.CacheExpiryMins
        cachedItem.ExpiryDateTime = Me.ExpiryDateTime
        cachedItem.ProcName = Me.ProcName
        cachedItem.RootName = Me.RootName
        cachedItem.RootDisplayName = Me.RootDisplayName
        cachedItem.IsMaxRows = Me.IsMaxRows

        ' Filled only when a WebUID is given, from the distinct CLIENTID values in the user's
        ' RowSecurity data.
        Dim LinqCLIENTIDList As New List(Of Integer?)
        If WebUID.HasValue Then
            LinqCLIENTIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim cachedData As IEnumerable(Of DataRow)
            Try
                ' A row passes when its CLIENTID is Nothing or in the list. With the list {3},
                ' rows with CLIENTID 3 or Nothing pass and a row with 4 does not.
                cachedData = (From row In MasterData
                              Where (Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse LinqCLIENTIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                            ).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_QuestionScreenCount", ex)
            End Try
            If cachedData IsNot Nothing AndAlso cachedData.Count > 0 Then
                cachedItem.MasterData = cachedData.CopyToDataTable()
            Else
                ' CopyToDataTable cannot build a table from zero rows, so a column-only clone
                ' stands in for an empty result.
                cachedItem.MasterData = Me.MasterData.Clone()
            End If
        Else
            ' No user means no filtering; Copy still gives the caller its own table, separate from
            ' the cache.
            cachedItem.MasterData = Me.MasterData.Copy()
        End If

        Return cachedItem
    End Function

End Class
End Namespace
