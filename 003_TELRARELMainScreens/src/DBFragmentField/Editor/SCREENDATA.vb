' Holds the loaded record and the combo-box list in module-level properties shared by every
' caller, and checks whether they are still usable.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DBFragmentField.Editor
    Module SCREENDATA

#Region "ScreenData"

#Region "Main"

        Public Property CacheItem As CacheItem

#End Region

#Region "ScreenControlIDComboBox"

        Public Property ScreenControlIDComboBox_CACHEITEM As CacheItem

#End Region

        ''' <summary>
        ''' Returns False when there is no main item. It also returns False, clearing the item, when
        ''' either cached item is gone from its data-layer cache or expires at or before the current
        ''' time. The combo list is checked only if present.
        ''' </summary>
        Public Function IsValid() As Boolean
#Region "Main"

            If CacheItem Is Nothing Then Return False

            If RENNONOR.DataLayer.DBFragmentField.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

#End Region

#Region "ScreenControlIDComboBox"

            If ScreenControlIDComboBox_CACHEITEM IsNot Nothing Then
                If RENNONOR.DataLayer.DBScreenControl.CacheExists(ScreenControlIDComboBox_CACHEITEM.CacheItemID) = False OrElse ScreenControlIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ScreenControlIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

#End Region
            Return True
        End Function

#End Region

    End Module
End Namespace
