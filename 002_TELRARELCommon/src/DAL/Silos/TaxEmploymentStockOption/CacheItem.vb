' Holds one cached result set for the stock-option data, keyed by TaxEmploymentStockOptionID, and
' builds the single stored-procedure parameter from that key. ApplyLinq makes a new item that
' carries this item's cache metadata and gets its own MasterData. When a user ID is given, it
' looks up that user's permitted client IDs and keeps only rows whose CLIENTID is null or in that
' set. With no user ID it returns a full copy. MasterData must already be loaded before ApplyLinq
' runs, because the query and the copies read it directly.
Imports System.Collections.Generic
Imports System.Data
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxEmploymentStockOption
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxEmploymentStockOptionID As Integer?

    ''' <summary>
    ''' A new list is built on every read, so each caller gets parameter objects that no other
    ''' command already owns.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                CreateParameter("TaxEmploymentStockOptionID", SqlDbType.Int, ParameterDirection.Input, TaxEmploymentStockOptionID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Currently holds the same single parameter as SQLParameters, but in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)

            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(TaxEmploymentStockOptionID As Integer?)
        MyBase.New

        Me.TaxEmploymentStockOptionID = TaxEmploymentStockOptionID
    End Sub
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim CheckClientID As Integer?
        CheckClientID = WebUID

        ' The cache metadata is copied over, but MasterData is not; each branch below assigns it.
        Dim Result = New CacheItem(Me.TaxEmploymentStockOptionID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim securedClientIDs As New List(Of Integer?)

        If CheckClientID IsNot Nothing Then
            ' The distinct CLIENTID values from the row-security data for this user form the
            ' allow-list used below.
            securedClientIDs = DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, CheckClientID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If

        If CheckClientID IsNot Nothing Then

            Dim results As IEnumerable(Of DataRow)

            Try
                ' A row passes if its CLIENTID is null or is in the allow-list. For example, with
                ' allowed clients {5, 7}, rows with CLIENTID 5, 9 and null keep 5 and null.
                results =
                From row In MasterData
                Where (CheckClientID Is Nothing OrElse If(row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, securedClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))))
                Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxEmploymentStockOption", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing passes, Clone gives an
            ' empty table with the same columns instead.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                Result.MasterData = results.CopyToDataTable
            Else
                Result.MasterData = MasterData.Clone

            End If
        Else
            ' Copy gives the caller an independent table, so changes to the result do not alter
            ' this item's MasterData.
            Result.MasterData = MasterData.Copy
        End If

        Return Result
    End Function
End Class
End Namespace
