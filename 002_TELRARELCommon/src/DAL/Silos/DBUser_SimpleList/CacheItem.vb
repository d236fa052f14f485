' Holds the filter values for a cached DB user list and builds filtered copies of the cached table
' from them. The three filter properties feed both the stored-procedure parameters and ApplyLinq.
' ApplyLinq copies this item's cache metadata onto a new item and filters MasterData in memory by
' the column names in Fields. The new item gets its own table, and this item's MasterData is left
' as it was.
Imports System.Linq

Namespace DAL.Silos.DBUser_SimpleList
    Public Class CacheItem
        Inherits Framework.CacheItem
		Public Property DBUserID As Integer?
		Public Property LocationID As Integer?
		Public Property IsActive As Boolean

	   ''' <summary>
	   ''' Built fresh on each read, so it always reflects the current filter values.
	   ''' </summary>
	   Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		   Get
			   Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
				   Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, Me.DBUserID),
				   Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
				   Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive)
			   }
		   End Get
	   End Property

	   Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		   Get
			   Dim n As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			   n.AddRange(SQLParameters)
			   Return n
		   End Get
	   End Property

        Public Sub New()
        End Sub

        Public Sub New(DBUserID As Integer?, LocationID As Integer?, IsActive As Boolean)
         	Me.DBUserID = DBUserID
			Me.LocationID = LocationID
			Me.IsActive = IsActive
        End Sub

		Public Function ApplyLinq(DBUserID As Integer?, LocationID As Integer?, IsActive As Boolean) As CacheItem
			' The constructor values are overwritten straight away by the method's arguments; only
			' the cache metadata below comes from this item.
			Dim n As New CacheItem(Me.DBUserID, Me.LocationID, Me.IsActive)
			n.DBUserID = DBUserID
			n.LocationID = LocationID
			n.IsActive = IsActive
			n.CacheItemID = Me.CacheItemID
			n.CacheExpiryMins = Me.CacheExpiryMins
			n.ExpiryDateTime = Me.ExpiryDateTime
			n.ProcName = Me.ProcName
			n.RootName = Me.RootName
			n.RootDisplayName = Me.RootDisplayName
			n.IsMaxRows = Me.IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim f As IEnumerable(Of DataRow)
				Try
					' A Nothing ID matches every row. Comparing the Boolean IsActive to Nothing is
					' True when it is False, so IsActive True keeps only rows where ISACTIVE is
					' True, and False keeps every row.
					f = From row In MasterData
						Where(If(n.DBUserID Is Nothing, True, If(n.DBUserID Is Nothing, False, row.Field(Of Integer?)(Fields.DBUSERID) = n.DBUserID)) _
							And If(n.LocationID Is Nothing, True, If(n.LocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LOCATIONID) = n.LocationID)) _
							And If(n.IsActive = Nothing OrElse n.IsActive = Nothing, True, row.Field(Of Boolean)(Fields.ISACTIVE) = n.IsActive) _
						)
						Select row
					' Forces the query to run inside the Try, so column or cast errors surface as
					' the wrapped exception.
					f = f.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for DBUser_SimpleList", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so no matches yields Clone: same
				' schema, zero rows.
				If f IsNot Nothing AndAlso f.Count > 0 Then
					n.MasterData = f.CopyToDataTable
				Else
					n.MasterData = MasterData.Clone
				End If
			Else
				n.MasterData = MasterData.Copy
			End If
			Return n
		End Function
    End Class

    Public Module Fields
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public LOCATIONID As String = "LOCATIONID"
		Public ISACTIVE As String = "ISACTIVE"
    End Module
End Namespace
