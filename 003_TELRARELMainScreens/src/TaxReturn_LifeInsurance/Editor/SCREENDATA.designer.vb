Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_LifeInsurance.Editor

Module SCREENDATA
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property LifeInsuranceTypeIDComboBox_CACHEITEM As CacheItem
    Public Property LifeInsuranceYNAnswerIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then

            Return False

        ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheExists(CacheItem.CacheItemID) Or
               CacheItem.ExpiryDateTime <= Date.Now Then

            CacheItem = Nothing
            Return False

        ElseIf LifeInsuranceTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.LifeInsuranceType.CacheExists(LifeInsuranceTypeIDComboBox_CACHEITEM.CacheItemID) Or
               LifeInsuranceTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then

            LifeInsuranceTypeIDComboBox_CACHEITEM = Nothing
            Return False

        ElseIf LifeInsuranceYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.CacheExists(LifeInsuranceYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or
               LifeInsuranceYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then

            LifeInsuranceYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False

        Else
            Return True
        End If

    End Function

End Module

End Namespace
