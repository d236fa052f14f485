' Holds the filter values for a cached tax-return list result set and turns them into stored
' procedure parameters. It can also produce a filtered copy of the cached rows in memory instead
' of querying again. ApplyLinq builds a new item that keeps this item's cache metadata but takes
' new active and tax year filters. When a WebUID is given, it first narrows rows to clients
' returned by the row security data. The result always gets its own DataTable, so the cached
' MasterData is not shared with the caller.
Imports Microsoft.Data

Namespace DAL.Silos.TaxYear_AddTaxReturnList

Public Class CacheItem

    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Public Properties "

    Public Property ClientID As Nullable(Of Integer)

    Public Property IsActive As Boolean

    Public Property TaxYear As Nullable(Of Integer)

#Region " Get Parameters "

    ''' <summary>
    ''' A new list and new parameter objects are built on each read, so callers can add the list to
    ''' a command without affecting later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
Helpers.ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear)
            }
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list, so here it always holds the same three
    ''' parameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#End Region

#Region " New "

    Public Sub New()

    End Sub

    Public Sub New(ByVal ClientID As Nullable(Of Integer),
                     ByVal IsActive As Boolean,
                     ByVal TaxYear As Nullable(Of Integer))

        Me.ClientID = ClientID
        Me.IsActive = IsActive
        Me.TaxYear = TaxYear
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' The IsActive and TaxYear arguments replace this item's values, while ClientID is carried
    ''' over but plays no part in the row filter below.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsActive As Boolean,
                              ByVal TaxYear As Nullable(Of Integer),
                              ByVal WebUID As Nullable(Of Integer)) As CacheItem

        Dim item As New CacheItem(Me.ClientID, Me.IsActive, Me.TaxYear)
        item.IsActive = IsActive
        item.TaxYear = TaxYear
        item.CacheItemID = Me.CacheItemID
        item.CacheExpiryMins = Me.CacheExpiryMins
        item.ExpiryDateTime = Me.ExpiryDateTime
        item.ProcName = Me.ProcName
        item.RootName = Me.RootName
        item.RootDisplayName = Me.RootDisplayName
        item.IsMaxRows = Me.IsMaxRows

        ' Stays empty without a WebUID; row security is looked up only when a WebUID is given.
        Dim ownedClientIDs_RowSecurity As List(Of Nullable(Of Integer)) = New List(Of Nullable(Of Integer))
        If WebUID.HasValue Then
            ownedClientIDs_RowSecurity = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue OrElse (Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0) Then
            Dim T0 As IEnumerable(Of DataRow)
            Try
                ' Item here is the new item, so the filter uses the argument values. With IsActive
                ' False every row passes the active test, and with True only rows whose ISACTIVE
                ' is true pass. With TaxYear Nothing every year passes, while TaxYear 5 keeps rows
                ' whose TAXYEAR equals 5. Rows with a null CLIENTID are kept even when ownership
                ' is checked.
                T0 = From row In Me.MasterData
                     Where
                     (Not WebUID.HasValue OrElse (
                              (row.Field(Of Nullable(Of Integer))(Fields.CLIENTID) Is Nothing OrElse ownedClientIDs_RowSecurity.Contains(row.Field(Of Nullable(Of Integer))(Fields.CLIENTID))
                     ))) AndAlso (
                    Not Item.IsActive OrElse
                    (Item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)
                    )) AndAlso
(If(Item.TaxYear Is Nothing,
                         True,
                         If(Item.TaxYear Is Nothing,
                            False,
                            ((row.Field(Of Nullable(Of Integer))(Fields.TAXYEAR) = Item.TaxYear))
))
)
                Select row
                ' Forces the query to run inside the Try, so errors raised while filtering are
                ' wrapped with the silo name.
                T0 = T0.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxYear_AddTaxReturnList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result falls back to Clone,
            ' which copies the schema without rows.
            If Not T0 Is Nothing AndAlso T0.Count > 0 Then
                item.MasterData = T0.CopyToDataTable
            Else
                item.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, so the new item never shares the cached table.
            item.MasterData = Me.MasterData.Copy
        End If

        Return item
    End Function

#End Region

End Class

End Namespace
