' Loads the selector's data. RefreshControls seeds Fields from the spawn parameters on first show.
' Refresh_Grid decides whether the grid may search, runs the tax return search and fills the grid.
' A failed search is thrown as ScreenDataException for the calling handler to turn into an abort.
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn.Selector
    Public Class DataBinder
        Property IsDirty As Boolean = False
        Private ReadOnly _cfg As Selector.Configuration

        Sub New(configuration As Selector.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        Public Sub Refresh_Grid()
            'First check if all the required data for grid search is available
            With _cfg.Fields
                ' Reset the runtime permissions first
                .Grid.ControlPermissions.ResetState()
                ' With no ID, no search text and no display-on-load request, the grid is disabled
                ' and no search is made. For example, opening with an empty box and no spawned ID
                ' shows a disabled, empty grid.
                If Not .TaxReturnID.HasValue And
                   .SearchTextBox.Value Is Nothing And
                   Not _cfg.IsDisplayOnLoad Then
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
                Else
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    If .TaxReturnID.HasValue OrElse
                    .SearchTextBox.Value IsNot Nothing OrElse
                    _cfg.IsInitialised OrElse
                    _cfg.IsDisplayOnLoad Then
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturn_Search.Get(.TaxReturnID, .SearchTextBox.Value)
                        If Not Grid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                        End If
                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                        ' On first load with a spawned ID, the matching row is selected and its
                        ' name is shown in the search box. If the search left no current row, the
                        ' box is emptied and the search handler drops the ID, then reloads if the
                        ' box reports changed text.
                        If .TaxReturnID.HasValue AndAlso Not _cfg.IsInitialised Then
                            If .Grid.CurrentRow(False) IsNot Nothing Then
                                .Grid.SelectRow(.TaxReturnID.Value)
                                .SearchTextBox.Value = .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TaxReturnFullName)
                            Else
                                .SearchTextBox.Value = Nothing
                                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                            End If
                        End If
                    End If
                End If

                .Grid.ApplyPermissionType()
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                If Not _cfg.IsInitialised Then
                    .TaxReturnFullName = Nothing
                    .TaxReturnID = Nothing
                    .SearchTextBox.Value = Nothing
                End If
                ' The spawned ID is copied in on every call, after the first-load clearing.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub
    End Class
End Namespace
