Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ReviewStatus
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "CACHE ITEM"

    ' CACHE ITEM RECORD CONTAINS ACTIONABLE KEY COMBINATIONS USED IN OUR DAL METHODS TO  
    ' IMPROVE INDIVIDUAL MASTER DATA SET CACHE ITEM LOOKUPS USING LINQ

#Region "CACHE KEY PARAMETER CODE"

    Public Property ReviewStatusID As Int32?
    ''' <summary>
    ''' Not nullable, unlike ReviewStatusID: False stands for no pass filter, True for passes only.
    ''' </summary>
    Public Property IsPass As Boolean
#End Region

#Region "PARAMETER ARRAYS"
    ''' <summary>
    ''' SQL Query Collections for API accessor
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Both parameters are always sent, and their names must match the proc's parameters.
            Return New List(Of SqlParameter) From {TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ReviewStatusID", SqlDbType.Int, ParameterDirection.Input, ReviewStatusID),
                                                   TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsPass", SqlDbType.Bit, ParameterDirection.Input, IsPass)}

        End Get

    End Property

    ''' <summary>
    ''' SQL Query Collections for Linq Results
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim result As New List(Of SqlParameter)
            ' Always holds both key parameters, so ApplyLinq always takes the filtering branch.
            result.AddRange(SQLParameters)

            Return result
        End Get

    End Property


#End Region

#End Region

#Region "CONSTRUCTORS"

    Public Sub New()
    End Sub

    Public Sub New(ReviewStatusID As Int32?, IsPass As Boolean)
        Me.ReviewStatusID = ReviewStatusID
        Me.IsPass = IsPass
    End Sub

#End Region

#Region "METHODS"

    ''' <summary>
    ''' Applys linq filtering to the resultData from the cacheItem.
    ''' </summary>
    ''' <param name="IsPass"></param>
    ''' <returns></returns>
    Public Function ApplyLinq(IsPass As Boolean) As CacheItem
        ' APPLY LINQ PARAM FILTERING TO MASTER DATA AND RETURN NEW CACHEITEM
        Dim MasterDataSubSet As IEnumerable(Of DataRow)

        Dim result = New CacheItem(ReviewStatusID, Me.IsPass) With {.CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}
        ' The caller's flag replaces the cached one, so a full set filtered for passes reports
        ' IsPass True.
        result.IsPass = IsPass

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

            Try
                ' With IsPass False every row is kept; otherwise only rows whose ISPASS column is
                ' True.
                MasterDataSubSet = (From row In MasterData Where (Not result.IsPass) OrElse (result.IsPass AndAlso row.Field(Of Boolean)(Fields.ISPASS)) Select row)
                MasterDataSubSet = MasterDataSubSet.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ReviewStatus", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no match yields an empty clone with
            ' the same columns.
            If Not MasterDataSubSet Is Nothing AndAlso MasterDataSubSet.Count > 0 Then
                result.MasterData = MasterDataSubSet.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If

        Return result
    End Function


#End Region

End Class
End Namespace
