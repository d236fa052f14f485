' Keeps module-wide cache handles for the screen's data and its two combo-box lists; IsValid
' checks them before they are reused.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxInterest_US.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property Form1099YNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Only the main handle must be present; a Nothing combo handle passes. The first stale handle
    ''' found is cleared and False returned, so later handles are checked on the next call.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf Not Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        ElseIf Form1099YNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(Form1099YNAnswerIDComboBox_CACHEITEM.CacheItemID) Or Form1099YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            Form1099YNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        ElseIf TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace
