#Region " Imports "

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos.DBUser_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxAuthority
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Types
Imports TELRAREL.Common.DAL.Silos.ProjectType_SimpleList
Imports TELRAREL.Common.DAL.Silos.Client_Search
Imports TELRAREL.Main.Screens.Project_AtRisk.List.Fields

#End Region

Namespace Project_AtRisk.List


    ''' <summary>
    ''' Loads the at-risk project grid and its filter panel, and puts back rows that failed to save
    ''' on the previous attempt.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()

            With _cfg.Fields

                Try

                    Grid_DATA.CacheItem = RENNONOR.Datalayer.Project_AtRiskList.Get(.AssignedToUIDFilterComboBox.SelectedValue, .ClientID, .ProjectTypeIDFilterComboBox.SelectedValue, .TaxAuthorityIDFilterComboBox.SelectedValue)

                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    ' Permissions are set before RefreshGrid binds the table below.
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

                    REM If there is table data, do our final processing before databinding
                    Dim _dt As DataTable = Grid_DATA.CacheItem.Data

                    REM Add Error Flag Columns to the datatable so that we can track items with changes
                    _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' The flag columns are added before the error rows are restored, so their
                    ' ItemArrays line up with this table. Existing rows take each column's
                    ' DefaultValue. Columns.Add throws if a name already exists in the table.
                    _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    REM Process any error data
                    If .Grid.ErrorData IsNot Nothing Then
                        Dim lstErrorWarnings As List(Of String) = New List(Of String)
                        For Each _row As DataRow In .Grid.ErrorData.Rows
                            ' A null ProjectID marks a row that was never saved, so it has no
                            ' reloaded row to match and is added as new.
                            Dim pkValue As Int32? = _row.Field(Of Int32?)(Fields.Grid_Columns.ProjectID.ColumnName)
                            If pkValue.HasValue Then
                                ' Error rows are matched to reloaded rows by ProjectID. A row
                                ' missing from the reload cannot be shown and is collected for the
                                ' message instead.
                                Dim rdr = From row As DataRow In _dt.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ProjectID.ColumnName) = pkValue Select row

                                If rdr.Any() = False Then
                                    Dim currErrText As String = _row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the error text from the first "*" onwards is listed,
                                    ' headed by the ProjectID.
                                    lstErrorWarnings.Add($"{Fields.Grid_Columns.ProjectID.ColumnName}: {pkValue}{vbCrLf}{currErrText.Substring(currErrText.IndexOf("*"c)) & vbCrLf}" & "")
                                Else
                                    Dim index = _dt.Rows.IndexOf(rdr(0))
                                    ' ItemArray copies values by column position, so the error
                                    ' rows must have the same column layout as this table,
                                    ' including the five flag columns added above. The saved
                                    ' values, flags and error text replace the freshly loaded row.
                                    _dt.Rows(index).ItemArray = _row.ItemArray
                                End If
                            Else
                                REM New Row...can always insert...reference the PK colums
                                Dim newrow = _dt.NewRow
                                newrow.ItemArray = _row.ItemArray
                                ' Unsaved rows go to the top of the grid, in reverse order of the
                                ' error data.
                                _dt.Rows.InsertAt(newrow, 0)
                            End If
                        Next
                        ' This lists only the rows that could not be placed. The error button is
                        ' still shown if any other row was restored.
                        If lstErrorWarnings.Count > 0 Then
                            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & $"{String.Join(vbCrLf, lstErrorWarnings.ToArray)}")
                        End If

                        REM If only some of the error data imported successfully into the grid from where we left off, display the error button
                        If .Grid.ErrorData.Rows.Count > lstErrorWarnings.Count Then
                            REM Make the bound .ERRORBUTTON column visible
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            REM Hide the bound .ERRORBUTTON column
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        End If
                        REM We are now dirty if we have grid error data
                        .Grid.IsDirty = True
                    Else
                        REM The grid has not come back with any error data...
                        REM Hide the error column...required if you exit and moved back to the screen
                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        REM The data have been just loaded...we are not dirty at this point
                        .Grid.IsDirty = False
                    End If

                    REM Reset the error data to nothing as it is no longer required and prevent unnecessary error processing at validation time
                    .Grid.ErrorData = Nothing

                    REM Now that permissions are set, it is safe to refresh the grid
                    .Grid.RefreshGrid(_dt)

                    REM Set the permissions so that the toolstrip items appear / disappear as required
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)

                Finally

                    ' This runs after success as well as failure, so an abort flag set before this
                    ' call also closes the screen.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If

                End Try

            End With

        End Sub

        Public Sub RefreshMainFilters()

            With _cfg.Fields

                REM We are initialising the filter fields to the database defaults
                WFSV.IsSuppressEvents = True

                ' Existing filter values are kept while the screen is already initialised, so a
                ' refresh keeps the user's selection.
                If Not _cfg.IsInitialised Then
                    REM This is the first entry into the screen's list mode (or first entry after screen navigation to another module) so clear the filters
                    _cfg.Fields.AssignedToUIDFilterComboBox.SelectedValue = Nothing
                    _cfg.Fields.ClientID = Nothing
                    _cfg.Fields.TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                    _cfg.Fields.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
                End If

                ' A failed lookup throws ScreenDataException to the caller. Nothing in this method
                ' catches it.
                FILTER_PANEL_DATA.AssignedToUID_CACHEITEM = RENNONOR.Datalayer.DBUser_SimpleList.Get()
                If Not FILTER_PANEL_DATA.AssignedToUID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssignedToUID_CACHEITEM)
                End If
                .AssignedToUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssignedToUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.Datalayer.TaxAuthority.Get()
                If Not FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM)
                End If
                .TaxAuthorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Data, DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)

                FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = RENNONOR.Datalayer.ProjectType_SimpleList.Get()
                If Not FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM)
                End If
                .ProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data, DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)

                ' The client filter holds only an ID, so its display name is looked up after the
                ' lists are loaded.
                ClientIDFilterSelector_SetDisplayValue()

                WFSV.IsSuppressEvents = False

                REM Enable Disable the Filter button depending on the validity of the filter values
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

            End With

        End Sub

        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields
            End With

            ' No filter is required, so the filter button is always enabled.
            Return True

        End Function

        Public Sub ClientIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                ' No ClientID means no lookup, and the selector is cleared.
                If .ClientID.HasValue Then

                    Dim _CACHEITEM = RENNONOR.Datalayer.Client_Search.Get(Nothing, .ClientID, False)
                    If Not _CACHEITEM.Success Then
                        Throw New ScreenDataException(_CACHEITEM)
                    End If

                    ' A client ID with no matching row clears the display value rather than
                    ' showing a stale name.
                    If Not _CACHEITEM.IsEmpty Then
                        .ClientIDFilterSelector.Value = _CACHEITEM.Data.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME)
                    Else
                        .ClientIDFilterSelector.Value = Nothing
                    End If

                Else

                    .ClientIDFilterSelector.Value = Nothing

                End If

            End With

        End Sub

    End Class

End Namespace
