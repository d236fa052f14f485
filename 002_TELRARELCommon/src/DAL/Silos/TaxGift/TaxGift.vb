' Holds one cached TaxGift result, keyed by TaxGiftID, and can hand out a copy of it filtered by
' the client IDs a web user may see. It also provides a helper that empties a fixed set of gift
' and tax-return related caches after a delete, and the column names used to read the rows.
' ApplyLinq never alters the item it is called on; it builds a new CacheItem with the same cache
' metadata and a new DataTable.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports Microsoft.Data

Namespace DAL.Silos.TaxGift

    #Region "CacheExpiry"

    Public Class CacheExpiry

        ''' <summary>
        ''' Has no body, so a save leaves every cached list as it is, unlike a delete.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

        End Sub

        ''' <summary>
        ''' Empties the cache list of TaxGift itself and of each gift, tax-return question,
        ''' win-screen and TSJType usage list named here, so none of their cached results outlive a
        ''' delete.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            'expire all related caches
            DataLayer.TaxGift.CacheItemList.Clear()
            DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
            DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
            DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
            DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
            DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
            DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
            DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
            DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
            DataLayer.TaxReturn_Gift.CacheItemList.Clear()
            DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            DataLayer.TSJType_Usage.CacheItemList.Clear()

        End Sub

    End Class

    #End Region

    #Region "CacheItem"

    ''' <summary>
    ''' TaxGift Cache Item - a cached result
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CacheItem

        Inherits DAL.Framework.CacheItem

        #Region "Definitions"

        ''' <summary>
        ''' The key of the cached result; SQLParameters sends it as the TaxGiftID parameter.
        ''' </summary>
        Public Property TaxGiftID As Integer?

        #End Region

        #Region "SP Params"

        ''' <summary>
        ''' Builds a fresh list on each read, holding one Int input parameter, TaxGiftID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim p As New List(Of SqlClient.SqlParameter)

                p.Add(ParameterHelper.CreateParameter("TaxGiftID", SqlDbType.Int, ParameterDirection.Input, TaxGiftID))

                Return p
            End Get
        End Property

        ''' <summary>
        ''' Adds no filter values of its own; it returns a new list with the same parameters as
        ''' SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim p As New List(Of SqlClient.SqlParameter)

                p.AddRange(SQLParameters)

                Return p
            End Get
        End Property

        #End Region

        #Region "Constructors"

        Public Sub New()

            MyBase.New()

        End Sub

        Public Sub New(ByVal TaxGiftID As Integer?)

            Me.New()

            Me.TaxGiftID = TaxGiftID

        End Sub

        #End Region

        #Region "GetDropDownData"

        ''' <summary>
        ''' Apply Linq to TaxGift data
        ''' </summary>
        ''' <param name="WebUID"></param>
        ''' <remarks></remarks>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem

            ' Carries over the cache identity, expiry and max-rows flag, so the filtered result
            ' still describes the same cached query.
            Dim newCacheItem = New CacheItem(Me.TaxGiftID)
            With newCacheItem
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With


            ' do row level filtering first
            Dim RowSecurityClientIDs As List(Of Integer?) = New List(Of Integer?)

            If WebUID.HasValue Then
                ' Gets the client IDs the web user may see, with duplicates removed; without a
                ' WebUID the list stays empty and is not used.
                RowSecurityClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            ' apply row level security filter, if required
            If WebUID.HasValue Then
                Dim filteredDT As IEnumerable(Of DataRow)
                Try
                    ' Keeps a row if its CLIENTID is Nothing or is one of the allowed IDs. With
                    ' allowed IDs 3 and 5, rows with CLIENTID 3 or Nothing stay and a row with 4
                    ' is dropped.
                    filteredDT = From row In MasterData
                                 Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, RowSecurityClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                 Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxGift", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row passes the filter
                ' the result gets a schema-only Clone of MasterData instead.
                If filteredDT IsNot Nothing AndAlso filteredDT.Count > 0 Then
                    newCacheItem.MasterData = filteredDT.CopyToDataTable()
                Else
                    newCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' With no user to check, every row is returned, in a Copy the caller can change
                ' without touching the cached table.
                newCacheItem.MasterData = MasterData.Copy
            End If


            Return newCacheItem

        End Function

        #End Region

    End Class

    #End Region

    ''' <summary>
    ''' Field names
    ''' </summary>
    ''' <remarks></remarks>
    Public Module Fields

        ''' <summary>
        ''' Column names of the TaxGift result set; only CLIENTID is read here, by the row-security
        ''' filter.
        ''' </summary>
        Public CURRENCYID As String = "CURRENCYID"
        Public GIFTAMT As String = "GIFTAMT"
        Public GIFTDATE As String = "GIFTDATE"
        Public GIFTDESC As String = "GIFTDESC"
        Public GIFTTOFROMTEXT As String = "GIFTTOFROMTEXT"
        Public TAXGIFTID As String = "TAXGIFTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public GIFTREASONTEXT As String = "GIFTREASONTEXT"
        Public OTHERRELATIONSHIPTEXT As String = "OTHERRELATIONSHIPTEXT"
        Public TAXRELATIONSHIPID As String = "TAXRELATIONSHIPID"
        Public GIFTFULLNAME As String = "GIFTFULLNAME"
        Public USDGIFTAMT As String = "USDGIFTAMT"
        Public CLIENTID As String = "CLIENTID"
        Public TSJTYPEID As String = "TSJTYPEID"
        Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
        Public VERSIONNO As String = "VERSIONNO"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRELATIONSHIPID_ISOTHER As String = "TAXRELATIONSHIPID_ISOTHER"
        Public GIFTCORPTYPEID As String = "GIFTCORPTYPEID"
        Public COMPOSITEEXCHANGERATEDATETEXT As String = "COMPOSITEEXCHANGERATEDATETEXT"

    End Module

End Namespace
