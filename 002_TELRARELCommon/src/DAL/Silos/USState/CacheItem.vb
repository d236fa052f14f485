' Holds one cache entry for US state data, with the two filter values that are sent to
' usp_GetUSState and then reused to filter cached rows in memory. SQLParameters builds parameters
' from the current property values. ApplyLinq produces a new item that carries this entry's
' metadata and a filtered copy of its MasterData.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.USState
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property USStateID As Integer?
    Public Property HasStateFiling As Boolean

    ''' <summary>
    ''' A new list with new SqlParameter objects is built on every read, because a parameter cannot
    ''' belong to two commands at once.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("USStateID", SqlDbType.Int, ParameterDirection.Input, USStateID),
                     ParameterHelper.CreateParameter("HasStateFiling", SqlDbType.Bit, ParameterDirection.Input, HasStateFiling)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim paramList As New List(Of SqlParameter)
            paramList.AddRange(SQLParameters)
            Return paramList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(USStateID? As Integer, HasStateFiling As Boolean)
        Me.USStateID = USStateID
        Me.HasStateFiling = HasStateFiling
    End Sub

    Public Function ApplyLinq(USStateID? As Integer, HasStateFiling As Boolean) As CacheItem

        ' The constructor values are overwritten straight away with the requested filters, which
        ' may differ from those the cached data was loaded with.
        Dim result As New CacheItem(Me.USStateID, Me.HasStateFiling)
        result.USStateID = USStateID
        result.HasStateFiling = HasStateFiling
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nothing state keeps every row, and HasStateFiling True keeps only rows whose
                ' flag is True. For example, (Nothing, False) returns all rows, while (5, True)
                ' keeps state 5 only if it has a filing.
                rows = From row In MasterData
                      Where (If(result.USStateID Is Nothing, True, row.Field(Of Integer?)(Fields.USSTATEID) = result.USStateID)) AndAlso (If(result.HasStateFiling, row.Field(Of Boolean)(Fields.HASSTATEFILING) = True, True))
                      Select row
                ' Forces the query to run inside the Try, so column or cast errors are wrapped
                ' here.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for USState", ex)
            End Try

            If (Not rows Is Nothing) AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a
                ' schema-only clone of the cached table.
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class
End Namespace
