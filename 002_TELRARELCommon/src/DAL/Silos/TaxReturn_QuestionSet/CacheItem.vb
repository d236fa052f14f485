Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_QuestionSet
#Region "Cache Item Overrides"
''' <summary>
''' Cached question-set result for one tax return, with the filter criteria used. ApplyLinq derives
''' a filtered copy from it without querying again.
''' </summary>
Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem
#Region "Output Members"
	Property QuestionID As Integer?
	Property TaxReturnID As Integer?
	Property IsFlagged As Boolean
	Property IsValid As Boolean
	Property ReportSectionID As Integer?
#End Region
#Region "SQL Parameters"
	''' <summary>
	''' Returns all the SQL parameters required to execute the related stored procedure
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {'It is important to maintain the order of parameters
				{TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("QuestionID", SqlDbType.Int, ParameterDirection.Input, Me.QuestionID)},
				{TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)},
				{TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsFlagged", SqlDbType.Bit, ParameterDirection.Input, Me.IsFlagged)},
				{TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsValid", SqlDbType.Bit, ParameterDirection.Input, Me.IsValid)},
				{TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ReportSectionID", SqlDbType.Int, ParameterDirection.Input, Me.ReportSectionID)}
			}
		End Get
	End Property
	''' <summary>
	''' Returns a new list on every call, so callers can change it without affecting SQLParameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim LinqCriteria As New List(Of SqlParameter)
			LinqCriteria.AddRange(SQLParameters)
			Return LinqCriteria
		End Get
	End Property
#End Region
#Region "Constructor"
	Public Sub New()
	End Sub
	Public Sub New(ByVal QuestionID As Integer?,
			ByVal TaxReturnID As Integer?,
			ByVal IsFlagged As Boolean,
			ByVal IsValid As Boolean,
			ByVal ReportSectionID As Integer?)
		Me.QuestionID = QuestionID
		Me.TaxReturnID = TaxReturnID
		Me.IsFlagged = IsFlagged
		Me.IsValid = IsValid
		Me.ReportSectionID = ReportSectionID
	End Sub
#End Region
#Region "Custom Methods"
	''' <summary>
	''' Applies a Linq filter to the primary DataTable MasterData to generate a reduced resultset
	''' </summary>
	''' <param name="QuestionID"></param>
	''' <param name="IsFlagged"></param>
	''' <param name="IsValid"></param>
	''' <param name="ReportSectionID"></param>
	''' <param name="WebUID">Specifically used for Web clients.  This will filter the resultset based on contentions of the current User.
	''' To avoid any previous Linq Filters been applied we have to check and set the previous WebUID at the point of caching to understand whether we have to filter again 
	''' from the master datatable or use logic to check whether we can use some of the data already filtered</param>
	''' <returns></returns>
	Public Function ApplyLinq(QuestionID As Integer?,
							  IsFlagged As Boolean,
							  IsValid As Boolean,
							  ReportSectionID As Integer?,
							  WebUID As Integer?) As CacheItem


		' TaxReturnID is not a filter argument, so the derived item keeps the source item's value.
		' The other four criteria are replaced by the arguments.
		Dim newObj As New CacheItem(Me.QuestionID, Me.TaxReturnID, Me.IsFlagged, Me.IsValid, Me.ReportSectionID)
		newObj.QuestionID = QuestionID
		newObj.IsFlagged = IsFlagged
		newObj.IsValid = IsValid
		newObj.ReportSectionID = ReportSectionID

		' Cache metadata is copied so the derived item reports the same ID, expiry and max-rows
		' state as the item it came from.
		newObj.CacheItemID = Me.CacheItemID
		newObj.CacheExpiryMins = Me.CacheExpiryMins
		newObj.ExpiryDateTime = Me.ExpiryDateTime
		newObj.ProcName = Me.ProcName
		newObj.RootName = Me.RootName
		newObj.RootDisplayName = Me.RootDisplayName
		newObj.IsMaxRows = Me.IsMaxRows

		Dim ClientIDs As New List(Of Integer?)
		If WebUID IsNot Nothing Then
			' ClientIDs stays empty when WebUID is Nothing. The client condition below
			' short-circuits on WebUID Is Nothing, so the empty list is never consulted.
			ClientIDs = Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
		End If

		If WebUID IsNot Nothing OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
			Dim r As IEnumerable(Of DataRow)
			Try
				' A Nothing QuestionID or ReportSectionID means no filter on that column.
				' IsFlagged and IsValid only restrict when True, so False means "any" rather than
				' "only false". For example, IsFlagged=True with IsValid=False returns flagged
				' rows, both valid and invalid. Rows with a null CLIENTID pass the web-user check.
				r = From row In Me.MasterData
						Where ((WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) _
							AndAlso (newObj.QuestionID Is Nothing OrElse (Not newObj.QuestionID Is Nothing AndAlso row.Field(Of Integer?)(Fields.QUESTIONID) = newObj.QuestionID)) _
							AndAlso (Not newObj.IsFlagged OrElse (newObj.IsFlagged AndAlso row.Field(Of Boolean)(Fields.ISFLAGGED))) _
							AndAlso (Not newObj.IsValid OrElse (newObj.IsValid AndAlso row.Field(Of Boolean)(Fields.ISVALID))) _
							AndAlso (newObj.ReportSectionID Is Nothing OrElse (Not newObj.ReportSectionID Is Nothing AndAlso row.Field(Of Integer?)(Fields.REPORTSECTIONID) = newObj.ReportSectionID)))
						Select row
				r = r.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxReturn_QuestionSet", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead,
			' which keeps the schema with no rows.
			If Not r Is Nothing AndAlso r.Count > 0 Then
				newObj.MasterData = r.CopyToDataTable
			Else
				newObj.MasterData = Me.MasterData.Clone
			End If
		Else
			' Copy gives the new item its own rows, so changes to it do not reach the cached
			' MasterData.
			newObj.MasterData = Me.MasterData.Copy
		End If
		Return newObj
	End Function


#End Region
End Class
#End Region
#Region "Field Names"
''' <summary>
''' Column names in MasterData that the filter reads.
''' </summary>
Public Module Fields
	Public QUESTIONID As String = "QUESTIONID"
	Public QUESTIONTEXT As String = "QUESTIONTEXT"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public SORTORDER As String = "SORTORDER"
	Public ISFLAGGED As String = "ISFLAGGED"
	Public CLIENTID As String = "CLIENTID"
	Public MENUITEMSCREENFULLNAME As String = "MENUITEMSCREENFULLNAME"
	Public ISVALID As String = "ISVALID"
	Public REPORTSECTIONID As String = "REPORTSECTIONID"
End Module
#End Region
#Region "Silo API"
#End Region
End Namespace
