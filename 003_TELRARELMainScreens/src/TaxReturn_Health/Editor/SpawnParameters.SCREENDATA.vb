Imports RalnoRo.WinForms.Controls
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_Health.Editor
''' <summary>
''' Module members are shared by every open instance of this editor. Loading one editor replaces the
''' cache items another editor holds.
''' </summary>
Module SCREENDATA

#Region "CacheItems"
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property HealthYNAnswerIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
#End Region


#Region " Screen Data Functions"

    ''' <summary>
    ''' Returns False if the main cache is missing, gone from the store, or expired. An expired item
    ''' is reset to Nothing so that it will be fetched again. A Nothing options cache does not count
    ''' as invalid.
    ''' </summary>
    Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        'Check to see if the cache exists and hasn't expired
        If Not RENNONOR.DataLayer.TaxReturn_Health.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            'if not then reset to new (data will reload on ShowCriteria)
            CacheItem = Nothing
            Return False
        End If


        'Check to see if the cache exists and hasn't expired
        If HealthYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(HealthYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or HealthYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            'if not then reset to new (data will reload on ShowCriteria)
            HealthYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If


        Return True
    End Function

#End Region

End Module
End Namespace
