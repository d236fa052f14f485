' Caches one alimony-received result set for a single TaxReturnID and builds a per-user view of
' it. The unfiltered rows stay in MasterData. ApplyLinq copies the cache metadata into a new item
' and gives it only the rows the user's row security allows, so ApplyLinq never hands the shared
' cached table itself to a caller.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_AlimonyReceived

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?
    
    ''' <summary>
    ''' Builds a fresh list on each read, so each command gets its own parameter objects; a null
    ''' TaxReturnID is passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property
    
    ''' <summary>
    ''' Holds the same parameters as SQLParameters, copied into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim RowSecurity_inClause As List(Of Integer?) = Nothing
        
        Dim CacheItemLinq As New CacheItem(TaxReturnID)
        With CacheItemLinq
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows
        End With
        
        ' The allowed client IDs are the distinct CLIENTID values from the user's row-security
        ' rows. Without a WebUID the list stays empty and no filtering is done.
        RowSecurity_inClause = New List(Of Integer?)
        If WebUID.HasValue Then
            RowSecurity_inClause = GeneralHelpers.DistinctValues(Of Integer?)(
                    RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data,
                    silos.RowSecurity.Fields.CLIENTID)
        End If
        If WebUID.HasValue Then
            Dim TaxReturn_AlimonyReceivedRowSecurity As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are kept. For example, allowed IDs {5, 7} keep rows
                ' whose CLIENTID is 7 or null and drop a row with 9.
                TaxReturn_AlimonyReceivedRowSecurity = (From TaxReturn_AlimonyReceived In Me.MasterData
                    Where (If(WebUID.HasValue AndAlso TaxReturn_AlimonyReceived.Field(Of Integer?)("CLIENTID").HasValue, RowSecurity_inClause.Contains(TaxReturn_AlimonyReceived.Field(Of Integer?)("CLIENTID")), True))
                    Select TaxReturn_AlimonyReceived
                )
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_AlimonyReceived", ex)
            End Try
            ' CopyToDataTable cannot build a table from zero rows, so an empty result becomes
            ' Clone: a table with the same columns and no rows.
            If TaxReturn_AlimonyReceivedRowSecurity IsNot Nothing AndAlso TaxReturn_AlimonyReceivedRowSecurity.Count > 0 Then
                 CacheItemLinq.MasterData = TaxReturn_AlimonyReceivedRowSecurity.CopyToDataTable()
            Else
                CacheItemLinq.MasterData = Me.MasterData.Clone()
            End If
            
        Else
            ' Without a WebUID the caller gets a full copy of every cached row.
            CacheItemLinq.MasterData = Me.MasterData.Copy()
        End If
        Return CacheItemLinq
    End Function
    
End Class
End Namespace
