' Loads the tax return's single row and the rental-period list through the data layer and keeps
' them in SCREENDATA and Grid_DATA. RefreshControls resets the fields on first load, reads the
' return row and copies three boolean flags from it. RefreshTabFilters_MainTab fills the property
' filter combo box. Refresh_Grid then lists the periods for the selected property and merges in
' any rows held in Grid.ErrorData. WFSV.IsSuppressEvents is raised while controls are set by code.
' The grid and filter refreshes turn any exception into an abort-and-close on the configuration
' and report it through MainForm.ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor
    Public Class DataBinder

        ''' <summary>
        ''' This is the configuration shared with Controller. It carries Fields, SpawnParameters,
        ''' the initialisation flag and the abort state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared on construction and again at the end of each RefreshControls.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            IsDirty = False

        End Sub

        ''' <summary>
        ''' Requires exactly one successfully fetched row with a non-null TaxReturnID, and throws
        ''' ScreenDataException otherwise. Without an ID the cached item is set to Nothing, which is
        ''' why later reads of it check TaxReturnID.HasValue first.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .TaxReturnID.HasValue Then

                    Dim ci As CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.Get(.TaxReturnID, Nothing)

                    ' A failed fetch and a wrong row count (zero or several rows) are raised with
                    ' different flag combinations.
                    If Not ci.Success Then Throw New ScreenDataException(ci, False, False)

                    If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)

                    If ci.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_CapitalGainPropertyRentalPeriod.Fields.TAXRETURNID) Is Nothing _
                        Then Throw New ScreenDataException("An error occurred while filtering results for 'Main_TaxCapitalGainPropertyIDFilterComboBox': 'TaxReturnID' is NULL", False, True, Nothing, ci.ParameterText)

                    SCREENDATA.CacheItem = ci

                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Must run before Refresh_Grid and the filter refresh, because both depend on TaxReturnID
        ''' being set here.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                ' Before initialisation, each flag is reset. TaxReturnID is cleared and then
                ' replaced by the spawn parameter's value.
                If Not _cfg.IsInitialised Then

                    .HasTaxCapitalGainPropertyRental = False

                    .IsNotValidNationality = False

                    .TaxReturnID = Nothing

                    .TaxReturnStatusID_IsFinal = False

                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                ' Suppression is lifted before rethrowing; otherwise the form's events would stay
                ' suppressed after a load failure.
                Try
                    LoadScreenData()
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try

                ' The abort state may already be set, so the method leaves before reading the
                ' cached row.
                If _cfg.IsAbortAndClose Then

                    WFSV.IsSuppressEvents = False

                    Exit Sub

                End If

                ' Each flag is read only when there is a return ID, because otherwise CacheItem is
                ' Nothing.
                If .TaxReturnID.HasValue Then .HasTaxCapitalGainPropertyRental = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_CapitalGainPropertyRentalPeriod.Fields.HASTAXCAPITALGAINPROPERTYRENTAL, True)

                If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_CapitalGainPropertyRentalPeriod.Fields.ISNOTVALIDNATIONALITY, True)

                If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_CapitalGainPropertyRentalPeriod.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                WFSV.IsSuppressEvents = False

                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Repopulates the grid. Rows listed in Grid.ErrorData are laid back over the fresh data so
        ''' that rows with errors remain visible.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                Try

                    If .TaxReturnID.HasValue Then

                        ' Filters by the combo box's current value, so RefreshTabFilters_MainTab
                        ' should already have selected a property.
                        Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.Get(.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue)

                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                        ' The five status columns added below give every fetched row these
                        ' defaults: valid, not deleted, unchanged, unflagged and empty error text.
                        ' Error rows are copied in by ItemArray, so they must share this column
                        ' layout.
                        Dim tbl As DataTable = Grid_DATA.CacheItem.Data

                        ' Add error columns
                        tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .Grid.ErrorData IsNot Nothing Then

                            Dim lRowText As New List(Of String)

                            For Each errrow As DataRow In .Grid.ErrorData.Rows

                                ' A null ID marks a row that has not yet been stored, so it is
                                ' added to the grid rather than matched to an existing row.
                                Dim rowID As Integer? = errrow.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainPropertyRentalPeriodID.ColumnName)

                                If rowID IsNot Nothing Then

                                    Dim matchRow As DataRow = (From row As DataRow In tbl.Rows.Cast(Of Object)()
                                                               Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainPropertyRentalPeriodID.ColumnName) = rowID
                                                               Select row).FirstOrDefault()

                                    If matchRow Is Nothing Then

                                        ' Trying to reload a row that no longer exists because it has been deleted by another session
                                        Dim errtext As String = errrow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                        ' Keeps the error text from its first asterisk onward. For
                                        ' example, "row 4 *Date required" shows as "*Date
                                        ' required".
                                        lRowText.Add($"{Fields.Grid_Columns.TaxCapitalGainPropertyRentalPeriodID.ColumnName}: {rowID}{vbCrLf}{errtext.Substring(errtext.IndexOf("*"c)) & vbCrLf}")

                                    Else

                                        ' Reload the grid row
                                        tbl.Rows(tbl.Rows.IndexOf(matchRow)).ItemArray = errrow.ItemArray

                                    End If

                                Else

                                    ' Reload a new grid row
                                    Dim newRow As DataRow = tbl.NewRow()

                                    newRow.ItemArray = errrow.ItemArray

                                    ' Each new row goes to the top. For example, error rows A then
                                    ' B end up in the order B, A, followed by the fetched rows.
                                    tbl.Rows.InsertAt(newRow, 0)

                                End If

                            Next

                            If lRowText.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, lRowText.ToArray)}", False)

                            ' The error button shows as Incomplete when at least one error row
                            ' landed on the grid. For example, 3 error rows with 1 unmatched gives
                            ' 2 shown, so Incomplete; 1 row with 1 unmatched gives Hidden.
                            If .Grid.ErrorData.Rows.Count > lRowText.Count _
                                Then Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Incomplete _
                                Else Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                            ' Marked dirty because the grid now holds restored error rows rather
                            ' than only fetched data.
                            .Grid.IsDirty = True

                        Else

                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                            .Grid.IsDirty = False

                        End If

                        ' Cleared so the same error rows are merged only once.
                        .Grid.ErrorData = Nothing

                        .Grid.RefreshGrid(tbl, Nothing)

                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Edit

                    Else

                        ' With no return there is nothing to list, so the grid is hidden.
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    End If

                    ' Applies the runtime and design permission types set above.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException

                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

                Catch ex As Exception

                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

                Finally

                    ' Runs after either catch and also after a clean pass if the abort state was
                    ' set earlier.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

                End Try

            End With

        End Sub

        Public Sub RefreshTabFilters_MainTab()

            Try

                With _cfg.Fields

                    ' Only the first load clears the selection; later refreshes do not clear it.
                    If Not _cfg.IsInitialised Then .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue = Nothing

                    ' Lists only the properties belonging to this tax return.
                    TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM = Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(Nothing, .TaxReturnID, False, True, Nothing)

                    If Not TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM, False, False)

                    ' Filling the combo box is done with suppression raised, so it counts as a
                    ' change made by code.
                    WFSV.IsSuppressEvents = True

                    .Main_TaxCapitalGainPropertyIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxCapitalGainPropertyID_CACHEITEM.Data, Silos.TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYID, Silos.TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYFULLNAME)

                    WFSV.IsSuppressEvents = False

                    ' Runs after suppression is lifted, so this selection can raise
                    ' SelectedValueChanged and reach the handler wired in Controller. If the list
                    ' is empty, the value can stay Nothing.
                    If .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue Is Nothing Then .Main_TaxCapitalGainPropertyIDFilterComboBox.SelectFirstItem()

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
        ''' Returns True only when a property is selected in the filter combo box, which
        ''' Refresh_Grid relies on.
        ''' </summary>
        Public Function MainTabFilters_IsValid() As Boolean
            If _cfg.Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

    End Class

End Namespace
