' Holds the TaxReturn_Start cache entry, which is keyed by a nullable tax return ID, and builds
' the SQL parameter list for that key. It also produces per-user filtered copies of the cached
' table. ApplyLinq expects MasterData to be loaded already; it copies the entry's settings, then
' keeps only rows for clients that the row-security lookup returns for the given web user.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_Start

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Private _TaxReturnID As Integer?
    Public Property TaxReturnID() As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            _TaxReturnID = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a new list on each read, holding one Int input parameter that carries TaxReturnID,
    ''' which stays Nothing if the parameterless constructor was used.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim _SqlParameters As New List(Of SqlParameter) From { _
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID) _
                          }
            Return _SqlParameters
        End Get
    End Property

    ''' <summary>
    ''' Returns its own list containing the same parameters as SQLParameters, so a caller can add to
    ''' it without affecting other callers.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim _LinqParameters As New List(Of SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property


    Public Sub New()
    End Sub
    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Returns a new CacheItem and leaves this one untouched, so the shared MasterData is never
    ''' narrowed for other users.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID? As Integer) As CacheItem
        Dim _CopyCacheItem = New CacheItem(Me.TaxReturnID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }

        ''Get any lookup data into here
        Dim _ClientIDs As List(Of Integer?) = New List(Of Integer?)

        ' The client lookup runs only for a known user; with no WebUID the list stays empty and is
        ' never read.
        If WebUID.HasValue Then
            _ClientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim _linqresult As IEnumerable(Of DataRow)

            Try
                ' A row is kept when its CLIENTID is null or appears in the user's client list;
                ' with allowed IDs {3, 7}, rows with CLIENTID 3, 7 or null stay and a row with 5
                ' is dropped.
                _linqresult = From row In Me.MasterData
                             Where
       (WebUID Is Nothing OrElse row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.CLIENTID) Is Nothing OrElse _ClientIDs.Contains(row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Start.Fields.CLIENTID)))
                             Select row

            Catch ex As Exception
                Throw New Exception($"Linq filtering exception for TaxReturn_Start", ex)
            End Try

            ' CopyToDataTable cannot build a table from an empty sequence, so when nothing
            ' matches, Clone gives the same columns with no rows.
            If _linqresult IsNot Nothing AndAlso _linqresult.Count > 0 Then
                _CopyCacheItem.MasterData = _linqresult.CopyToDataTable
            Else
                _CopyCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' With no user there is no filtering, and Copy duplicates the schema and every row.
            _CopyCacheItem.MasterData = Me.MasterData.Copy
        End If

        Return _CopyCacheItem
    End Function


End Class
End Namespace
