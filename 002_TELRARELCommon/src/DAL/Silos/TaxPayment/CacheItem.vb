' Holds one cached TaxPayment result set, keyed by a nullable TaxPaymentID, and builds a copy of
' it filtered for one user. ApplyLinq takes the cached MasterData and looks up the client IDs that
' the given WebUID is entitled to through RowSecurity. It then returns a new CacheItem with the
' same cache metadata but only the permitted rows, and leaves the cached table untouched.
' CacheExpiry clears the cache lists of related silos after a delete, so later reads load fresh
' data from the database.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxPayment
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
    End Sub

    ''' <summary>
    ''' Clears the CacheItemList of each TaxPayment and TaxReturn silo listed below, plus
    ''' TopData_TaxReturn and TSJType_Usage, so no reader is served rows that were cached before the
    ''' delete. A silo that caches data depending on TaxPayment has to be listed here, or it keeps
    ''' its old entries until they expire.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
        RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub

End Class

Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties - Parameter"

    Public Property TaxPaymentID() As Integer?

#End Region

#Region "Properties - Stored Proc Parameters"

    ''' <summary>
    ''' Builds a new list on every read, so each command gets its own list. The list always holds
    ''' the single TaxPaymentID input as an Int, even when the value is Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("TaxPaymentID", SqlDbType.Int, ParameterDirection.Input, TaxPaymentID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(
    ByVal TaxPaymentID As Integer?
    )

        '  Properties
        Me.TaxPaymentID = TaxPaymentID
    End Sub

#End Region

#Region "Linq"

    ''' <summary>
    ''' Returns a filtered copy for the user given by WebUID. When WebUID is Nothing, no filtering
    ''' is done and the caller gets a full Copy of MasterData. The new item keeps this item's
    ''' CacheItemID, expiry and procedure metadata, so it still describes the same cache entry.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

        'ensuring the user gets only data they have access to by using the row security list
        Dim l_CacheItem As New CacheItem(TaxPaymentID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }

        Dim EntitledClient_LI As New List(Of Integer?)

        If WebUID IsNot Nothing Then

            ' Collects the distinct CLIENTID values from the user's row security data; these are
            ' the client IDs whose rows the user may see.
            EntitledClient_LI = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

        End If

        If WebUID IsNot Nothing Then

            Dim LinqResult_EnumRow As IEnumerable(Of DataRow)

            Try
                ' A row is kept when its CLIENTID is Nothing or is in the entitled list. For
                ' example, with entitled IDs 5 and 7, rows with CLIENTID 5, 9 and Nothing keep the
                ' 5 and Nothing rows and drop the 9 row.
                LinqResult_EnumRow = From result In Me.MasterData
                                     Where (If(WebUID Is Nothing, True, If(result.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, True, EntitledClient_LI.Contains(result.Field(Of Integer?)(Fields.CLIENTID)))))
                                     Select result
            Catch exLinq As Exception
                Throw New Exception("Linq filtering exception for TaxPayment", exLinq)
            End Try

            ' CopyToDataTable throws when the sequence holds no rows, so an empty result uses
            ' Clone instead, which gives an empty table with the same columns.
            If LinqResult_EnumRow IsNot Nothing AndAlso LinqResult_EnumRow.Count > 0 Then
                l_CacheItem.MasterData = LinqResult_EnumRow.CopyToDataTable()
            Else
                l_CacheItem.MasterData = Me.MasterData.Clone()
            End If

        Else
            l_CacheItem.MasterData = Me.MasterData.Copy()
        End If


        Return l_CacheItem

    End Function

#End Region

End Class
End Namespace
