' Holds one cached set of tax return file rows together with three optional keys, and turns those
' keys into stored-procedure parameters. ApplyLinq builds a new item that shares this item's cache
' identity, expiry, procedure and root names and max-rows flag. It then filters this item's
' MasterData by the keys it is given and, when a web user id is supplied, by the client ids that
' user's row security allows. Keys passed as Nothing do not filter, and the new item receives its
' own new table rather than this item's.
Imports System.Data
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnFile
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Properties"   
        Public Property TaxReturnFileID As Integer?
        Public Property TaxReturnID As Integer?
        Public Property FileSubTypeID As Integer?
#End Region

#Region "SQL Parameters"
        ''' <summary>
        ''' Each read builds a new list, so a command that takes these parameters does not share
        ''' them with another command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnFileID", SqlDbType.Int, ParameterDirection.Input, TaxReturnFileID),
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                    ParameterHelper.CreateParameter("FileSubTypeID", SqlDbType.Int, ParameterDirection.Input, FileSubTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Puts the same three parameters into a separate list, so a caller can change it without
        ''' touching SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim oParameterList As New List(Of SqlParameter)
                oParameterList.AddRange(SQLParameters)
                Return oParameterList
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        Public Sub New(TaxReturnFileID As Integer?, TaxReturnID As Integer?, FileSubTypeID As Integer?)
            Me.TaxReturnFileID = TaxReturnFileID
            Me.TaxReturnID = TaxReturnID
            Me.FileSubTypeID = FileSubTypeID
        End Sub
#End Region

#Region "ApplyLinq"
        Public Function ApplyLinq(TaxReturnFileID As Integer?, TaxReturnID As Integer?, FileSubTypeID As Integer?, WebUID As Integer?) As CacheItem
            Dim oCacheItem As New CacheItem(Me.TaxReturnFileID, Me.TaxReturnID, Me.FileSubTypeID)
            ' The arguments replace the copied keys, so passing Nothing clears a key instead of
            ' keeping this item's value.
            oCacheItem.TaxReturnFileID = TaxReturnFileID
            oCacheItem.TaxReturnID = TaxReturnID
            oCacheItem.FileSubTypeID = FileSubTypeID

            ' Copying the id, expiry and names keeps the filtered item tied to the same cache
            ' entry and its expiry time.
            oCacheItem.CacheItemID = Me.CacheItemID
            oCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            oCacheItem.ExpiryDateTime = Me.ExpiryDateTime

            oCacheItem.ProcName = Me.ProcName
            oCacheItem.RootName = Me.RootName
            oCacheItem.RootDisplayName = Me.RootDisplayName
            oCacheItem.IsMaxRows = Me.IsMaxRows
            ' Stays empty when no WebUID is given; otherwise it holds the distinct CLIENTID values
            ' from that user's row security rows.
            Dim oUserClientList As New List(Of Integer?)
            If WebUID.HasValue Then
                oUserClientList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
                Dim oEnumerableDataRows As IEnumerable(Of DataRow)
                Try
                    ' A row survives only if every active test passes. For example, with WebUID
                    ' set and TaxReturnID 7, a row with CLIENTID Nothing passes the client test,
                    ' but it is still dropped unless its TAXRETURNID is 7.
                    oEnumerableDataRows =
                        From row In MasterData
                        Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, oUserClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True) AndAlso
                            If(oCacheItem.TaxReturnFileID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXRETURNFILEID) = oCacheItem.TaxReturnFileID, True) AndAlso
                            If(oCacheItem.TaxReturnID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXRETURNID) = oCacheItem.TaxReturnID, True) AndAlso
                            If(oCacheItem.FileSubTypeID IsNot Nothing, row.Field(Of Integer?)(Fields.FILESUBTYPEID) = oCacheItem.FileSubTypeID, True) Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturnFile", ex)
                End Try
                Dim oMasterFilteredData = oEnumerableDataRows
                ' Count runs the deferred query, and the check matters because CopyToDataTable
                ' throws on an empty sequence.
                If oMasterFilteredData IsNot Nothing AndAlso oMasterFilteredData.Count > 0 Then
                    oCacheItem.MasterData = oMasterFilteredData.CopyToDataTable
                Else
                    ' Clone gives the same columns with no rows, so callers still get a usable
                    ' schema when nothing matches.
                    oCacheItem.MasterData = MasterData.Clone
                End If
            Else
                oCacheItem.MasterData = MasterData.Copy
            End If

            Return oCacheItem
        End Function
#End Region

    End Class
End Namespace
