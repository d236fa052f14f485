Imports TELRAREL.Common.DAL.Framework
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers


Namespace DAL.Silos.TaxReturnTypeTaxPeriod
''' <summary>
''' Cached result for one IsActive and TaxReturnTypeID request. A later Get reuses it only when
''' these key values allow.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Sub New()

    End Sub

    Public Sub New( _
                    ByVal IsActive As Boolean, _
                    ByVal TaxReturnTypeID As Nullable(Of Integer) _
                  )
        Me.IsActive = IsActive
        Me.TaxReturnTypeID = TaxReturnTypeID
    End Sub

    Private _IsActive As Boolean
    Private _TaxReturnTypeID As Nullable(Of Integer)

    Public Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

    Public Property TaxReturnTypeID() As Nullable(Of Integer)
        Get
            Return _TaxReturnTypeID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _TaxReturnTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' This returns a fresh list each time, since an SqlParameter already held by one command's
    ''' collection cannot be added to another.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From { _
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive), _
                ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnTypeID) _
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim res As New List(Of SqlParameter)()
            res.AddRange(Me.SQLParameters)
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not a DataRow from this cache should be included in a new cache item based on a set of parameter values.
    ''' </summary>
    ''' <param name="IsActive">
    ''' This value comes from a cache item. It is typically the same value as that passed to the API method "Get()". However, in some cases (typically single item lookups), the requested value
    ''' may be "false" because a Nullable parameter is expected. When querying a DataRow, "Field(Of Boolean)" is used because the underlying column is it is not nullable in the databse.
    ''' </param>
    ''' <remarks>
    ''' There are two-ways to filter a cache using LINQ:
    ''' 1. You can choose to NOT filter certain parameter based on the filter.
    ''' For example, WebUID should always be passed to the cache because it is used for audit/security purposes. However, it should not be used to filter the cache data when it is a simple cache lookup.
    ''' By avoiding explicit filtering by WebUID, this ensures that the cache is not abused by querying with different WebUID values.
    ''' 2. Filtering against interdependent parameters using Linq will be difficult if only one part of the dependent paramters is passed to the cache. For example,
    ''' Linq may be able to return a recordset with a "FromTaxPeriodID" only, however a "ToTaxPeriodID" cannot be included successfully. For this reason, you might choose NOT to filter a cache
    ''' based on ToTaxPeriod because it will cause false recordset to be returned.
    ''' </remarks>
    Public Function ApplyLinq( _
        IsActive As Boolean _
    ) As CacheItem

        ' The key is copied from this item first; the requested IsActive then replaces it and
        ' drives the row filter.
        Dim res As New CacheItem(Me.IsActive, Me.TaxReturnTypeID)

        With res
            .IsActive = IsActive

            ' Id, expiry, names and the max-rows flag stay the same, so the copy reports the fetch
            ' it came from.
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            .ExpiryDateTime = ExpiryDateTime

            .ProcName = ProcName
            .RootName = RootName
            .RootDisplayName = RootDisplayName
            .IsMaxRows = IsMaxRows

            If Me.LinqParameters Is Nothing = False AndAlso LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)

                Try
                    ' A requested IsActive of False returns all rows. True returns only rows with
                    ' ISACTIVE set.
                    filteredRows = Me.MasterData.AsEnumerable() _
                        .Where(Function(ByVal row As DataRow) ( _
                            res.IsActive = False OrElse _
                            (res.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)) _
                        )) _
                        .Select(Function(row) row)
                    filteredRows = filteredRows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturnTypeTaxPeriod", ex)
                End Try

                ' An empty match would make CopyToDataTable throw, so it yields a clone with the
                ' same columns and no rows.
                If filteredRows Is Nothing = False AndAlso filteredRows.Count > 0 Then
                    ' A separate table keeps caller edits away from the cached MasterData.
                    .MasterData = filteredRows.CopyToDataTable()
                Else
                    .MasterData = Me.MasterData.Clone()
                End If
            Else
                .MasterData = Me.MasterData.Copy()
            End If
        End With  ' With

        Return res

    End Function

End Class  ' CacheItem
End Namespace
