Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Client.Selector
    ''' <summary>
    ''' Loads the client search grid, as the TDO submission selector does.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' Cleared in the constructor and again at the end of RefreshControls; nothing in this
        ''' class ever sets it to True.
        ''' </summary>
        Property IsDirty As Boolean = False
        Private ReadOnly _cfg As Selector.Configuration

        Sub New(configuration As Selector.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Searches only with a preset client or search text; "active only" comes from the caller.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                ' Permissions are reset first so that no state from an earlier call carries over.
                ' The type chosen below only takes effect at ApplyPermissionType.
                .Grid.ControlPermissions.ResetState()
                ' With neither a preset client nor search text there is nothing to search by, so
                ' the grid is disabled and emptied without a data call.
                If Not .ClientID.HasValue AndAlso .SearchTextBox.Value Is Nothing Then
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
                    .Grid.Clear()
                Else
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    ' The result is kept in Grid_DATA.CacheItem, and the grid is filled from its
                    ' Data.
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.Client_Search.Get(.SearchTextBox.Value, .ClientID, .Main_IsActiveFilter)
                    ' Throwing here skips ApplyPermissionType, so the Enabled type set above is
                    ' not applied.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                    ' On first load with a preset client, its row is selected and its name shown.
                    If .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
                        ' No current row after the refresh means the preset client was not found.
                        ' The text is then cleared and the handler shared by the Validated and
                        ' Enter events runs again.
                        If .Grid.CurrentRow(False) IsNot Nothing Then
                            .Grid.SelectRow(.ClientID.Value)
                            .SearchTextBox.Value = .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientName)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If

                .Grid.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while the fields below are assigned, so those assignments
                ' do not fire their handlers.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                If Not _cfg.IsInitialised Then
                    .ClientName = Nothing
                    .ClientID = Nothing
                    .SearchTextBox.Value = Nothing
                End If
                ' ClientID is taken from the spawn parameters on every call, both before and after
                ' initialisation. A missing Main_IsActive becomes False.
                .ClientID = _cfg.SpawnParameters.ClientID
                .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive.GetValueOrDefault
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub
    End Class
End Namespace
