' Moves data between the data layer and the screen fields held in a Configuration. RefreshControls
' resets fields on first load, takes the tax return ID from the spawn parameters, loads that
' single tax return row into SCREENDATA.CacheItem through LoadScreenData and copies its flags into
' fields. RefreshTabFilters_MainTab fills the property filter combo. Refresh_Grid reads that
' combo's selected value, so its results depend on the filter having been refreshed first.
' WFSV.IsSuppressEvents is raised around programmatic field changes, and failures in the grid and
' filter refreshes go to _cfg.SetAbortAndClose and MainForm.ScreenCriticalError instead of being
' rethrown.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Silos = TELRAREL.Common.DAL.Silos

Namespace TaxReturn_PropertyImprovement.Editor
Public Class DataBinder

#Region " Fields "
    ''' <summary>
    ''' Shared screen state: the field set, spawn parameters, and the initialised and abort flags
    ''' that every method here reads.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region


#Region " Properties "
    ''' <summary>
    ''' Cleared by the constructor and at the end of each completed RefreshControls.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region


#Region " Constructor "
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub
#End Region


#Region " Load data "

    ''' <summary>
    ''' With a TaxReturnID, fetches the tax return and demands success and exactly one row. Without
    ''' one, it clears the cache item, and the callers then skip every read from it.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .TaxReturnID.HasValue Then
                Dim CacheItem = RENNONOR.DataLayer.TaxReturn_PropertyImprovement.Get(.TaxReturnID, Nothing)
                ' A failed call and a result that is not exactly one row raise separately built
                ' exceptions, so the row count is only checked on a successful call.
                If Not CacheItem.Success Then Throw New ScreenDataException(CacheItem, False, False)
                If Not CacheItem.IsSingleRow Then Throw New ScreenDataException(CacheItem, True, False)

                ' A row whose own TaxReturnID column is null is also rejected, so
                ' SCREENDATA.CacheItem is only replaced once all three checks pass.
                Dim CacheItem_TaxReturnID = CacheItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_PropertyImprovement.Fields.TAXRETURNID)
                If Not CacheItem_TaxReturnID.HasValue Then Throw New ScreenDataException(String.Format("{0} filtering results for 'Main_TaxPropertyIDFilterComboBox': 'TaxReturnID' is NULL", "An error occurred while"), False, True, Nothing, CacheItem.ParameterText)
                SCREENDATA.CacheItem = CacheItem

            Else
                SCREENDATA.CacheItem = Nothing

            End If


        End With
    End Sub

#End Region


