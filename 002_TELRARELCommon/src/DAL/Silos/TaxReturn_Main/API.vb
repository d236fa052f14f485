' Saves one tax return record through the usp_SaveTaxReturn_Main stored procedure and, when
' RENNONOR.HasChangeLog is set, writes a change-log entry describing which fields changed. Save
' first builds the SQL parameters. If change logging is on, it reads the stored row and compares
' each field with the incoming value, turning status and user IDs into readable names. It then
' runs the procedure, reads back the record ID, and expires the save-related cache. The change log
' is written only after a successful save that changed something, and the DAL hourglass stays
' shown until Save exits.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_Main
Public Class API

    ''' <summary>
    ''' These credentials are used only to open the connection inside Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' This collection is queried by the default indexer, and Save never touches it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_Main"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' The result is True only when exactly one item matches. For example, two items with
            ' CacheItemID 5 give a count of 2, so the result is False, and no match also gives
            ' False.
            Return CacheItemList.Where(Function(item) (item.CacheItemID = id)).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Save(
      ByVal TaxReturnID As Integer?,
      ByVal FFEligibilityReviewStatusID As Integer?,
      ByVal FrontLoadReviewStatusID As Integer?,
      ByVal CCHReturnVersion As Integer?,
      ByVal FrontLoaderUID As Integer?,
      ByVal TaxReturnNotes As String,
      ByVal MissingInfoNotes As String,
      Optional ClientID As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim sRemarks As String = Nothing
        ' A value here means an update. Nothing means an insert, and the procedure then returns
        ' the new ID through the InputOutput parameter.
        Dim bIsExistingRecord As Boolean = TaxReturnID.HasValue
        ' The flag is read once here, so the comparison step and the change-log write in the
        ' Finally block both use the same setting.
        Dim bChangeLogRequired As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Now

        Try
            ' The parameter is InputOutput so the procedure can hand back the saved or newly
            ' created ID, which is read after ExecuteNonQuery.
            params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            params.Add(ParameterHelper.CreateParameter("FFEligibilityReviewStatusID", SqlDbType.Int, ParameterDirection.Input, FFEligibilityReviewStatusID))
            params.Add(ParameterHelper.CreateParameter("FrontLoadReviewStatusID", SqlDbType.Int, ParameterDirection.Input, FrontLoadReviewStatusID))
            params.Add(ParameterHelper.CreateParameter("CCHReturnVersion", SqlDbType.Int, ParameterDirection.Input, CCHReturnVersion))
            params.Add(ParameterHelper.CreateParameter("FrontLoaderUID", SqlDbType.Int, ParameterDirection.Input, FrontLoaderUID))
            params.Add(ParameterHelper.CreateParameter("TaxReturnNotes", SqlDbType.VarChar, ParameterDirection.Input, TaxReturnNotes))
            params.Add(ParameterHelper.CreateParameter("MissingInfoNotes", SqlDbType.VarChar, ParameterDirection.Input, MissingInfoNotes))

            Dim procResult As New ProcResult With {
         .ProcName = "usp_SaveTaxReturn_Main",
         .RootName = "TaxReturn_Main",
         .Parameters = params,
         .ProcType = Constants.Enums.ProcType.SAVE
        }

            RENNONOR.ShowDALHourGlass?.Invoke()
            ' The helper is created outside the change-log branch so the Finally block can check
            ' it on every path.
            Dim cl As New ChangeLogHelper(bIsExistingRecord, False, False)
            Dim ciSaved As CacheItem = Nothing
            Dim iLinkedID As Integer? = Nothing
            Dim sLinkedName As String = Nothing
            Dim iTaxReturnID, iFFEligibilityReviewStatusID, iFrontLoadReviewStatusID, iCCHReturnVersion, iFrontLoaderUID As Integer?
            ' All old values start as Nothing, so for an insert or a missing row every field is
            ' compared against Nothing.
            iTaxReturnID = Nothing : iFFEligibilityReviewStatusID = Nothing : iFrontLoadReviewStatusID = Nothing : iCCHReturnVersion = Nothing : iFrontLoaderUID = Nothing
            Dim sTaxReturnNotes, sMissingInfoNotes As String
            sTaxReturnNotes = Nothing : sMissingInfoNotes = Nothing
            If bChangeLogRequired Then
                If bIsExistingRecord Then
                    ' The current stored row is read before the procedure runs, so the comparison
                    ' is against the values as they were before the save.
                    ciSaved = RENNONOR.DataLayer.TaxReturn.Get(TaxReturnID)
                    ' If that read fails, no save is attempted. The read's error goes into the
                    ' result, and the outer Finally still hides the hourglass.
                    If Not ciSaved.Success Then
                        procResult.Finalise(Nothing, Nothing, ciSaved.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    End If

                    ' An empty result leaves every old value as Nothing, so the change text looks
                    ' like that of a new record.
                    If ciSaved.Data.IsNotEmpty Then
                        iTaxReturnID = ciSaved.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.TAXRETURNID)
                        iFFEligibilityReviewStatusID = ciSaved.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FFELIGIBILITYREVIEWSTATUSID)
                        iFrontLoadReviewStatusID = ciSaved.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FRONTLOADREVIEWSTATUSID)
                        iCCHReturnVersion = ciSaved.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.CCHRETURNVERSION)
                        iFrontLoaderUID = ciSaved.Data.Rows(0).Field(Of Integer?)(TaxReturn.Fields.FRONTLOADERUID)
                        sTaxReturnNotes = ciSaved.Data.Rows(0).Field(Of String)(TaxReturn.Fields.TAXRETURNNOTES)
                        sMissingInfoNotes = ciSaved.Data.Rows(0).Field(Of String)(TaxReturn.Fields.MISSINGINFONOTES)
                    End If
                End If

                ' The arguments are the label, the new value, the old value, then the new and old
                ' display texts.
                cl.Compare("TaxReturnID", TaxReturnID, iTaxReturnID, Nothing, Nothing, False)
                ' Each status ID is looked up for its name. The ?. operator yields Nothing when
                ' SafeRows(0) returns Nothing, and an exception from these lookups escapes Save
                ' because the outer Try has no Catch.
                cl.Compare("FF Eligibility Review Status", FFEligibilityReviewStatusID, iFFEligibilityReviewStatusID,
                    If(FFEligibilityReviewStatusID Is Nothing, Nothing, RENNONOR.DataLayer.ReviewStatus.Get(FFEligibilityReviewStatusID, False).Data.SafeRows(0)?.Field(Of String)(ReviewStatus.Fields.REVIEWSTATUSNAME)),
                    If(iFFEligibilityReviewStatusID Is Nothing, Nothing, RENNONOR.DataLayer.ReviewStatus.Get(iFFEligibilityReviewStatusID, False).Data.SafeRows(0)?.Field(Of String)(ReviewStatus.Fields.REVIEWSTATUSNAME)),
                    False)
                cl.Compare("Frontload Review Status", FrontLoadReviewStatusID, iFrontLoadReviewStatusID,
                    If(FrontLoadReviewStatusID Is Nothing, Nothing, RENNONOR.DataLayer.ReviewStatus.Get(FrontLoadReviewStatusID, False).Data.SafeRows(0)?.Field(Of String)(ReviewStatus.Fields.REVIEWSTATUSNAME)),
                    If(iFrontLoadReviewStatusID Is Nothing, Nothing, RENNONOR.DataLayer.ReviewStatus.Get(iFrontLoadReviewStatusID, False).Data.SafeRows(0)?.Field(Of String)(ReviewStatus.Fields.REVIEWSTATUSNAME)),
                    False)
                cl.Compare("CCH Return Version", CCHReturnVersion, iCCHReturnVersion, Nothing, Nothing, False)
                ' Frontloader IDs are shown by their user display name rather than the raw ID.
                cl.Compare("Frontloader", FrontLoaderUID, iFrontLoaderUID,
                    If(FrontLoaderUID Is Nothing, Nothing, RENNONOR.DataLayer.DBUser.Get(FrontLoaderUID).Data.SafeRows(0)?.Field(Of String)(DBUser.Fields.DISPLAYNAME)),
                    If(iFrontLoaderUID Is Nothing, Nothing, RENNONOR.DataLayer.DBUser.Get(iFrontLoaderUID).Data.SafeRows(0)?.Field(Of String)(DBUser.Fields.DISPLAYNAME)),
                    False)
                cl.Compare("Tax Preparation Notes", TaxReturnNotes, sTaxReturnNotes, Nothing, Nothing, False)
                cl.Compare("Missing Info", MissingInfoNotes, sMissingInfoNotes, Nothing, Nothing, False)
            End If

            Dim conn As New Connection
            Dim sqlCmd As SqlCommand
            ' This start time is passed to every Finalise call inside this block.
            Dim lTicks As Long = DateTime.Now.Ticks
            Try
                ' A failed open is turned into an exception, so it is finalised by the general
                ' Exception handler below.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                sqlCmd = New SqlCommand With {
             .Connection = conn.Conn,
             .CommandType = CommandType.StoredProcedure,
             .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_Main),
             .CommandText = procResult.ProcName
            }
                sqlCmd.Parameters.AddRange(params.ToArray)
                sqlCmd.ExecuteNonQuery()

                ' A DBNull ID is thrown as an error, so it is recorded through the general
                ' Exception handler.
                If sqlCmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxReturnID")
                End If
                ' The boxed Integer unboxes directly into Integer?, and this value becomes the
                ' record ID used for the change log.
                procResult.ReturnValue = DirectCast(sqlCmd.Parameters("@TaxReturnID").Value, Integer?)
                ' The cache expiry for this procedure is recorded only when RENNONOR.IsWeb is
                ' False.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_Main)

                procResult.Finalise(sRemarks, lTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SqlException must be caught before Exception, because Visual Basic tests Catch
                ' clauses in order and a general Exception clause placed first would catch it
                ' instead.
                procResult.Finalise(sRemarks, lTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(sRemarks, lTicks, Nothing, ex, Nothing, False)
            Finally
                ' The related cache is expired whether the save succeeded or failed.
                CacheExpiry.ExpireSaveRelatedCache()

                If bChangeLogRequired AndAlso procResult.Success AndAlso cl.HasChanges Then
                    ' The row is re-read by the returned ID so the log can use the full name,
                    ' which also works for a new record whose ID was just assigned.
                    Dim ciNewData As CacheItem = RENNONOR.DataLayer.TaxReturn.Get(procResult.ReturnValue)
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(bIsExistingRecord, enumChangeLogType.Update, enumChangeLogType.Insert),
                   cl.ChangeText, procResult.ReturnValue, ciNewData.Data.SafeRows(0)?.Field(Of String)(TaxReturn.Fields.TAXRETURNFULLNAME), iLinkedID, sLinkedName, enumChangeLogType.TaxReturn, Nothing, Nothing, Nothing)
                End If

                ' The connection is closed and disposed on every path, including after a failed
                ' open or a failed procedure call.
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return procResult

        Finally
            ' The hourglass is hidden on every exit from Save, including the early return and any
            ' exception that escapes.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
