' Clears a fixed set of data-layer caches after tax employment data is saved or deleted, and
' defines the cache entry that holds one tax employment query result, along with the column names
' used to read it. A CacheItem carries the TaxEmploymentID that becomes its only stored-procedure
' parameter. Its ApplyLinq builds a new entry for one user, keeping only rows whose client the
' user's row security grants, plus rows with no client. The cached MasterData is only read, never
' changed, because each branch of ApplyLinq gives the new entry a fresh table.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployment

''' <summary>
''' Both methods clear the same twenty-four caches in the same order, so a save and a delete
''' invalidate exactly the same cached results, and entries go whatever their ExpiryDateTime.
''' </summary>
Public Class CacheExpiry
	Public Shared Sub ExpireSaveRelatedCache()
		RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
	End Sub

	''' <summary>
	''' Same list of caches as ExpireSaveRelatedCache.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
	End Sub

End Class

''' <summary>
''' One cached result of a tax employment query, keyed by TaxEmploymentID; MasterData and the expiry
''' fields come from DAL.Framework.CacheItem.
''' </summary>
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	''' <summary>
	''' Sole key of the query; Nothing is handed to ParameterHelper as is.
	''' </summary>
	Public Property TaxEmploymentID As Integer? = Nothing

	''' <summary>
	''' Built anew on each read, so every caller gets its own SqlParameter objects; ADO.NET lets a
	''' parameter belong to only one command's collection. Overloads hides the base property of the
	''' same name.
	''' </summary>
	Public Overloads ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
				ParameterHelper.CreateParameter("TaxEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxEmploymentID)
			}
		End Get
	End Property

	''' <summary>
	''' Returns a separate list holding the parameters from one SQLParameters read; with a single
	''' key it has the same content.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

' CUSTOM ========================
' after latest regen to ensure future regens never overwrite custom code
Public Sub New()
End Sub

Public Sub New(TaxEmploymentID As Integer?)
	Me.TaxEmploymentID = TaxEmploymentID
End Sub

''' <summary>
''' Copies the key and cache metadata into a new CacheItem, then gives it rows from MasterData: all
''' of them when WebUID is Nothing, otherwise only those the user may see. Example: with authorised
''' clients {5, 7}, rows with CLIENTID 5, 9 and Nothing keep 5 and Nothing and drop 9.
''' </summary>
Public Overloads Function ApplyLinq(WebUID As Integer?) As CacheItem
	Dim oCacheItem As New CacheItem(Me.TaxEmploymentID) With {
			.CacheItemID = Me.CacheItemID,
			.CacheExpiryMins = Me.CacheExpiryMins,
			.ExpiryDateTime = Me.ExpiryDateTime,
			.ProcName = Me.ProcName,
			.RootName = Me.RootName,
			.RootDisplayName = Me.RootDisplayName,
			.IsMaxRows = Me.IsMaxRows
		}

	' Distinct CLIENTID values from the user's row security records; the list stays empty when
	' WebUID is Nothing, and that branch never reads it.
	Dim authorisedClients As New List(Of Integer?)
	If WebUID IsNot Nothing
		authorisedClients = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
	End If
	If WebUID IsNot Nothing
		Dim oFilteredView As IEnumerable(Of DataRow)
		Try
		' linq will filter THIS datatable according to this field, and create another instance holding only the filtered rows
			oFilteredView = From row In MasterData
						Where If(WebUID IsNot Nothing, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, authorisedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
						Select row
		Catch ex As Exception
			' Wraps the error so the caller sees which silo's filtering failed, with the original
			' as the inner exception.
			Throw New Exception("Linq filtering exception for TaxEmployment", ex)
		End Try
		' CopyToDataTable throws InvalidOperationException on a sequence with no rows, so the
		' empty case is handled separately.
		If oFilteredView IsNot Nothing AndAlso oFilteredView.Count > 0
			' data has been filtered and there are rows present
			oCacheItem.MasterData = oFilteredView.CopyToDataTable
		Else
			' Clone copies only the schema, so a user with no visible rows gets an empty table
			' with the right columns rather than Nothing.
			oCacheItem.MasterData = MasterData.Clone
		End If
	Else
		' Copy gives the caller its own schema and rows, so edits to the returned table do not
		' reach the cached MasterData.
		oCacheItem.MasterData = MasterData.Copy ' a peculiar error WAS occurring when data was highlighted in a grid and saved
	End If

	Return oCacheItem
End Function

End Class

''' <summary>
''' Column names used to read cached rows, for example CLIENTID in the row security filter above.
''' </summary>
Public Module Fields
	Public INCOMEAMT As String = "INCOMEAMT"
	Public TAXAMT As String = "TAXAMT"
	Public TAXPERIODID As String = "TAXPERIODID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXEMPLOYMENTID As String = "TAXEMPLOYMENTID"
	Public CLIENTID As String = "CLIENTID"
	Public TAXPERIODNAME As String = "TAXPERIODNAME"
	Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
	Public INCOMETYPEID As String = "INCOMETYPEID"
	Public ISOTHER As String = "ISOTHER"
	Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
	Public OTHERINCOMETYPENAME As String = "OTHERINCOMETYPENAME"
	Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
	Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
	Public EXCHANGERATE As String = "EXCHANGERATE"
	Public USDINCOMEAMT As String = "USDINCOMEAMT"
	Public USDTAXAMT As String = "USDTAXAMT"
	Public CURRENCYID As String = "CURRENCYID"
	Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"
End Module

End Namespace
