Imports System.Reflection
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.LogServices

Namespace ProjectAction.Editor
    Module SCREENDATA

#Region "Properties"

        Public Property CacheItem As CacheItem
        ''' <summary>
        ''' A combobox item that is Nothing does not fail IsValid; only a present but stale list
        ''' does.
        ''' </summary>
        Public Property OverrideAddedByUIDComboBox_CACHEITEM As CacheItem
        Public Property WorkflowActionIDComboBox_CACHEITEM As CacheItem

#End Region

#Region "Functions"

        ''' <summary>
        ''' Checks run in order: the screen record first, then each combobox list. The first stale
        ''' item found is cleared and False is returned, so later items stay unchecked until the
        ''' next call.
        ''' </summary>
        Public Function IsValid() As Boolean

            ' If the original cache item doesn't exist
            ' Then return false
            If CacheItem Is Nothing Then
                Return False

            ElseIf Not Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= Date.Now() Then
                ' If the original cache item has expired
                ' Then return false

                ' Also, explicitly free everthing otherwise
                ' it won't be gc'd until the screen collapses
                CacheItem = Nothing
                ' An expiry equal to the current time already counts as expired.
                Return False

            ElseIf OverrideAddedByUIDComboBox_CACHEITEM IsNot Nothing AndAlso
                (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(OverrideAddedByUIDComboBox_CACHEITEM.CacheItemID) Or
                OverrideAddedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now()) Then
                ' If the combobox cache item has expired
                ' Then return false

                ' Also, explicitly free everthing otherwise
                ' it won't be gc'd until the screen collapses
                OverrideAddedByUIDComboBox_CACHEITEM = Nothing
                Return False

            ElseIf WorkflowActionIDComboBox_CACHEITEM IsNot Nothing AndAlso
                (Not RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheExists(WorkflowActionIDComboBox_CACHEITEM.CacheItemID) Or
                WorkflowActionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now()) Then
                ' If the combobox cache item has expired
                ' Then return false

                ' Also, explicitly free everthing otherwise
                ' it won't be gc'd until the screen collapses
                WorkflowActionIDComboBox_CACHEITEM = Nothing
                Return False

            End If

            ' Everything hasn't expired
            ' Then return true
            Return True

        End Function

#End Region

    End Module

End Namespace
