' Keeps module-wide cache-item references for the client price editor screen, plus an IsValid
' function that reports whether they can still be used. The properties belong to a module, so
' every caller that sets or reads them sees the same values. IsValid checks the main item first
' and then each combo-box item in a fixed order. It clears the first stale item it finds.
Imports TELRAREL.Common

Namespace ClientPrice.Editor
    Module SCREENDATA

#Region " Properties "

#Region " CacheItems "
        ''' <summary>
        ''' Required: when this is Nothing, IsValid returns False without looking at the combo-box
        ''' items.
        ''' </summary>
        Public Property CacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' This and the other combo-box items below are optional, and IsValid skips any that are
        ''' Nothing.
        ''' </summary>
        Public Property ProjectComplexityIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        Public Property ProjectTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        Public Property TaxYearFromComboBox_CACHEITEM As DAL.Framework.CacheItem

        Public Property TaxYearToComboBox_CACHEITEM As DAL.Framework.CacheItem

        Public Property EngagementLetterIDComboBox_CACHEITEM As DAL.Framework.CacheItem

#End Region


#End Region


        ''' <summary>
        ''' Returns True only when the main item is set and every non-null item still exists in its
        ''' own data-layer cache and expires later than Date.Now. It stops at the first failure, so
        ''' items after that one are neither checked nor cleared on that call.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' The <= test counts an item whose expiry equals the current time as expired. Setting
            ' CacheItem to Nothing makes every later call fail at the first check until the
            ' property is assigned again.
            If Common.Helpers.RENNONOR.DataLayer.[ClientPrice].CacheExists(CacheItem.CacheItemID) = False _
              OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            If Not (ProjectComplexityIDComboBox_CACHEITEM Is Nothing) Then
                If Common.Helpers.RENNONOR.DataLayer.[ProjectComplexity].CacheExists(ProjectComplexityIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse ProjectComplexityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProjectComplexityIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If Not (ProjectTypeIDComboBox_CACHEITEM Is Nothing) Then
                If Common.Helpers.RENNONOR.DataLayer.[ProjectType_SimpleList].CacheExists(ProjectTypeIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse ProjectTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProjectTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If Not (TaxYearFromComboBox_CACHEITEM Is Nothing) Then
                If Common.Helpers.RENNONOR.DataLayer.[CalendarYear].CacheExists(TaxYearFromComboBox_CACHEITEM.CacheItemID) = False _
                OrElse TaxYearFromComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TaxYearFromComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' Both tax-year items are checked against the same CalendarYear cache, so each is
            ' tested separately by its own ID.
            If Not (TaxYearToComboBox_CACHEITEM Is Nothing) Then
                If Common.Helpers.RENNONOR.DataLayer.[CalendarYear].CacheExists(TaxYearToComboBox_CACHEITEM.CacheItemID) = False _
                OrElse TaxYearToComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TaxYearToComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If Not (EngagementLetterIDComboBox_CACHEITEM Is Nothing) Then
                If Common.Helpers.RENNONOR.DataLayer.[EngagementLetter_SimpleList].CacheExists(EngagementLetterIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse EngagementLetterIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    EngagementLetterIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            Return True
        End Function

    End Module
End Namespace
