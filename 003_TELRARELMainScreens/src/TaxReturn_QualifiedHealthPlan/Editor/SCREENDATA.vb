' Holds the cache items shared by the editor's DataBinder: the tax return row and one YNAnswer
' lookup per combo box. IsValid checks them in order and returns False at the first one that is
' gone from the cache or expired, clearing that item. A combo item that is Nothing passes the
' check, but a missing main item fails.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_QualifiedHealthPlan.Editor

  Module SCREENDATA

    Property CacheItem As CacheItem
    Property QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM As CacheItem
    Property QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Now Then
        CacheItem = Nothing
        Return False
      ElseIf QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Now) Then
        QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      ElseIf QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (RENNONOR.DataLayer.YNAnswer.CacheExists(QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False Or QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Now) Then
        QualifiedHealthPlanYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      Else
        Return True
      End If
    End Function

  End Module

End Namespace
