' Holds cached exchange-rate-source rows and the single IsFileImport filter that drives them.
' SQLParameters builds a new one-element list on each read, and LinqParameters copies it.
' ApplyLinq returns a separate CacheItem carrying this entry's metadata and a filtered DataTable,
' so callers never receive the cached table itself.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExchangeRateSource

	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		Public Property IsFileImport As Boolean

		Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get

				Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
					ParameterHelper.CreateParameter("IsFileImport", SqlDbType.Bit, ParameterDirection.Input, IsFileImport)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim l As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				l.AddRange(SQLParameters)

				Return l
			End Get
		End Property

		Public Sub New()
			MyBase.New()

		End Sub

		Public Sub New(IsFileImport As Boolean)
			Me.IsFileImport = IsFileImport
		End Sub

		''' <summary>
		''' Requesting True keeps only rows whose ISFILEIMPORT column is True; requesting False
		''' keeps every row.
		''' </summary>
		Public Function ApplyLinq(IsFileImport As Boolean) As CacheItem
			Dim eci As New CacheItem(Me.IsFileImport)
			' The copy records the requested flag, overwriting the value passed to its
			' constructor.
			eci.IsFileImport = IsFileImport
			eci.CacheItemID = CacheItemID
			eci.CacheExpiryMins = CacheExpiryMins
			eci.ExpiryDateTime = ExpiryDateTime
			eci.ProcName = ProcName
			eci.RootName = RootName
			eci.RootDisplayName = RootDisplayName
			eci.IsMaxRows = IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim rows As IEnumerable(Of DataRow) = Nothing

				Try

					rows = From row In MasterData
						   Where (Not IsFileImport) OrElse (IsFileImport AndAlso row.Field(Of Boolean)(Fields.ISFILEIMPORT))
						   Select row
					' Forces evaluation inside the Try, so a DBNull in the ISFILEIMPORT column
					' (which Field(Of Boolean) cannot convert) is wrapped here.
					rows = rows.ToList()

				Catch ex As Exception
					Throw New Exception("Linq filtering exception for ExchangeRateSource", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so no matches yield an empty clone
				' that keeps the schema.
				If rows IsNot Nothing AndAlso rows.Count > 0 Then
					eci.MasterData = rows.CopyToDataTable()
				Else
					eci.MasterData = MasterData.Clone()
				End If
			Else
				eci.MasterData = MasterData.Copy()
			End If

			Return eci
		End Function

	End Class

End Namespace
