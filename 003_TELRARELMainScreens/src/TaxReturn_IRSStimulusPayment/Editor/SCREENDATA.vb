' Keeps, for the whole assembly, the cache entry of the stimulus payment screen and one entry for
' each of its four yes/no combo boxes, and checks whether they are still usable. IsValid requires
' the screen entry and clears any entry that is gone from its cache or expired, returning False at
' the first such entry.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TaxReturn_IRSStimulusPayment.Editor
''' <summary>
''' Module members are shared, so there is one copy of these entries per application domain, seen by
''' every screen instance.
''' </summary>
Friend Module SCREENDATA

    ' Global variable for this screen's CacheItem.
    Public Property CacheItem As CacheItem = Nothing

    ' Global variable for specific ComboBox's for this screen.

    Public Property IRSNotice1444YNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

    Public Property IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

    Public Property IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

    Public Property IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

    ''' <summary>
    ''' A combo entry that is Nothing passes; only a set entry that is gone or expired fails, and
    ''' because checking stops at the first failure, a later stale entry stays set until a further
    ''' call.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An expiry equal to the current time counts as expired: an entry expiring at 10:00:00 and
        ' checked at 10:00:00 fails.
        If Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheExists(CacheItem.CacheItemID) = False _
                    OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Clearing the entry makes every later call fail at the Nothing check until a new
            ' entry is stored.
            CacheItem = Nothing
            Return False
        End If

        ' Combo entries are checked against the YNAnswer cache rather than the screen's own cache.
        If IRSNotice1444YNAnswerIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(IRSNotice1444YNAnswerIDComboBox_CACHEITEM.CacheItemID) = False _
                        OrElse IRSNotice1444YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            IRSNotice1444YNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False _
                        OrElse IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False _
                        OrElse IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False _
                        OrElse IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
