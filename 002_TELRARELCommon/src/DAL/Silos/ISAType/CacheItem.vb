' A cache entry for the ISAType lookup that holds the optional ISATypeID, builds the stored
' procedure parameters from it, and can produce a filtered copy of its cached table. ApplyLinq
' copies the entry's settings into a new item and filters MasterData to the requested ISATypeID,
' so callers get a separate table rather than the cached one.
Namespace DAL.Silos.ISAType

	Public Class CacheItem
		Inherits Framework.CacheItem

#Region "In Parameters"
		Public Property ISATypeID As Integer? = Nothing

		''' <summary>
		''' A new list is built on every read, so each command gets its own parameter objects; a
		''' null ISATypeID goes to CreateParameter as is.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
								DAL.Helpers.ParameterHelper.CreateParameter("ISATypeID", SqlDbType.Int, ParameterDirection.Input, ISATypeID)
							}
			End Get
		End Property
#End Region
#Region "Out Parameters"
		'** The sproc contained no output parameters
#End Region
#Region "Filter Parameters"
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result As New List(Of SqlClient.SqlParameter)
				' It holds exactly the one ISATypeID parameter, so the count check in ApplyLinq
				' always takes the filtering branch.
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property
#End Region

#Region "Methods"

		Sub New()

		End Sub

		Sub New(ISATypeID? As Integer)
			Me.ISATypeID = ISATypeID
		End Sub

		Public Function ApplyLinq(ISATypeID? As Integer) As CacheItem

			' The new item is created with the cached ID and then given the requested one, so the
			' filter below uses the caller's value.
			Dim result As New CacheItem(Me.ISATypeID)
			result.ISATypeID = ISATypeID
			result.CacheItemID = CacheItemID
			result.CacheExpiryMins = CacheExpiryMins
			result.ExpiryDateTime = ExpiryDateTime
			result.ProcName = ProcName
			result.RootName = RootName
			result.RootDisplayName = RootDisplayName
			result.IsMaxRows = IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim rowFilter As IEnumerable(Of DataRow)

				Try
					' A null requested ID keeps every row; otherwise only rows whose ISATYPEID
					' equals it, e.g. requesting 3 over cached rows 1, 2 and 3 keeps just the row
					' with 3.
					rowFilter =
						From row In MasterData
						Where (Not result.ISATypeID.HasValue OrElse (result.ISATypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ISATYPEID) = result.ISATypeID))
						Select row
				Catch ex As System.Exception
					Throw New System.Exception($"Linq filtering exception for ISAType", ex)
				End Try
				If rowFilter IsNot Nothing AndAlso rowFilter.Count > 0 Then
					result.MasterData = rowFilter.CopyToDataTable
				Else
					' CopyToDataTable fails on an empty sequence, so when nothing matches Clone
					' gives an empty table with the same columns.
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
