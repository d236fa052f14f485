' Holds one cached TemplateFile result set with the optional ID it was queried by, and builds the
' matching stored-procedure parameter. Through ApplyLinq it makes a new item narrowed in memory to
' a requested ID. API.Get caches instances of this type and, on success, returns ApplyLinq output.
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient


Namespace DAL.Silos.TemplateFile
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TemplateFileID As Integer?

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' A Nothing TemplateFileID is passed to the helper as it is, and API.Get treats
                ' such an unfiltered fetch as holding every row.
                Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TemplateFileID", SqlDbType.Int, ParameterDirection.Input, TemplateFileID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim outList As New List(Of SqlParameter)
                outList.AddRange(SQLParameters)
                Return outList
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal TemplateFileID As Integer?)
            Me.TemplateFileID = TemplateFileID

        End Sub

        ''' <summary>
        ''' Example: a cached item fetched with no ID and asked for ID 12 yields a new item with
        ''' TemplateFileID 12 and only the rows whose TEMPLATEFILEID is 12. Asking with Nothing
        ''' keeps every row.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal TemplateFileID As Integer?) As CacheItem
            Dim outCacheItem As New CacheItem(Me.TemplateFileID)
            outCacheItem.TemplateFileID = TemplateFileID

            outCacheItem.CacheItemID = Me.CacheItemID
            outCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            outCacheItem.ExpiryDateTime = Me.ExpiryDateTime

            outCacheItem.ProcName = Me.ProcName
            outCacheItem.RootName = Me.RootName
            outCacheItem.RootDisplayName = Me.RootDisplayName
            outCacheItem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    filteredRows = Me.MasterData.AsEnumerable.
                        Where(Function(row As DataRow) (outCacheItem.TemplateFileID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEMPLATEFILEID) = outCacheItem.TemplateFileID)).
                        Select(Function(row) row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TemplateFile", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so no match gives an empty clone
                ' that keeps the columns.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    outCacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    outCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                outCacheItem.MasterData = Me.MasterData.Copy
            End If
            Return outCacheItem
        End Function

    End Class

End Namespace
