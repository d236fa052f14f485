' Carries one cached simple-list result keyed by TaxReturnID, supplies its procedure parameters
' and produces per-caller copies of its data. ApplyLinq clones the metadata and then either copies
' all rows or keeps only rows whose client is allowed for the WebUID, so callers never share the
' cached table.
Imports System.CodeDom
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentVehicle_USSimpleList
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Properties "
    '+/- fields
    Public Property TaxReturnID As Integer?
#End Region

#Region " Constructors "
    Public Sub New()
    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub
#End Region

#Region " SQL parameter collection helper "
    ''' <summary>
    ''' Builds new parameter objects on each read, passing TaxReturnID as an Int input that may be
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)}
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, in its own list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim newList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            newList.AddRange(SQLParameters)
            Return newList
        End Get
    End Property
#End Region

#Region " Methods "
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

        ' Create clone
        Dim clonedCacheItem As New CacheItem(TaxReturnID)
        ' Parameters, QueryTimeout and MaxRows are not carried over to the clone.
        clonedCacheItem.CacheItemID = CacheItemID
        clonedCacheItem.CacheExpiryMins = CacheExpiryMins
        clonedCacheItem.ExpiryDateTime = ExpiryDateTime
        clonedCacheItem.ProcName = ProcName
        clonedCacheItem.RootName = RootName
        clonedCacheItem.RootDisplayName = RootDisplayName
        clonedCacheItem.IsMaxRows = IsMaxRows

        Dim listOfClientIDs As New List(Of Integer?)
        ' Allowed client IDs come from row security for this WebUID; without one, the list stays
        ' empty and is unused.
        If WebUID.HasValue Then listOfClientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        ' Return masterdata clone filtered on WebUID row-security 
        ' and NOT applying any Linq $filter clauses  - save these for the GetXXX(SomeParam, $filter)
        ' (*** ensures that the specific Get() overload doesn't retrieve another already cached, different result set entity ***)
        If WebUID.HasValue Then
            Dim WebUIDResult As IEnumerable(Of DataRow)
            Try
                ' A row is kept when its CLIENTID is Nothing or in the allowed list; with allowed
                ' IDs 3 and 7, rows with CLIENTID 3, 5 and Nothing keep 3 and Nothing.
                WebUIDResult = (From row In MasterData.AsEnumerable
                Where If(WebUID.HasValue, (If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, listOfClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)), True)
                Select row)
            Catch exLinqfiltering As Exception
                ' gracefully handle any issues with row-level security filtering
                Throw New Exception("Linq filtering exception for TaxSelfEmploymentVehicle_USSimpleList", exLinqfiltering)
            End Try
            If WebUIDResult IsNot Nothing AndAlso WebUIDResult.Count > 0 Then
                clonedCacheItem.MasterData = (WebUIDResult.CopyToDataTable())
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty table with the same
                ' schema is returned instead.
                clonedCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' A full copy, so callers can change the data without altering the cached item.
            clonedCacheItem.MasterData = MasterData.Copy
        End If

        Return clonedCacheItem
    End Function
#End Region
End Class
End Namespace
