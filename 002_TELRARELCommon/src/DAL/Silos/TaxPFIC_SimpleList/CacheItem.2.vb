Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPFIC_SimpleList

''' <summary>
''' Holds one TaxPFIC_SimpleList result with the three keys it was fetched for, builds the stored
''' procedure parameters from them, and produces filtered copies of its rows.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Stores the three keys that SQLParameters sends and that API.Get compares when reusing cached
    ''' items.
    ''' </summary>
    Public Sub New(TaxPFICID As Integer?,
                   TaxReturnID As Integer?,
                   SaleInCapitalGain_IsNo As Boolean
                   )
        Me.TaxPFICID = TaxPFICID
        Me.TaxReturnID = TaxReturnID
        Me.SaleInCapitalGain_IsNo = SaleInCapitalGain_IsNo
    End Sub

    Public Property TaxPFICID As Integer?
    Public Property TaxReturnID As Integer?
    Public Property SaleInCapitalGain_IsNo As Boolean

    ''' <summary>
    ''' Builds a fresh list of three input parameters from the current key values on every read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim Parameters As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID),
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                ParameterHelper.CreateParameter("SaleInCapitalGain_IsNo", SqlDbType.Bit, ParameterDirection.Input, SaleInCapitalGain_IsNo)
            }
            Return Parameters
        End Get
    End Property

    ''' <summary>
    ''' A new list holding the same three parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim Parameters As New List(Of SqlParameter)
            Parameters.AddRange(SQLParameters)
            Return Parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a new item carrying the requested keys, the cached item's ID and cache settings, and
    ''' only the rows that pass the key and client filters; the cached item itself is not modified.
    ''' </summary>
    Public Function ApplyLinq(TaxPFICID As Integer?,
                              TaxReturnID As Integer?,
                              SaleInCapitalGain_IsNo As Boolean,
                              WebUID As Integer?
                              ) As CacheItem
            ' But more importantly, filter on clientIDs, as this is how row security for Client is achieved. Like this:
            Dim linqCacheItem As New CacheItem(Me.TaxPFICID, Me.TaxReturnID, Me.SaleInCapitalGain_IsNo)

            ' Now re-assign the Only property values that can be linq'd on, i.e. on the End Function parms. As Type and CacheItem ID are the same
            linqCacheItem.TaxPFICID = TaxPFICID
            linqCacheItem.TaxReturnID = TaxReturnID
            linqCacheItem.SaleInCapitalGain_IsNo = SaleInCapitalGain_IsNo
            ' Keeping the cached ID lets callers find the cache entry again through CacheExists.
            linqCacheItem.CacheItemID = CacheItemID

            'and the caching control variables / common properties
            linqCacheItem.CacheExpiryMins = CacheExpiryMins
            ' Copying the expiry lets the caller see when the cached data runs out.
            linqCacheItem.ExpiryDateTime = ExpiryDateTime
            linqCacheItem.ProcName = ProcName
            linqCacheItem.RootName = RootName
            linqCacheItem.RootDisplayName = RootDisplayName
            linqCacheItem.IsMaxRows = IsMaxRows

            ' Here, get the valid ClientIDs for the client

            Dim validClientIDs As New List(Of Integer?)
            ' Row security: the distinct client IDs this WebUID may see; the list stays empty when
            ' there is no WebUID.
            If WebUID.HasValue Then
                validClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
                Dim linqFiltered As IEnumerable(Of DataRow)
                Try
                    ' Rows with no client ID always pass the client check, and a Nothing key skips
                    ' its own filter; SaleInCapitalGain_IsNo filters only when True, e.g. True
                    ' keeps rows whose column is True, while False keeps all rows.
                    linqFiltered = (From row As DataRow In MasterData
                                    Where
                                        (If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, validClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)) AndAlso
                                        (If(linqCacheItem.TaxPFICID IsNot Nothing, linqCacheItem.TaxPFICID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXPFICID) = linqCacheItem.TaxPFICID, True)) AndAlso
                                        (If(linqCacheItem.TaxReturnID IsNot Nothing, linqCacheItem.TaxReturnID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXRETURNID) = linqCacheItem.TaxReturnID, True)) AndAlso
                                        If(linqCacheItem.SaleInCapitalGain_IsNo,
                                            linqCacheItem.SaleInCapitalGain_IsNo AndAlso row.Field(Of Boolean)(Fields.SALEINCAPITALGAIN_ISNO),
                                            True
                                        )
                                    Select row
                )
                    ' Forces the query to run inside the Try, so any error in it is wrapped with
                    ' the silo name.
                    linqFiltered = linqFiltered.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxPFIC_SimpleList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no rows match, the result
                ' is an empty table with the same columns.
                If linqFiltered IsNot Nothing AndAlso linqFiltered.Count > 0 Then
                    linqCacheItem.MasterData = linqFiltered.CopyToDataTable
                Else
                    linqCacheItem.MasterData = MasterData.Clone
                End If
            Else
                linqCacheItem.MasterData = MasterData.Copy
            End If

            Return linqCacheItem
    End Function

End Class

End Namespace
