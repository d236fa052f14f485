' Holds the stored-procedure input for a cached TaxSelfEmploymentVehicle query and produces
' per-user views of its data. SQLParameters turns the single vehicle ID into SqlParameter objects,
' and LinqParameters repeats them in a new list. ApplyLinq copies the cache metadata into a fresh
' item and narrows MasterData to the rows whose CLIENTID the given web user may see. The source
' item's table is left as it was.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentVehicle
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Stored Procedure Inputs"

        Public Property TaxSelfEmploymentVehicleID As Integer?

#End Region

#Region "SQL Parameters"

        ''' <summary>
        ''' Builds a new list and parameter on every read, so each caller gets its own SqlParameter
        ''' objects.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter(NameOf(TaxSelfEmploymentVehicleID), SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentVehicleID)
                }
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

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal TaxSelfEmploymentVehicleID As Integer?)
            Me.New()
            Me.TaxSelfEmploymentVehicleID = TaxSelfEmploymentVehicleID
        End Sub

        ''' <summary>
        ''' Example: if row security for the user yields client IDs 3 and 7, rows with CLIENTID 3, 5
        ''' and null keep 3 and null, because rows with no client are not filtered out.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
            Dim LinqCacheItem As CacheItem = New CacheItem(Me.TaxSelfEmploymentVehicleID) With {
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            ' add additional filters
            Dim linqClientValues As List(Of Integer?) = New List(Of Integer?)
            If WebUID.HasValue Then
                linqClientValues = GeneralHelpers.DistinctValues(RENNONOR.DataLayer.RowSecurity.Get(WebUID:=WebUID).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then

                Dim LinqRows As IEnumerable(Of DataRow)

                Try
                    LinqRows = (
                        From row In Me.MasterData
                        Where If(WebUID.HasValue AndAlso Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, linqClientValues.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                        Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxSelfEmploymentVehicle", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing passes the filter
                ' an empty table with the same columns is used instead.
                If Not LinqRows Is Nothing AndAlso LinqRows.Count > 0 Then
                    LinqCacheItem.MasterData = LinqRows.CopyToDataTable()
                Else
                    LinqCacheItem.MasterData = Me.MasterData.Clone
                End If

            Else
                ' Without a web user every row is returned, as a separate copy, so changes to the
                ' result do not reach the cached table.
                LinqCacheItem.MasterData = Me.MasterData.Copy
            End If

            Return LinqCacheItem
        End Function

    End Class
End Namespace
