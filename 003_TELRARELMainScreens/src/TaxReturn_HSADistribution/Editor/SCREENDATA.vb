Option Explicit On
Option Infer Off
Option Strict On
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Settings


Namespace TaxReturn_HSADistribution.Editor


''' <summary>
''' Being a module, these cache items are shared process-wide rather than held per form instance.
''' </summary>
Module SCREENDATA

#Region "Public Methods"

  ''' -----------------------------------------------------------------------------
  ''' Function:  IsValid
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Confirms the cache items are valid
  ''' </summary>
  ''' <returns><c>true</c> if this instance is valid; otherwise, <c>false</c>.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function IsValid() As Boolean

    'CACHE ITEMS
    Dim cacheExists As Boolean

    ' TaxReturn_HSADistribution (API)
    If SCREENDATA.CacheItem Is Nothing Then Return False
    cacheExists = RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheExists(SCREENDATA.CacheItem.CacheItemID)
    ' A missing or expired item is dropped so the next load fetches it again. Either case makes
    ' the whole check False.
    If Not cacheExists Or SCREENDATA.CacheItem.ExpiryDateTime <= Date.Now Then
      SCREENDATA.CacheItem = Nothing
      Return False
    End If

    ' HSADistributionYNAnswerIDComboBox_CACHEITEM (YNAnswer API)

    If SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
      cacheExists = RENNONOR.DataLayer.YNAnswer.CacheExists(SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM.CacheItemID)
      If Not cacheExists Or SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        SCREENDATA.HSADistributionYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If


    Return True

  End Function

#End Region

#Region "Screen Data"

  ' This contains data read using TaxReturn_HSADistribution.Get
  Public Property CacheItem As CacheItem

  ' This contains the results from the YNAnswer read using YNAnswer.Get
  Public Property HSADistributionYNAnswerIDComboBox_CACHEITEM As CacheItem

#End Region

End Module

End Namespace
