' Holds one cached tax expense query result, keyed by a nullable TaxExpenseID that SQLParameters
' turns into the stored procedure's single input parameter. ApplyLinq builds the per-caller
' result. It copies this item's metadata into a new CacheItem and, when a WebUID is given, keeps
' only rows whose CLIENTID is null or is among the client IDs that row security grants that user.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers


Namespace DAL.Silos.TaxExpense
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Properties "

    Public Property TaxExpenseID As Integer?

    ''' <summary>
    ''' Built anew on each read, so each caller gets its own SqlParameter objects. A null
    ''' TaxExpenseID is handed to ParameterHelper as the value unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        Dim params As New List(Of SqlParameter)

        params.Add(ParameterHelper.CreateParameter("TaxExpenseID", SqlDbType.Int, ParameterDirection.Input, TaxExpenseID))

        Return params
    End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.AddRange(SQLParameters)

            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxExpenseID As Integer?)
        Me.TaxExpenseID = TaxExpenseID
    End Sub

#End Region

#Region " Linq "

    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        'create a copy of the item
        Dim _CacheItem As CacheItem = New CacheItem(Me.TaxExpenseID)
        _CacheItem.CacheItemID = Me.CacheItemID
        _CacheItem.CacheExpiryMins = Me.CacheExpiryMins
        _CacheItem.ExpiryDateTime = Me.ExpiryDateTime
        _CacheItem.ProcName = Me.ProcName
        _CacheItem.RootName = Me.RootName
        _CacheItem.RootDisplayName = Me.RootDisplayName
        _CacheItem.IsMaxRows = Me.IsMaxRows

        Dim ClientIDs As New List(Of Integer?)

        If WebUID.HasValue Then
            ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim rowFilter As IEnumerable(Of DataRow)

            Try
                rowFilter = From row In Me.MasterData
                    Where (Not WebUID.HasValue OrElse (row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))) _
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxExpense", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row survives, Clone gives an
            ' empty table with the same columns. Example: client IDs {5, 7} and rows with CLIENTID
            ' 5, 9 and null keep the 5 and null rows.
            If Not rowFilter Is Nothing AndAlso rowFilter.Count > 0 Then
                _CacheItem.MasterData = rowFilter.CopyToDataTable
            Else
                _CacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' With no WebUID nothing is filtered, and Copy returns every row in a new table.
            _CacheItem.MasterData = Me.MasterData.Copy
        End If

        Return _CacheItem
    End Function

#End Region

End Class
End Namespace
