' Holds module-wide cache handles for the screen's record data and for the lists behind the two
' yes/no combo boxes, and checks whether they are still usable. IsValid sets to Nothing the stale
' handle it finds.
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms

Namespace TaxReturn_OtherInfo.Editor
Module SCREENDATA

  Public Property CacheItem As CacheItem = Nothing

  Public Property OtherFileYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

  Public Property OtherInfoYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

  ''' <summary>
  ''' The record handle is required, but the combo handles are optional and pass when Nothing. The
  ''' check stops at the first stale handle, so later handles are not checked or cleared in that
  ''' call.
  ''' </summary>
  Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If

    ' An expiry equal to Date.Now already counts as expired, because Compare returns 0 and the
    ' test is <= 0.
    If Not RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
      CacheItem = Nothing
      Return False
    End If

    If OtherFileYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.YNAnswer.CacheExists(OtherFileYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(OtherFileYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
        OtherFileYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If OtherInfoYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.YNAnswer.CacheExists(OtherInfoYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(OtherInfoYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
        OtherInfoYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function

End Module
End Namespace
