' Keeps the filter panel's two cached lookup entries and checks, for each filter combo box the
' user can edit, that its entry still exists in the data layer and has not expired. A failing
' entry is cleared, so it must be reloaded before IsValid can return True.
Imports TELRAREL.Main.Screens.ServiceLineRole.List
Imports TELRAREL.Main.Core

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Core
Imports TELRAREL.Common.DAL.Definitions

Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace ServiceLineRole.List


    Public Class SpawnParameters

        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

    ''' <summary>
    ''' The cache items are module-level properties, so one value of each is shared by every caller
    ''' of this module.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        Public Property ServiceLineID_CACHEITEM As CacheItem
        Public Property TeamRoleID_CACHEITEM As CacheItem


        ''' <summary>
        ''' Stops at the first failing combo box, so the team role entry is not checked when the
        ''' service line entry fails; a combo box that is not READ_WRITE is skipped entirely.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            Dim _true As Boolean = True
            Dim _false As Boolean = False

            If fields.ServiceLineIDFilterComboBox.ControlPermissions.CurrentPermissionType = _
                PermissionType.READ_WRITE Then

                If ServiceLineID_CACHEITEM Is Nothing Then
                    Return _false
                ElseIf Not DataLayer.ServiceLine.CacheExists(ServiceLineID_CACHEITEM.CacheItemID) _
                        Or Date.Compare(ServiceLineID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ' Date.Compare <= 0 treats an expiry equal to Date.Now as already expired, and
                    ' Or evaluates both tests even when the first is already True.
                    ServiceLineID_CACHEITEM = Nothing
                    Return _false
                End If

            End If

            If fields.TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = _
                PermissionType.READ_WRITE Then

                If TeamRoleID_CACHEITEM Is Nothing Then
                    Return _false
                ElseIf Not DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) _
                        Or Date.Compare(TeamRoleID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    TeamRoleID_CACHEITEM = Nothing
                    Return _false
                End If

            End If

            Return _true

        End Function


    End Module



End Namespace
