' Checks that the cached lookup lists behind the question list's filter combos are still usable,
' but only for a combo restricted to its available list values. A missing or stale entry makes
' IsValid return False, and a stale one is also cleared from the module's shared property.
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace QuestionScreen.List
Friend Module FILTER_PANEL_DATA

   Public Property QuestionID_CACHEITEM As Common.DAL.Framework.CacheItem
   Public Property WinScreenID_CACHEITEM As Common.DAL.Framework.CacheItem

   ' *
   ' * Get the data validity
   ' *
   ' --------------------------------------------------------------------------------
   Public Function IsValid(fields As Fields) As Boolean

      If fields.QuestionIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.SelectListAvailableValuesOnly Then

         If QuestionID_CACHEITEM Is Nothing Then
            Return False
         ElseIf Not DataLayer.QuestionSet.CacheExists(QuestionID_CACHEITEM.CacheItemID) Or Date.Compare(QuestionID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
            QuestionID_CACHEITEM = Nothing
            Return False
         End If

      End If

      If fields.WinScreenIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.SelectListAvailableValuesOnly Then

         If WinScreenID_CACHEITEM Is Nothing Then
            Return False
         ElseIf Not DataLayer.WinScreen.CacheExists(WinScreenID_CACHEITEM.CacheItemID) Or Date.Compare(WinScreenID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
            WinScreenID_CACHEITEM = Nothing
            Return False
         End If

      End If

      Return True

   End Function

End Module
End Namespace
