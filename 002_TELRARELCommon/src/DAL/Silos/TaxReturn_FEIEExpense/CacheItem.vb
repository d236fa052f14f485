' Holds one cached result set of TaxReturn_FEIEExpense rows for a TaxReturnID and builds its
' stored-procedure parameter from that ID. ApplyLinq produces a separate entry for each caller. It
' copies the cache metadata and, for a web user, keeps only rows whose CLIENTID is empty or among
' the client IDs that row security grants that user.
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_FEIEExpense
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region "Properties"

    Public Property TaxReturnID As Int32?

    ''' <summary>
    ''' Rebuilt on each read, so every caller gets fresh SqlParameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID) _
            }
        End Get
    End Property

    ''' <summary>
    ''' Same parameter as SQLParameters, returned in a new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(TaxReturnID As Int32?)
        Me.TaxReturnID = TaxReturnID
    End Sub


#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds a new entry with this entry's metadata and its own copy of the rows, so the caller
    ''' can change it without touching this cached MasterData; properties not set here keep their
    ''' defaults.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Int32?) As CacheItem
        Dim result As New CacheItem(TaxReturnID)
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        Dim lWebUID = WebUID
        Dim lClientIDs As New List(Of Int32?)
        ' With permitted client IDs {3, 7}, rows whose CLIENTID is 3 or null are kept and a row
        ' with 5 is dropped.
        If lWebUID.HasValue Then lClientIDs = Helpers.GeneralHelpers.DistinctValues(Of Int32?)(Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, lWebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)

        If lWebUID.HasValue Then
            Dim filteredRows As IEnumerable(Of DataRow)
            Try
                filteredRows = From row In MasterData
                               Where If(Not lWebUID.HasValue OrElse _
                            (Not row.Field(Of Int32?)(Fields.CLIENTID).HasValue) OrElse _
                            (lClientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID))), _
                            True, False) _
                               Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_FEIEExpense", ex)
            End Try
            ' CopyToDataTable cannot build a table from an empty sequence, so when no row
            ' survives, Clone gives an empty table with the same columns.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then result.MasterData = filteredRows.CopyToDataTable _
           Else result.MasterData = MasterData.Clone
        Else
            ' Without a WebUID every row is returned as a full copy.
            result.MasterData = MasterData.Copy()
        End If
        Return result
    End Function

#End Region

End Class
End Namespace
