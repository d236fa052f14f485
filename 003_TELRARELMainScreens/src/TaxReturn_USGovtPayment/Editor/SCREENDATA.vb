Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USGovtPayment.Editor
''' <summary>
''' This module is used to create a temporary context for caching screen data (reducing load)
''' </summary>
Friend Module SCREENDATA

#Region " Public Property CacheItem As clsDataAccess.CacheItem "
  ''' <summary>
  ''' Cached data for screen BOUND fields 
  ''' </summary>
  Public Property CacheItem As DAL.Framework.CacheItem
#End Region
#Region " Public Property USGovtPaymentYNAnswerIDComboBox_CACHEITEM as clsDataAccess.CACHEITEM "
    ''' <summary>
    ''' Lookup item for the Yes/No combo. IsValid checks it only when it is not Nothing.
    ''' </summary>
    Public Property USGovtPaymentYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem
#End Region

#Region " Public Function IsValid() As Boolean "
  ''' <summary>
  ''' Check all the ScreenData is valid
  ''' </summary>
  ''' <remarks>If So we do not need to re-load from the database</remarks>
  Public Function IsValid() As Boolean

        ' is CacheItem empty
        If CacheItem Is Nothing Then Return False

        ' is CacheItem valid ?  
        If Not RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Dropping an evicted or expired item makes the next IsValid return False at once, and
            ' Refresh reloads.
            CacheItem = Nothing
            Return False
        End If

        If USGovtPaymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(USGovtPaymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USGovtPaymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            ' Same rule for the lookup item: a missing or expired lookup forces a reload.
            USGovtPaymentYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        ' True only when the main item is present and current, and the lookup item is absent or
        ' current.
        Return True


    End Function
#End Region

End Module
End Namespace
