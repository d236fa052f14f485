Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPreferredSavingsAccountType

''' <summary>
''' One TaxPreferredSavingsAccountType result with its two fetch keys, the parameters built from
''' them, and filtered copies of its rows.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(TaxPreferredSavingsAccountTypeID As Integer?,
                   CountryID As Integer?
                   )
        Me.TaxPreferredSavingsAccountTypeID = TaxPreferredSavingsAccountTypeID
        Me.CountryID = CountryID
    End Sub

    Public Property TaxPreferredSavingsAccountTypeID As Integer?
    Public Property CountryID As Integer?

    ''' <summary>
    ''' Builds new parameter objects from the current keys on every read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim Parameters As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxPreferredSavingsAccountTypeID", SqlDbType.Int, ParameterDirection.Input, TaxPreferredSavingsAccountTypeID),
                ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID)
            }
            Return Parameters
        End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same two parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim Parameters As New List(Of SqlParameter)
            Parameters.AddRange(SQLParameters)
            Return Parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a new item with the requested type ID, plus the cached item's ID, cache settings and
    ''' CountryID, holding only rows whose type ID matches; a Nothing type ID keeps every row.
    ''' </summary>
    Public Function ApplyLinq(TaxPreferredSavingsAccountTypeID As Integer?) As CacheItem

            ' Starting from this item's keys keeps CountryID, which the caller cannot change here.
            Dim linqCacheItem As New CacheItem(Me.TaxPreferredSavingsAccountTypeID, Me.CountryID)

            ' Now re-assign the Only property values that can be linq'd on, i.e. on the End Function parms. As Type and CacheItem ID are the same
            linqCacheItem.TaxPreferredSavingsAccountTypeID = TaxPreferredSavingsAccountTypeID
            ' The same ID as the cached item, so CacheExists still finds it.
            linqCacheItem.CacheItemID = CacheItemID

            'and the caching control variables / common properties
            linqCacheItem.CacheExpiryMins = CacheExpiryMins
            linqCacheItem.ExpiryDateTime = ExpiryDateTime
            linqCacheItem.ProcName = ProcName
            linqCacheItem.RootName = RootName
            linqCacheItem.RootDisplayName = RootDisplayName
            linqCacheItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim linqFiltered As IEnumerable(Of DataRow)
                Try
                    ' The query is deferred, so its rows are evaluated when Count and
                    ' CopyToDataTable run below.
                    linqFiltered = (From row As DataRow In MasterData
                                    Where
                If(linqCacheItem.TaxPreferredSavingsAccountTypeID IsNot Nothing, linqCacheItem.TaxPreferredSavingsAccountTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID) = linqCacheItem.TaxPreferredSavingsAccountTypeID, True)
                                Select row
                )
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPreferredSavingsAccountType", ex)
                End Try
                ' CopyToDataTable throws on empty input, so when nothing matches, Clone gives an
                ' empty table with the same columns.
                If linqFiltered IsNot Nothing AndAlso linqFiltered.Count > 0 Then
                    linqCacheItem.MasterData = linqFiltered.CopyToDataTable
                Else
                    linqCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy gives the caller its own rows, leaving the cached table unchanged.
                linqCacheItem.MasterData = MasterData.Copy
            End If

            Return linqCacheItem
    End Function

End Class

End Namespace
