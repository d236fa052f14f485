Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports System.Data
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq.Enumerable
Imports Fields = TELRAREL.Common.DAL.Silos.TaxReturn_TermsConsent.Fields


Namespace DAL.Silos.TaxReturn_TermsConsent
''' <summary>
''' Cache entry for terms-consent data. It adds TaxReturnID as the only stored-procedure parameter,
''' and ApplyLinq produces per-user filtered copies of the cached table.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem
    ''' <summary>
    ''' Nullable, so a cache item can be built without a tax return ID; the value is passed into the
    ''' parameter as it stands.
    ''' </summary>
    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' A new list is built on every read, so a caller that changes the returned list does not
    ''' affect other callers or later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
                               {
                                   ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                               }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, copied into a separate list that callers may
    ''' extend without touching the original.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parList = New List(Of SqlParameter)
            parList.AddRange(SQLParameters)
            Return parList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Returns a new CacheItem with this item's metadata and its own copy of MasterData. Rows are
    ''' filtered by the client IDs the user may see. This instance's MasterData is left unchanged.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim __CLIENTIDList As List(Of Integer?)
        Dim CacheItem As New CacheItem(Me.TaxReturnID) With
            {
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

        __CLIENTIDList = New List(Of Integer?)
        If WebUID.HasValue Then
            ' Distinct CLIENTID values from the user's row-security data; only rows whose CLIENTID
            ' is in this list are kept below.
            __CLIENTIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim __FilteredData As IEnumerable(Of DataRow)

            Try
                __FilteredData =
                    (From row As DataRow In MasterData
                     Where
                         ' A row with a null CLIENTID is always kept; otherwise it must be in the
                         ' allowed list. With allowed {3, 7}, rows with CLIENTID 3, 5 and null
                         ' keep 3 and null.
                         If(WebUID.HasValue,
                            If(Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, __CLIENTIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True),
                            True)
                     Select
                         row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_TermsConsent", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result falls back to Clone,
            ' which gives the same columns with no rows.
            If Not __FilteredData Is Nothing AndAlso __FilteredData.Count > 0 Then
                CacheItem.MasterData = __FilteredData.CopyToDataTable
            Else
                CacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' With no WebUID there is no filtering, and the caller gets a full copy of every row.
            CacheItem.MasterData = Me.MasterData.Copy
        End If

        Return CacheItem
    End Function

End Class
End Namespace
