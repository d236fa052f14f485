' Holds one cached set of non-US vehicle rows, keyed by tax return and self-employment ID, and
' produces filtered copies of it. Both keys go to the stored procedure through SQLParameters.
' ApplyLinq can then narrow an existing item further by TaxSelfEmploymentID without touching the
' cached table.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Fields"

#End Region

#Region "Properties"

    Public Property TaxReturnID As Integer?
    Public Property TaxSelfEmploymentID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
        ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)
       }
        End Get
    End Property
#End Region

#Region "LinqParameters"

    ''' <summary>
    ''' This is only a copy of the two SQL parameters, so it always has two entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim param As New List(Of SqlParameter)

            param.AddRange(SQLParameters)

            Return param
        End Get
    End Property
#End Region

#Region "New()"

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?)
        Me.TaxReturnID = TaxReturnID
        Me.TaxSelfEmploymentID = TaxSelfEmploymentID
    End Sub

#End Region

#Region "ApplyLinq"

    ''' <summary>
    ''' The result starts with this item's ID, and the argument then replaces it, so the result
    ''' records the filter applied rather than the key fetched. Example: an item fetched with ID
    ''' Nothing and filtered with 7 keeps only rows whose TAXSELFEMPLOYMENTID is 7 and reports 7,
    ''' while a Nothing argument copies every row.
    ''' </summary>
    Public Shadows Function ApplyLinq(TaxSelfEmploymentID As Integer?) As CacheItem
        Dim cacheItemResults As New CacheItem(TaxReturnID, Me.TaxSelfEmploymentID)

        ' public properties
        cacheItemResults.TaxSelfEmploymentID = TaxSelfEmploymentID
        cacheItemResults.CacheItemID = CacheItemID
        cacheItemResults.CacheExpiryMins = CacheExpiryMins
        cacheItemResults.ExpiryDateTime = ExpiryDateTime
        cacheItemResults.ProcName = ProcName
        cacheItemResults.RootName = RootName
        cacheItemResults.RootDisplayName = RootDisplayName
        cacheItemResults.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            ' standard filtering that is applied in all generated API calls
            Dim selectedRows As IEnumerable(Of System.Data.DataRow)
            Try
                ' The query is deferred: it runs when Count and CopyToDataTable below enumerate
                ' it, and each of them enumerates it again.
                selectedRows = From row In MasterData
                                Where ((cacheItemResults.TaxSelfEmploymentID Is Nothing) OrElse
                                ((cacheItemResults.TaxSelfEmploymentID IsNot Nothing) AndAlso (row.Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTID) = cacheItemResults.TaxSelfEmploymentID)))
                         Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxSelfEmploymentVehicle_NonUSList", ex)
            End Try

            If selectedRows IsNot Nothing AndAlso selectedRows.Count > 0 Then
                cacheItemResults.MasterData = selectedRows.CopyToDataTable
            Else
                ' When no rows match, the result is an empty table with the same columns, since
                ' CopyToDataTable throws on an empty sequence.
                cacheItemResults.MasterData = MasterData.Clone
            End If
        Else
            cacheItemResults.MasterData = MasterData.Copy
        End If
        Return cacheItemResults
    End Function

#End Region

End Class
End Namespace
