Option Strict Off

Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_BFR

''' <summary>
''' Cache entry for one tax return's TaxReturn_BFR data, identified by TaxReturnID; ApplyLinq
''' produces a per-user filtered copy of it.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID As Int32?

    ''' <summary>
    ''' A new list and parameter are built on every read, so callers can change the result without
    ''' touching this item.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parms As New List(Of SqlParameter)
            parms.AddRange(SQLParameters)
            Return parms
        End Get
    End Property
#End Region

#Region "Public Methods"
    'Add any other typed up properties not returned by the SelectByPrimaryKey but are needed in the cache
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' TaxReturnID may be Nothing; it is passed to the parameter as given.
    ''' </summary>
    Public Sub New(ByVal TaxReturnID As Int32?)
        MyBase.New()

        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(ByVal WebUID As Int32?) As CacheItem
        'NB. RowSecurity is also applied in the ClientWeb.Cache.LoadTaxReturn_BFR
        '-----------------------------------------------------------------------------------------

        '1. Get a copy of the original (this is to be the return object)
        Dim cache As CacheItem = New CacheItem(Me.TaxReturnID) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

        '2. Get the cache rows/items we need
        Dim filterResults As IEnumerable(Of DataRow)
        ' Stays empty when there is no WebUID; it is read only in the filtered branch below.
        Dim clients As New List(Of Int32?)

        'ROW SECURITY
        If WebUID.HasValue Then
            '1. get the list of clients for the WebUID
            clients = GeneralHelpers.DistinctValues(Of Int32?)(RENNONOR.DataLayer.RowSecurity.Get(, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        '2. filter the cache list to just those for the clients
        If WebUID.HasValue Then
            Try
                ' Rows with a null CLIENTID are kept for every user. The query is deferred, so it
                ' runs at the Count and CopyToDataTable calls below.
                filterResults = From row In Me.MasterData
                                Where If(WebUID.HasValue AndAlso row.Field(Of Int32?)(Fields.CLIENTID).HasValue,
                                         clients.Contains(row.Field(Of Int32?)(Fields.CLIENTID)),
                                         True)
                                Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_BFR", ex)
            End Try

            'create a new CacheItem with the reult set
            If filterResults IsNot Nothing AndAlso filterResults.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, which is why Count is checked
                ' first.
                cache.MasterData = filterResults.CopyToDataTable
            Else
                ' Clone copies the schema without rows, so callers get the same columns with no
                ' data.
                cache.MasterData = Me.MasterData.Clone     'return an empty object
            End If
        Else
            'No additional linq requirements, so just copy ALL rows 
            cache.MasterData = Me.MasterData.Copy
        End If

        Return cache
    End Function
#End Region

End Class
End Namespace