#Region " Refresh "

    ''' <summary>
    ''' Each call reloads the screen row. Only the first call, before the configuration is
    ''' initialised, resets the fields and applies the spawn parameters. Later calls keep the
    ''' current TaxReturnID.
    ''' </summary>
    Public Sub RefreshControls()        'will be called after data is refreshed and sets the controls to whatever is in the memory

        With _cfg.Fields

            WFSV.IsSuppressEvents = True
            If Not _cfg.IsInitialised Then
                ' here we set the initial value of fields and/or initial filters
                .HasTaxPropertyImprovement = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False

                ' set from spawn parameters
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' Load screen Data
            Try
                ' If the load fails, event suppression is lifted before rethrowing, so a failed
                ' load does not leave events switched off.
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try


            ' An abort requested elsewhere stops the refresh before any field is set from the
            ' cache item.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' set values
            If .TaxReturnID.HasValue Then .HasTaxPropertyImprovement = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_PropertyImprovement.Fields.HASTAXPROPERTYIMPROVEMENT, True)
            ' Each flag is guarded by HasValue because the cache item is Nothing without a
            ' TaxReturnID. In that case the flags keep their earlier values, which is False on
            ' first load.
            If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_PropertyImprovement.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_PropertyImprovement.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            WFSV.IsSuppressEvents = False

            ' The fields now match stored data, so the screen counts as unchanged.
            IsDirty = False
        End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Loads the improvement list for the selected property and tax return, adds bookkeeping
    ''' columns, and merges any pending error rows kept from a failed save. It then binds the grid
    ''' and sets permissions from whether a tax return is known.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            ' Refresh Grid
            Try
                If .TaxReturnID.HasValue Then
                    ' The selected property comes from the filter combo. If no filter has been
                    ' chosen, Nothing is passed.
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxPropertyImprovement_List.Get(.Main_TaxPropertyIDFilterComboBox.SelectedValue, .TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Full        ' Grid Permission Checks

                    ' tbl is the cached table itself, so the columns added below change the cached
                    ' data.
                    Dim tbl = Grid_DATA.CacheItem.Data

                    ' Add data columns which do not come from controls
                    tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' With these defaults, every fetched row starts as valid, not deleted,
                    ' unchanged and error-free. Only merged error rows carry other values.
                    tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' error data
                    If .Grid.ErrorData IsNot Nothing Then
                        ' Collects a description of each error row whose fetched row no longer
                        ' exists.
                        Dim lstUnableToView As New List(Of String)
                        ' Error rows are matched to fetched rows by TaxPropertyImprovementID. A
                        ' null ID marks a row that was never saved.
                        For Each rowError As DataRow In .Grid.ErrorData.Rows
                            Dim pm_TaxPropertyImprovementID = rowError.Field(Of Integer?)(Fields.Grid_Columns.TaxPropertyImprovementID.ColumnName)
                            If pm_TaxPropertyImprovementID IsNot Nothing Then
                                ' Row has been read from DB
                                Dim listOfMatchingGridRows = From row As DataRow In tbl.Rows
                                                             Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxPropertyImprovementID.ColumnName) = pm_TaxPropertyImprovementID
                                                             Select row
                                If Not listOfMatchingGridRows.Any Then
                                    ' Grid row not found in grid - possibly deleted from database
                                    Dim errorText As String = rowError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the error text from the first asterisk onward is shown,
                                    ' under the row's ID.
                                    lstUnableToView.Add($"{Fields.Grid_Columns.TaxPropertyImprovementID.ColumnName}: {pm_TaxPropertyImprovementID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c))}{vbNewLine}" & "")
                                Else
                                    ' Grid row exists - copy new error messages and data
                                    Dim indexOf = tbl.Rows.IndexOf(listOfMatchingGridRows(0))
                                    ' The whole item array is replaced, so the error row's values,
                                    ' including unsaved edits, overwrite the fetched row. Both
                                    ' tables need the same column layout for this to work.
                                    tbl.Rows(indexOf).ItemArray = rowError.ItemArray
                                End If
                            Else
                                ' New row - add row
                                Dim row As DataRow = tbl.NewRow()
                                row.ItemArray = rowError.ItemArray
                                ' New rows go to the top. If new rows A then B are merged, B ends
                                ' above A.
                                tbl.Rows.InsertAt(row, 0)

                            End If
                        Next

                        ' The user is told once, listing every unmatched row together.
                        If lstUnableToView.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related " &
                                                                                  $"grid row no longer exists. The related grid row may have been updated " &
                                                                                  $"or deleted by another user.{vbNewLine}{vbNewLine}" &
                                                                                  $"Rows affected:{vbNewLine}{vbNewLine}" &
                                                                                  $"{String.Join(vbNewLine, lstUnableToView.ToArray)}", False)

                        If .Grid.ErrorData.Rows.Count > lstUnableToView.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ComboOr
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoSecurity
                        End If
                        ' Merged error rows are unsaved data, so the grid is dirty. Without error
                        ' data, it is clean.
                        .Grid.IsDirty = True

                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoSecurity
                        .Grid.IsDirty = False
                    End If

                    ' Error data is used once, so a later refresh shows plain database rows.
                    .Grid.ErrorData = Nothing

                    ' Bind Grid
                    ' ---------------------------------------------------------------------------------------------------------------
                    ' refresh grid 
                    ' ---------------------------------------------------------------------------------------------------------------
                    .Grid.RefreshGrid(tbl, Nothing)

                    ' User rights: allow to read the grid
                    ' ---------------------------------------------------------------------------------------------------------------
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Full
                Else
                    ' User rights: No security
                    ' ---------------------------------------------------------------------------------------------------------------
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.NoSecurity
                End If
                ' Applies whichever design permission either branch set.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' The exception's screen-specific texts are passed on. The Finally block then
                ' reports the critical error for both catch paths.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reloads the property choices for the current tax return on every call. The selected value is
    ''' cleared only on first load, so later refreshes keep the user's choice when it is still
    ''' offered.
    ''' </summary>
    Public Sub RefreshTabFilters_MainTab()
        Try
            With _cfg.Fields

                ' Only set filter values if screen is first loaded
                If Not _cfg.IsInitialised Then
                    .Main_TaxPropertyIDFilterComboBox.SelectedValue = Nothing
                End If

                ' Init Combo data context and refresh data context
                TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(Nothing,
                                                                                                          .TaxReturnID,
                                                                                                          False,
                                                                                                          True,
                                                                                                          Nothing)
                ' A failed lookup goes through the same abort path as Refresh_Grid.
                If Not TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM, False, False)

                ' Set filters
                WFSV.IsSuppressEvents = True
                ' Filling the combo is done with events suppressed, so repopulating it raises no
                ' change handling.
                .Main_TaxPropertyIDFilterComboBox.Initialize(Of Integer?, String)(TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM.Data, Silos.TaxProperty_SimpleList.Fields.TAXPROPERTYID, Silos.TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)
                WFSV.IsSuppressEvents = False

                ' Select first item is filter was not set. Will clear the filter if no values exist
                If .Main_TaxPropertyIDFilterComboBox.SelectedValue Is Nothing Then
                    ' Runs after suppression is lifted, so choosing the first item goes through
                    ' normal event handling.
                    .Main_TaxPropertyIDFilterComboBox.SelectFirstItem()
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False while no property is selected, for example when the tax return has no
    ''' properties and SelectFirstItem leaves the filter empty.
    ''' </summary>
    Public Function MainTabFilters_IsValid() As Boolean

        ' Validate filters have been specified
        With _cfg.Fields
            If Not .Main_TaxPropertyIDFilterComboBox.SelectedValue.HasValue Then
                Return False
            End If
        End With

        Return True
    End Function

#End Region


End Class
End Namespace
