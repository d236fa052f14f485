' Holds module-level cache references for the team-member details grid and its filter panel, plus
' a spawn parameters object. Each IsValid checks that a held CacheItem is present, still
' registered with its data-layer cache and not past its expiry. A stale item is cleared to
' Nothing, so later calls fail at the Nothing check until a new item is assigned. The filter check
' only looks at combo boxes whose permission type is ReadAccess. Because module properties are
' shared state, whatever one caller assigns is seen by every later IsValid call.
Namespace Client_TeamMember.Details

    Friend Module Grid_DATA
        Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Expiry uses &lt;=, so an item expiring exactly at Date.Now counts as stale. Since Or
        ''' does not short-circuit, ExpiryDateTime is read even when CacheExists returns False.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= Date.Now() Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module
    Friend Module FILTER_PANEL_DATA
        Public Property TeamMemberUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property NewTaxContactUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property NewAdminUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property NewSalesPersonUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False at the first combo box whose cache is missing or stale, so the caches
        ''' after it are not checked on that call. Combo boxes without ReadAccess are skipped and
        ''' cannot cause False.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
            If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadAccess Then
                If TeamMemberUID_CACHEITEM Is Nothing Then Return False
                ' The team-member filter is checked against DBUser_SimpleList, while the three
                ' other filters use DBUser_TeamRole.
                If Not Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or
                    TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    TeamMemberUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.NewTaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadAccess Then
                If NewTaxContactUID_CACHEITEM Is Nothing Then Return False
                If Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(NewTaxContactUID_CACHEITEM.CacheItemID) Or
                    NewTaxContactUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    NewTaxContactUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.NewAdminUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadAccess Then
                If NewAdminUID_CACHEITEM Is Nothing Then Return False
                If Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(NewAdminUID_CACHEITEM.CacheItemID) Or
                    NewAdminUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    NewAdminUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.NewSalesPersonUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadAccess Then
                If NewSalesPersonUID_CACHEITEM Is Nothing Then Return False
                If Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(NewSalesPersonUID_CACHEITEM.CacheItemID) Or
                    NewSalesPersonUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                    NewSalesPersonUID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            Return True
        End Function
    End Module


    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start as False, the same as the Boolean default, so a new instance carries no
        ''' spawn-call values.
        ''' </summary>
        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
