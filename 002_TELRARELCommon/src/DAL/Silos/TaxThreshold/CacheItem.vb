Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxThreshold
Public Class CacheItem: Inherits Framework.CacheItem

	Public Property TaxThresholdID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
		    Dim prms As New List(Of SqlParameter)
			' NameOf ties the SQL parameter name to the property, so renaming TaxThresholdID also
			' renames the parameter the procedure receives.
			prms.Add(ParameterHelper.CreateParameter(NameOf(TaxThresholdID), SqlDbType.Int, ParameterDirection.Input, Me.TaxThresholdID))
			Return prms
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

	Public Sub New(TaxThresholdID As Integer?)
		Me.TaxThresholdID = TaxThresholdID
	End Sub

	''' <summary>
	''' Builds a new item over this item's cached data, narrowed to one ID. A null ID keeps every
	''' row. Expiry and row-limit settings are carried over, so the copy ages with its source.
	''' </summary>
	Public Overloads Function ApplyLinq(TaxThresholdID As Integer?) As CacheItem
    	Dim citm As New CacheItem(Me.TaxThresholdID)
		citm.TaxThresholdID = TaxThresholdID
		citm.CacheItemID = Me.CacheItemID
		citm.CacheExpiryMins = Me.CacheExpiryMins
		citm.ExpiryDateTime = Me.ExpiryDateTime
		citm.ProcName = Me.ProcName
		citm.RootName = Me.RootName
		citm.RootDisplayName = Me.RootDisplayName
		citm.IsMaxRows = Me.IsMaxRows
		
		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			'THESE ROWS WILL CONTAIN THE NEWLY FILTERED DATA SO WE COPY THEM INTO THE SET WE'RE CREATING
			Dim results As IEnumerable(Of DataRow)
			Try	
		    	results = From row In Me.MasterData.AsEnumerable()
		       	Where 
					(citm.TaxThresholdID Is Nothing OrElse row.Field(Of Integer?)(Fields.TAXTHRESHOLDID) = citm.TaxThresholdID)
				Select row
		    Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxThreshold", ex)
			End Try
		    If results IsNot Nothing AndAlso results.Count > 0 Then
				'COPY THE FILTERED ROWS INTO A NEW DATATABLE FOR THE NEW CACHEITEM
				citm.MasterData = results.CopyToDataTable()
		    Else
				' CopyToDataTable throws on an empty sequence, so when nothing matches the result
				' is an empty table with the same columns.
				citm.MasterData = Me.MasterData.Clone
		    End If
		Else
		    'IF NO LINQ WAS REQUIRED IN THE SEARCH THEN JUST COPY ALL THE ROWS USED TO THIS NEW CACHEITEM
		    citm.MasterData = Me.MasterData.Copy
		End If
		Return citm
	End Function

End Class
End Namespace
