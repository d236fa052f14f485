Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace ChangeLog.List
''' <summary>
''' Keeps one cache item per change-log list filter (process root, change-log type, added-by user)
''' and checks that each is still usable. The three items are module-level, so every screen in the
''' process shares the same state. A parent screen assigns the items and calls IsValid with its
''' Fields. IsValid checks the filters in a fixed order and clears any stale item to Nothing, so
''' later calls report it missing until it is assigned again.
''' </summary>
Module FILTER_PANEL_DATA

#Region "Module Fields"
    ''' <summary>
    ''' Set by outside code; IsValid only reads these items or clears them.
    ''' </summary>
    Public Property ProcRootID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property ChangeLogTypeID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property AddedByUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
#End Region

#Region "IsValid Method (for use by parent screen to validate the cache items in fields)"
    ''' <summary>
    ''' Returns False at the first missing or stale list, so later items are not checked or cleared
    ''' in that call. A filter whose combo lacks Execute permission is skipped, so its item may be
    ''' Nothing.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

        'Check = ProcRootID
        If fields.ProcRootIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Execute Then
            ' Nothing means the item was never assigned or was cleared by an earlier failed check.
            If ProcRootID_CACHEITEM Is Nothing Then
                Return False
            ElseIf TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBChangeLogKey.CacheExists(ProcRootID_CACHEITEM.CacheItemID) = False OrElse ProcRootID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' An item is stale if its cache entry is gone or its expiry is at or before now;
                ' an expiry of exactly the current time fails.
                ProcRootID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'Check = ChangeLogTypeID
        If fields.ChangeLogTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Execute Then
            If ChangeLogTypeID_CACHEITEM Is Nothing Then
                Return False
            ElseIf TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLogType.CacheExists(ChangeLogTypeID_CACHEITEM.CacheItemID) = False OrElse ChangeLogTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' Same staleness rule, checked against the change-log type cache.
                ChangeLogTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'Check = AddedByUID
        If fields.AddedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Execute Then
            If AddedByUID_CACHEITEM Is Nothing Then
                Return False
            ElseIf TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AddedByUID_CACHEITEM.CacheItemID) = False OrElse AddedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' Same staleness rule, checked against the simple user-list cache.
                AddedByUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' If no combo has Execute permission, this returns True even when all three items are
        ' Nothing.
        Return True

    End Function
#End Region

End Module
End Namespace
