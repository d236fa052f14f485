' Holds one cached set of vehicle rows for a tax return and produces filtered copies of it.
' TaxReturnID is the only value sent to the database, through SQLParameters. IsActive, IsNotActive
' and TaxSelfEmploymentID are applied afterwards, in memory, by ApplyLinq. ApplyLinq leaves the
' source item untouched and returns a new item with the same cache metadata and only the matching
' rows, so one fetched table can serve many filtered requests.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxSelfEmploymentVehicle_CodeGen
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Fields"

#End Region

#Region "Properties"

    ''' <summary>
    ''' This is the key the rows in MasterData were fetched for, and ApplyLinq copies it unchanged
    ''' into every item it returns.
    ''' </summary>
    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
       }
        End Get
    End Property
#End Region

#Region "LinqParameters"
    Public Property IsActive As Boolean

    Public Property IsNotActive As Boolean

    Public Property TaxSelfEmploymentID As Integer?

    ''' <summary>
    ''' It holds four parameters: the three in-memory filter values first, then TaxReturnID from
    ''' SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim param As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive),
                ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)
                }
            param.AddRange(SQLParameters)
            Return param
        End Get
    End Property
#End Region

#Region "New()"

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

#End Region

#Region "ApplyLinq"

    ''' <summary>
    ''' A False flag or a Nothing ID turns that condition off, and a True flag requires the matching
    ''' column to be True. Example: IsActive True, IsNotActive False and TaxSelfEmploymentID 5 keep
    ''' only rows whose ISACTIVE is True and whose TAXSELFEMPLOYMENTID equals 5.
    ''' </summary>
    Public Shadows Function ApplyLinq(IsActive As Boolean, IsNotActive As Boolean, TaxSelfEmploymentID As Integer?) As CacheItem
        Dim cacheItemResults As New CacheItem(TaxReturnID)

        ' public properties
        cacheItemResults.IsActive = IsActive
        cacheItemResults.IsNotActive = IsNotActive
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
                selectedRows = From row In MasterData
                                Where ((Not cacheItemResults.IsActive) OrElse
                                ((cacheItemResults.IsActive) AndAlso (row.Field(Of Boolean)(Fields.ISACTIVE)))) AndAlso
                                ((Not cacheItemResults.IsNotActive) OrElse
                                ((cacheItemResults.IsNotActive) AndAlso (row.Field(Of Boolean)(Fields.ISNOTACTIVE)))) AndAlso
                                ((cacheItemResults.TaxSelfEmploymentID Is Nothing) OrElse
                                ((cacheItemResults.TaxSelfEmploymentID IsNot Nothing) AndAlso (row.Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTID) = cacheItemResults.TaxSelfEmploymentID)))
                         Select row
                ' Running the query here, inside the Try, means a failure such as a DBNull
                ' ISACTIVE read as Boolean is wrapped in the exception below instead of surfacing
                ' later.
                selectedRows = selectedRows.ToList()

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxSelfEmploymentVehicle_CodeGen", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches the Else branch
            ' uses Clone, which gives the same columns with no rows.
            If selectedRows IsNot Nothing AndAlso selectedRows.Count > 0 Then
                cacheItemResults.MasterData = selectedRows.CopyToDataTable
            Else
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
