' Provides the cache support for the TaxHomeHistory data. CacheExpiry empties a fixed set of
' data-layer caches. CacheItem holds one cached result keyed by TaxHomeHistoryID, and Fields names
' its columns. SQLParameters turns the key into the stored-procedure parameter. ApplyLinq gives
' each caller a new CacheItem holding a copy, an empty clone or a filtered copy of MasterData,
' trimmed by row security when a WebUID is given, so the cached table itself is never handed out
' by it.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxHomeHistory
    ''' <summary>
    ''' Both methods clear the same twenty cache lists, including every TaxReturn variant, so the
    ''' next read of any of them goes back to the database.
    ''' </summary>
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            With Helpers.RENNONOR.DataLayer
                .TaxHomeHistory.CacheItemList.Clear()
                .TaxHomeHistory_CodeGen.CacheItemList.Clear()
                .TaxHomeHistory_List.CacheItemList.Clear()
                .TaxHomeHistory_SimpleList.CacheItemList.Clear()
                .TaxReturn.CacheItemList.Clear()
                .TaxReturn_DataSubmissionReport.CacheItemList.Clear()
                .TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
                .TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
                .TaxReturn_HomeHistory.CacheItemList.Clear()
                .TaxReturn_IRSConsent1.CacheItemList.Clear()
                .TaxReturn_IRSConsent2.CacheItemList.Clear()
                .TaxReturn_QuestionScreen.CacheItemList.Clear()
                .TaxReturn_QuestionScreenCount.CacheItemList.Clear()
                .TaxReturn_QuestionSet.CacheItemList.Clear()
                .TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
                .TaxReturn_TermsConsent.CacheItemList.Clear()
                .TaxReturn_ValidQuestionSet.CacheItemList.Clear()
                .TaxReturn_WinScreenList.CacheItemList.Clear()
                .TopData_TaxReturn.CacheItemList.Clear()
                .TSJType_Usage.CacheItemList.Clear()
            End With
        End Sub

        ''' <summary>
        ''' Clears the same lists in the same order as ExpireSaveRelatedCache, so a delete
        ''' invalidates exactly what a save does.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            With Helpers.RENNONOR.DataLayer
                .TaxHomeHistory.CacheItemList.Clear()
                .TaxHomeHistory_CodeGen.CacheItemList.Clear()
                .TaxHomeHistory_List.CacheItemList.Clear()
                .TaxHomeHistory_SimpleList.CacheItemList.Clear()
                .TaxReturn.CacheItemList.Clear()
                .TaxReturn_DataSubmissionReport.CacheItemList.Clear()
                .TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
                .TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
                .TaxReturn_HomeHistory.CacheItemList.Clear()
                .TaxReturn_IRSConsent1.CacheItemList.Clear()
                .TaxReturn_IRSConsent2.CacheItemList.Clear()
                .TaxReturn_QuestionScreen.CacheItemList.Clear()
                .TaxReturn_QuestionScreenCount.CacheItemList.Clear()
                .TaxReturn_QuestionSet.CacheItemList.Clear()
                .TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
                .TaxReturn_TermsConsent.CacheItemList.Clear()
                .TaxReturn_ValidQuestionSet.CacheItemList.Clear()
                .TaxReturn_WinScreenList.CacheItemList.Clear()
                .TopData_TaxReturn.CacheItemList.Clear()
                .TSJType_Usage.CacheItemList.Clear()
            End With
        End Sub

    End Class

    ''' <summary>
    ''' One cached result set for a TaxHomeHistoryID. MasterData and the expiry and max-row fields
    ''' come from the base class, and ApplyLinq copies them across.
    ''' </summary>
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property TaxHomeHistoryID As Integer?

        ''' <summary>
        ''' Builds a new one-element list on every read, so each command gets its own SqlParameter.
        ''' A Nothing TaxHomeHistoryID is passed to CreateParameter as it is.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From
                                {DAL.Helpers.ParameterHelper.CreateParameter _
                                                    ("TaxHomeHistoryID", SqlDbType.Int, ParameterDirection.Input, TaxHomeHistoryID)}
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a separate list, so adding to the result leaves SQLParameters
        ''' unchanged.
        ''' </summary>
        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim aParams As New List(Of SqlParameter)
                aParams.AddRange(SQLParameters)
                Return aParams
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(TaxHomeHistoryID As Integer?)
            MyBase.New()
            Me.TaxHomeHistoryID = TaxHomeHistoryID
        End Sub

        Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim clientsThisUserHasAccessTo As New List(Of Integer?)

            ' Collects the distinct CLIENTID values the RowSecurity data returns for this user.
            ' These are the only non-null client IDs whose rows pass the filter below.
            If WebUID.HasValue Then _
                clientsThisUserHasAccessTo = Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(Silos.RowSecurity.Fields.CLIENTID)

            ' A new item carrying the key and the standard properties, so changes the caller makes
            ' do not reach the cached instance.
            Dim returnData As New CacheItem(TaxHomeHistoryID)
            With returnData
                'Standard properties
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime
                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows

                If WebUID.HasValue Then
                    Dim results As IEnumerable(Of DataRow) = Nothing
                    Try
                        ' Rows with a null CLIENTID are always kept, and other rows only if their
                        ' client is in the access list. For example, with access to clients 5 and
                        ' 7, rows whose CLIENTID is 5, 9 and Nothing yield the rows for 5 and
                        ' Nothing.
                        results =
                                MasterData.AsEnumerable.Where _
                                    (Function(row) If(WebUID.HasValue = True,
                                                  If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue,
                                                  clientsThisUserHasAccessTo.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                                  True),
                                                  True)
                                    ).Select(Function(row) row)
                    Catch ex As Exception
                        Throw New Exception(Message:="Linq filtering exception for TaxHomeHistory", innerException:=ex)
                    End Try

                    ' CopyToDataTable throws when the sequence has no rows, so an empty result
                    ' gets a Clone instead: the same columns with no rows.
                    If results IsNot Nothing AndAlso results.Count > 0 Then
                        .MasterData = results.CopyToDataTable
                    Else
                        .MasterData = MasterData.Clone
                    End If
                Else
                    ' Without a user every row is returned, but as a Copy, so callers can edit the
                    ' table without touching the cache.
                    .MasterData = MasterData.Copy
                End If

            End With

            Return returnData
        End Function
    End Class

    Public Module Fields
        ''' <summary>
        ''' Column names of the cached result, used in row lookups such as the CLIENTID check in
        ''' ApplyLinq.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID", COUNTRYID As String = "COUNTRYID", ENDDATE As String = "ENDDATE",
                HASPROFORMADATA As String = "HASPROFORMADATA", STARTDATE As String = "STARTDATE",
                TAXHOMEHISTORYFULLNAME As String = "TAXHOMEHISTORYFULLNAME", TAXHOMEHISTORYID As String = "TAXHOMEHISTORYID",
                TAXRETURNID As String = "TAXRETURNID", TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL",
                TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN",
                TSJTYPEID As String = "TSJTYPEID",
                INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    End Module

End Namespace
