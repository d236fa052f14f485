' Defines the SIPType cache item: its optional ID, the stored-procedure parameter built from it,
' and ApplyLinq, which copies a cached item's settings and filters its table down to the requested
' ID. The Fields module names the result columns that the filter reads.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.SIPType
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property SIPTypeID() As Nullable(Of Integer)

        ''' <summary>
        ''' Builds a new list on each read, passing SIPTypeID even when it has no value.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("SIPTypeID", SqlDbType.Int, ParameterDirection.Input, SIPTypeID)}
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

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(SIPTypeID As Nullable(Of Integer))
            Me.SIPTypeID = SIPTypeID
        End Sub

#Region " Auto-Generated - Apply Linq "
        ''' <summary>
        ''' Returns a new item, so the cached table is never handed to callers. The requested ID
        ''' replaces the cached one, because a cached item loaded without an ID may answer a
        ''' specific request.
        ''' </summary>
        Public Function ApplyLinq(SIPTypeID As Nullable(Of Integer)) As CacheItem
            Dim ret As New CacheItem(Me.SIPTypeID)
            ret.SIPTypeID = SIPTypeID
            ret.CacheItemID = Me.CacheItemID
            ret.CacheExpiryMins = Me.CacheExpiryMins
            ret.ExpiryDateTime = Me.ExpiryDateTime
            ret.ProcName = Me.ProcName
            ret.RootName = Me.RootName
            ret.RootDisplayName = Me.RootDisplayName
            ret.IsMaxRows = Me.IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    ' Without an ID every row passes. With ID 7 on a cached table of 12 types,
                    ' only the row whose SIPTYPEID is 7 is kept.
                    results = MasterData.AsEnumerable() _
                        .Where(Function(row) If(Not ret.SIPTypeID Is Nothing, row.Field(Of Nullable(Of Integer))(Fields.SIPTYPEID) = ret.SIPTypeID, True)) _
                        .Select(Function(row) row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for SIPType", ex)
                End Try

                If Not results Is Nothing AndAlso results.Count > 0 Then
                    ret.MasterData = results.CopyToDataTable()
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty match returns a
                    ' schema-only clone instead.
                    ret.MasterData = MasterData.Clone()
                End If

            Else
                ret.MasterData = MasterData.Copy()
            End If

            Return ret
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Column names in the procedure's result set, used by the filter.
    ''' </summary>
    Public Module Fields
        Public SIPTYPEID As String = "SIPTYPEID"
        Public SIPTYPENAME As String = "SIPTYPENAME"
        Public ISOTHER As String = "ISOTHER"
    End Module
End Namespace
