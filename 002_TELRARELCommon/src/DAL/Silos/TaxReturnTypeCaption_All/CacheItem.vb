' Holds one cached TaxReturnTypeCaption_All result set together with the filter values that
' describe it, and derives narrower cached sets from it in memory. The constructor or the property
' setters fill the filter values. SQLParameters turns those values into typed input parameters for
' a database call. ApplyLinq takes a new set of values and filters the inherited MasterData table
' by them, with no database round trip. Cache metadata such as expiry and procedure name is
' carried unchanged into each derived item.
Imports Microsoft.Data.SqlClient
Imports System.Data.DataTableExtensions
Imports System.Data.EnumerableRowCollectionExtensions
Imports System.Data.DataRowExtensions

Namespace DAL.Silos.TaxReturnTypeCaption_All
	Public Class CacheItem
		Inherits Framework.CacheItem

		''Parameterless constructor required for serialization
		Public Sub New()

		End Sub

		''' <summary>
		''' Sets the ten filter values in declaration order. ApplyLinq later reads Nothing on an ID,
		''' or False on a flag, as "no filter on that column".
		''' </summary>
		Public Sub New(TaxReturnTypeCaptionID As System.Nullable(Of Integer), TaxReturnTypeID As System.Nullable(Of Integer), ScreenID As System.Nullable(Of Integer), IsNotExtraLabel As Boolean, QuestionID As System.Nullable(Of Integer), CCHExportQuestionInfoStatusID As System.Nullable(Of Integer), CCHImportQuestionInfoStatusID As System.Nullable(Of Integer), CopyQuestionInfoStatusID As System.Nullable(Of Integer), DBSearchText As String, IsNotMasterCaption As Boolean)
			Me.TaxReturnTypeCaptionID = TaxReturnTypeCaptionID
			Me.TaxReturnTypeID = TaxReturnTypeID
			Me.ScreenID = ScreenID
			Me.IsNotExtraLabel = IsNotExtraLabel
			Me.QuestionID = QuestionID
			Me.CCHExportQuestionInfoStatusID = CCHExportQuestionInfoStatusID
			Me.CCHImportQuestionInfoStatusID = CCHImportQuestionInfoStatusID
			Me.CopyQuestionInfoStatusID = CopyQuestionInfoStatusID
			Me.DBSearchText = DBSearchText
			Me.IsNotMasterCaption = IsNotMasterCaption
		End Sub

		Public Property TaxReturnTypeCaptionID As System.Nullable(Of Integer)
		Public Property TaxReturnTypeID As System.Nullable(Of Integer)
		Public Property ScreenID As System.Nullable(Of Integer)
		Public Property IsNotExtraLabel As Boolean
		Public Property QuestionID As System.Nullable(Of Integer)
		Public Property CCHExportQuestionInfoStatusID As System.Nullable(Of Integer)
		Public Property CCHImportQuestionInfoStatusID As System.Nullable(Of Integer)
		Public Property CopyQuestionInfoStatusID As System.Nullable(Of Integer)
		Public Property DBSearchText As String
		Public Property IsNotMasterCaption As Boolean

		''' <summary>
		''' Builds a new list on every read, with one input parameter per filter value, named after
		''' its property. Booleans go as Bit and DBSearchText as VarChar. How a Nothing ID reaches
		''' SQL is decided by ParameterHelper.CreateParameter.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
						Helpers.ParameterHelper.CreateParameter("TaxReturnTypeCaptionID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeCaptionID),
						Helpers.ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID),
						Helpers.ParameterHelper.CreateParameter("ScreenID", SqlDbType.Int, ParameterDirection.Input, ScreenID),
						Helpers.ParameterHelper.CreateParameter("IsNotExtraLabel", SqlDbType.Bit, ParameterDirection.Input, IsNotExtraLabel),
						Helpers.ParameterHelper.CreateParameter("QuestionID", SqlDbType.Int, ParameterDirection.Input, QuestionID),
						Helpers.ParameterHelper.CreateParameter("CCHExportQuestionInfoStatusID", SqlDbType.Int, ParameterDirection.Input, CCHExportQuestionInfoStatusID),
						Helpers.ParameterHelper.CreateParameter("CCHImportQuestionInfoStatusID", SqlDbType.Int, ParameterDirection.Input, CCHImportQuestionInfoStatusID),
						Helpers.ParameterHelper.CreateParameter("CopyQuestionInfoStatusID", SqlDbType.Int, ParameterDirection.Input, CopyQuestionInfoStatusID),
						Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
						Helpers.ParameterHelper.CreateParameter("IsNotMasterCaption", SqlDbType.Bit, ParameterDirection.Input, IsNotMasterCaption)
					}
			End Get
		End Property

		''' <summary>
		''' Returns a new list holding the same ten parameters that SQLParameters builds. ApplyLinq
		''' uses its count to decide whether to filter.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim res As New List(Of SqlParameter)
				res.AddRange(SQLParameters)
				Return res
			End Get
		End Property

		''' <summary>
		''' Produces a new CacheItem whose rows are the subset of this item's MasterData that match
		''' the given values, and leaves this item unchanged. DBSearchText is not a parameter: the
		''' new item keeps this item's text, and the text plays no part in the row filter.
		''' </summary>
		Public Function ApplyLinq(TaxReturnTypeCaptionID As System.Nullable(Of Integer), TaxReturnTypeID As System.Nullable(Of Integer), ScreenID As System.Nullable(Of Integer), IsNotExtraLabel As Boolean, QuestionID As System.Nullable(Of Integer), CCHExportQuestionInfoStatusID As System.Nullable(Of Integer), CCHImportQuestionInfoStatusID As System.Nullable(Of Integer), CopyQuestionInfoStatusID As System.Nullable(Of Integer), IsNotMasterCaption As Boolean) As CacheItem
			Dim res As New CacheItem(Me.TaxReturnTypeCaptionID, Me.TaxReturnTypeID, Me.ScreenID, Me.IsNotExtraLabel, Me.QuestionID, Me.CCHExportQuestionInfoStatusID, Me.CCHImportQuestionInfoStatusID, Me.CopyQuestionInfoStatusID, DBSearchText, Me.IsNotMasterCaption)
			' From here the arguments overwrite the filter values the constructor copied from this
			' item, so the new item describes the narrower query.
			res.TaxReturnTypeCaptionID = TaxReturnTypeCaptionID
			res.TaxReturnTypeID = TaxReturnTypeID
			res.ScreenID = ScreenID
			res.IsNotExtraLabel = IsNotExtraLabel
			res.QuestionID = QuestionID
			res.CCHExportQuestionInfoStatusID = CCHExportQuestionInfoStatusID

			res.CCHImportQuestionInfoStatusID = CCHImportQuestionInfoStatusID
			res.CopyQuestionInfoStatusID = CopyQuestionInfoStatusID
			res.IsNotMasterCaption = IsNotMasterCaption

			''Other properties on the cache and new object
			res.CacheItemID = CacheItemID
			res.CacheExpiryMins = CacheExpiryMins
			res.ExpiryDateTime = ExpiryDateTime
			res.ProcName = ProcName
			res.RootName = RootName
			res.RootDisplayName = RootDisplayName
			res.IsMaxRows = IsMaxRows

			''If we have parameters passed, apply the linq
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim qry As IEnumerable(Of DataRow)
				Try
					' Each ID filter passes every row when it is Nothing; otherwise the row's
					' nullable column must equal it. A DBNull column compares as Nothing, which
					' Where treats as no match, so ScreenID = 5 drops rows whose SCREENID is
					' empty. Each Boolean filter passes every row when False, and when True keeps
					' only rows whose column is True.
					qry = From row In MasterData.AsEnumerable()
						  Where (
									  ((res.TaxReturnTypeCaptionID Is Nothing) OrElse (res.TaxReturnTypeCaptionID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXRETURNTYPECAPTIONID) = res.TaxReturnTypeCaptionID)) AndAlso
									  ((res.TaxReturnTypeID Is Nothing) OrElse (res.TaxReturnTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.TAXRETURNTYPEID) = res.TaxReturnTypeID)) AndAlso
									  ((res.ScreenID Is Nothing) OrElse (res.ScreenID.HasValue AndAlso row.Field(Of Integer?)(Fields.SCREENID) = res.ScreenID)) AndAlso
									  ((res.IsNotExtraLabel AndAlso row.Field(Of Boolean)(Fields.ISNOTEXTRALABEL)) OrElse (Not res.IsNotExtraLabel)) AndAlso
									  ((res.QuestionID Is Nothing) OrElse (res.QuestionID.HasValue AndAlso row.Field(Of Integer?)(Fields.QUESTIONID) = res.QuestionID)) AndAlso
									  ((res.CCHExportQuestionInfoStatusID Is Nothing) OrElse (res.CCHExportQuestionInfoStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.CCHEXPORTQUESTIONINFOSTATUSID) = res.CCHExportQuestionInfoStatusID)) AndAlso
									  ((res.CCHImportQuestionInfoStatusID Is Nothing) OrElse (res.CCHImportQuestionInfoStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.CCHIMPORTQUESTIONINFOSTATUSID) = res.CCHImportQuestionInfoStatusID)) AndAlso
									  ((res.CopyQuestionInfoStatusID Is Nothing) OrElse (res.CopyQuestionInfoStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.COPYQUESTIONINFOSTATUSID) = res.CopyQuestionInfoStatusID)) AndAlso
									  ((res.IsNotMasterCaption AndAlso row.Field(Of Boolean)(Fields.ISNOTMASTERCAPTION)) OrElse (Not res.IsNotMasterCaption))
									  )
						  Select row
					' The query is lazy, so ToList forces it to run inside the Try. Without this,
					' a cast or column error would surface later, when qry is counted or copied,
					' outside the wrapper.
					qry = qry.ToList()
				Catch ex As Exception
					' Wraps any failure, such as a DBNull read by Field(Of Boolean) or a missing
					' column, and keeps the original as InnerException.
					Throw New Exception("Linq filtering exception for TaxReturnTypeCaption_All", ex)
				End Try
				''Apply result to new cache. Use Clone with no rows if there are no results
				If qry IsNot Nothing AndAlso qry.Count > 0 Then
					' CopyToDataTable throws on an empty sequence, which is why the Count check
					' comes first.
					res.MasterData = qry.CopyToDataTable
				Else
					' Clone copies the columns but no rows, so an empty result keeps the source
					' schema.
					res.MasterData = MasterData.Clone
				End If
			Else
				''No parameters, keep original collection
				res.MasterData = MasterData.Copy
			End If

			Return res
		End Function

End Class
End Namespace
