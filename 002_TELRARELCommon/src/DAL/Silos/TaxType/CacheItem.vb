' Describes one TaxType request and its loaded result. It holds the optional TaxTypeID filter and
' the single stored procedure parameter built from it. ApplyLinq derives a new item whose
' MasterData holds only the rows for a requested TaxTypeID and leaves this item's table, possibly
' a cached one, untouched.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxType
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Optional main filter.  Otherwise all rows
    ''' </summary>
    Public Property TaxTypeID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, with TaxTypeID as the only input parameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("TaxTypeID", SqlDbType.Int, ParameterDirection.Input, TaxTypeID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim LinqParms As New List(Of SqlParameter)
            LinqParms.AddRange(SQLParameters)
            Return LinqParms
        End Get
    End Property

    Sub New()
    End Sub

    Sub New(ByVal TaxTypeID As Integer?)
        Me.TaxTypeID = TaxTypeID
    End Sub

    Public Function ApplyLinq(
        ByVal TaxTypeID As Integer?
    ) As CacheItem
        ' The constructor value is overwritten just below, so the result carries the requested
        ' TaxTypeID rather than the cached one.
        Dim task As New CacheItem(Me.TaxTypeID)
        With task
            .TaxTypeID = TaxTypeID
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            .ExpiryDateTime = ExpiryDateTime
            .ProcName = ProcName
            .RootName = RootName
            .RootDisplayName = RootDisplayName
            .IsMaxRows = IsMaxRows
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim MatchingRows As IEnumerable(Of DataRow)
                Try
                    ' No ID keeps every row; otherwise only rows whose TAXTYPEID equals it are
                    ' kept, so cached IDs 1, 2 and 3 filtered by 2 leave one row.
                    MatchingRows =
                        (From row In MasterData
                        Where Not task.TaxTypeID.HasValue OrElse (task.TaxTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXTYPEID) = task.TaxTypeID)
                        Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxType", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' is an empty Clone with the same columns.
                If MatchingRows IsNot Nothing AndAlso MatchingRows.Count > 0 Then
                    .MasterData = MatchingRows.CopyToDataTable
                Else
                    .MasterData = MasterData.Clone
                End If
            Else
                .MasterData = MasterData.Copy
            End If
        End With
        Return task

    End Function

End Class
End Namespace
