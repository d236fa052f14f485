' Holds a cached Affiliation result set and produces filtered copies of it. SQLParameters turns
' the IsActive flag into a single stored-procedure parameter, and ApplyLinq builds a new item that
' carries the cached metadata and a table filtered in memory by IsActive, leaving the cached
' MasterData untouched.
Namespace DAL.Silos.Affiliation
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property IsActive As Boolean

    ''' <summary>
    ''' Built fresh on every read from the current IsActive value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
                    }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean)
        Me.IsActive = IsActive
    End Sub

    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
        Dim useCase As New CacheItem(Me.IsActive)

        useCase.IsActive = IsActive
        useCase.CacheItemID = CacheItemID
        useCase.CacheExpiryMins = CacheExpiryMins
        useCase.ExpiryDateTime = ExpiryDateTime
        useCase.ProcName = ProcName
        useCase.RootName = RootName
        useCase.RootDisplayName = RootDisplayName
        useCase.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow)
            Try
                ' True keeps only rows whose ISACTIVE is True, and False keeps every row. For
                ' example, 3 rows with 2 active give 2 rows for True and 3 for False.
                results = (From row In MasterData Where
                          (Not useCase.IsActive OrElse useCase.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                          Select row
                          )
                ' Running the query here keeps it inside the Try, so an error reading ISACTIVE
                ' comes out wrapped.
                results = results.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Affiliation", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches the code falls
            ' back to Clone, an empty table with the same columns.
            If Not results Is Nothing AndAlso results.Count > 0 Then
                useCase.MasterData = results.CopyToDataTable
            Else
                useCase.MasterData = MasterData.Clone
            End If
        Else
            useCase.MasterData = MasterData.Copy
        End If


        Return useCase
    End Function
End Class
End Namespace
