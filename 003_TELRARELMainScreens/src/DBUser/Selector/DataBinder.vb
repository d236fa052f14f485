' Moves data between the spawn parameters, the shared Fields state and the user search results. On
' first load, Configuration.Refresh calls RefreshControls and RefreshTabFilters_MainTab, which
' reset fields and take the preselected user ID and the project, team role and active filters from
' the spawn parameters. Refresh_Grid then queries with those values and the search text, caches
' the result in Grid_DATA and fills the grid. At its end it clears HasFiltersChanged, which the
' search handler reads to decide whether to reload.
Imports TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security


Namespace DBUser.Selector
Public Class DataBinder

#Region " Private Variables "
    Private _cfg As Configuration

#End Region

#Region " Properties "
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "
    Public Sub New(config As Configuration)
        _cfg = config
        IsDirty = False
    End Sub

#End Region

#Region " Screen Fields "

    Public Sub Refresh_Grid()
        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()

            ' Filters_IsSelected returns False in every case, so the grid is hidden only when
            ' there is no user ID, no search text and IsDisplayOnLoad is False.
            If Not .DBUserID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected And Not _cfg.IsDisplayOnLoad Then
                'if no criteria entered, grid is invisible
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Invisibled
            Else
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                If .DBUserID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse _cfg.IsDisplayOnLoad Then

                    Grid_DATA.CacheItem = DataLayer.DBUser_Search.Get(.DBUserID, .Main_ProjectIDFilter, .Main_TeamRoleIDFilter, .SearchTextBox.Value, .Main_IsActiveFilter)

                    ' A failed search is raised as a ScreenDataException built from the cache
                    ' item, and the calling handler's catch passes it to SetAbortAndClose.
                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                    ' On first load with a preselected user, that row is selected and the current
                    ' row's display name is copied into the search box. With no current row, the
                    ' search text is cleared and the search handler runs. When that handler sees a
                    ' text or filter change, it reloads with the user ID cleared, so this branch
                    ' is not entered again.
                    If .DBUserID.HasValue AndAlso Not _cfg.IsInitialised Then
                        If .Grid.CurrentRow IsNot Nothing Then
                            .Grid.SelectRow(.DBUserID)
                            .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.DisplayName)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If
            .Grid.ApplyPermissionType()

            .HasFiltersChanged = False
        End With
    End Sub

#End Region

#Region "Tab Filters - Main Tab"

    Public Sub RefreshTabFilters_MainTab()
        Try
#Region " Project "
            With _cfg.Fields

                If Not _cfg.IsInitialised Then
                    .Main_ProjectIDFilter = Nothing
                    .Main_TeamRoleIDFilter = Nothing
                    .Main_IsActiveFilter = False
                End If

                ' Spawn values apply only while MainTab_IsInitialised is False; e.g.
                ' Main_ProjectID 5 with Main_IsActive Nothing gives ProjectIDFilter 5,
                ' TeamRoleIDFilter Nothing and IsActiveFilter False.
                If _cfg.SpawnParameters.Main_ProjectID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_ProjectIDFilter = _cfg.SpawnParameters.Main_ProjectID
                End If
                If _cfg.SpawnParameters.Main_TeamRoleID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_TeamRoleIDFilter = _cfg.SpawnParameters.Main_TeamRoleID
                End If
                If _cfg.SpawnParameters.Main_IsActive Is Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_IsActiveFilter = False
                End If
                If _cfg.SpawnParameters.Main_IsActive IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive.Value
                End If
            End With

#End Region
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Control Refresh"

    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True


            If Not _cfg.IsInitialised Then
                .DBUserID = Nothing
                .DisplayName = Nothing

                .SearchTextBox.Value = Nothing
            End If

            ' Unlike the resets above, this assignment runs on every call, so afterwards the user
            ' ID always matches the spawn parameters.
            .DBUserID = _cfg.SpawnParameters.DBUserID

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

#End Region

#Region "Utility Methods"
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
        End With
        Return False
    End Function
#End Region

End Class

End Namespace
