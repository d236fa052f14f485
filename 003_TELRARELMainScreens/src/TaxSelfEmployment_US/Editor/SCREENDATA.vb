Imports TELRAREL.Common.BusinessLogicLayer.DTO
Imports TELRAREL.Common.DAL.Framework

Imports TELRAREL.Common.DataLayer_DBConstants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TaxSelfEmployment_US.Editor

    Friend Module SCREENDATA

#Region "Screen Data Caching"

        ''' <summary>
        ''' Frequently read business case data that rarely changes, cached
        ''' to avoid reading the database every time the function is executed
        ''' <remarks>Validity of the cached data is checked in <see cref="SCREENDATA.IsValid"/></remarks>
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Frequently read lookup data, kept as a separate CacheItem to SCREENDATA.CacheItem
        ''' </summary>
        Public Property BusinessActivityAreaIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Frequently read lookup data, kept as a separate CacheItem to SCREENDATA.CacheItem
        ''' </summary>
        Public Property ExpenseYNAnswerIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Frequently read lookup data, kept as a separate CacheItem to SCREENDATA.CacheItem
        ''' </summary>
        Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Frequently read lookup data, kept as a separate CacheItem to SCREENDATA.CacheItem
        ''' </summary>
        Public Property UsedHomeYNAnswerIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Frequently read lookup data, kept as a separate CacheItem to SCREENDATA.CacheItem
        ''' </summary>
        Public Property BusinessActivityIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when the main item is present and current and every lookup item that
        ''' is set is current; the stale item found is cleared before False is returned.
        ''' </summary>
        Public Function IsValid() As Boolean
            ' A missing main item fails validation without checking or clearing any lookup item.
            If SCREENDATA.CacheItem Is Nothing Then Return False
            ' Or does not short-circuit, so CacheExists is called even when the expiry has already
            ' passed; an item expiring exactly now counts as expired.
            If Not RENNONOR.DataLayer.TaxSelfEmployment.CacheExists(SCREENDATA.CacheItem.CacheItemID) Or SCREENDATA.CacheItem.ExpiryDateTime <= DateTime.Now Then
                SCREENDATA.CacheItem = Nothing
                Return False
            End If
            ' A lookup item left as Nothing is skipped, not a failure. Checks stop at the first
            ' stale item, so later stale items stay until the next call.
            If SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM IsNot Nothing Then
                If Not (RENNONOR.DataLayer.BusinessActivityArea.CacheExists(SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM.CacheItemID)) Or SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If Not (RENNONOR.DataLayer.YNAnswer.CacheExists(SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If SCREENDATA.TSJTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not (RENNONOR.DataLayer.TSJType.CacheExists(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.CacheItemID)) Or SCREENDATA.TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                ' Both answer lookups are checked against the same YNAnswer cache, but each is
                ' cleared on its own.
                If Not (RENNONOR.DataLayer.YNAnswer.CacheExists(SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM.CacheItemID)) Or SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If SCREENDATA.BusinessActivityIDComboBox_CACHEITEM IsNot Nothing Then
                If Not (RENNONOR.DataLayer.BusinessActivity.CacheExists(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.CacheItemID)) Or SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

#End Region

    End Module

End Namespace
