' Loads one tax return's property-expense header row and its expense grid rows into screen-level
' caches, then pushes the values into the configuration's fields and controls. RefreshControls
' resets fields on first use and calls LoadScreenData, which fetches and checks the single header
' row; it then copies the header flags out of that cached row. Refresh_Grid fetches expense rows
' using the property filter combo's selected value, adds client-side status columns, merges any
' pending error rows and rebinds the grid. Because the grid query reads that combo,
' RefreshTabFilters_MainTab must fill it first. Failures in the grid and filter methods become an
' abort-and-close state reported through MainForm.ScreenCriticalError, while RefreshControls
' rethrows.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_PropertyExpense.Editor
Public Class DataBinder

    ''' <summary>
    ''' Shared configuration whose Fields every method here reads and writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Within this class it is only ever set to False: by the constructor and at the end of a
    ''' successful RefreshControls.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

        _cfg = configuration
        _IsDirty = False

    End Sub

#Region "Load / Refresh"

    ''' <summary>
    ''' With a TaxReturnID, the fetch must succeed, return exactly one row, and have a non-null
    ''' TAXRETURNID, or a ScreenDataException is thrown. Without an ID the cache is cleared, so
    ''' later reads must be guarded by the ID check.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TaxReturnID IsNot Nothing Then
                Dim cache = RENNONOR.DataLayer.TaxReturn_PropertyExpense.Get(.TaxReturnID)

                If cache.Success = False Then Throw New ScreenDataException(cache, False)
                If cache.IsSingleRow = False Then Throw New ScreenDataException(cache, True)

                If cache.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_PropertyExpense.Fields.TAXRETURNID) Is Nothing Then
                    Throw New ScreenDataException("An error occurred while filtering results for 'Main_TaxPropertyIDFilterComboBox': 'TaxReturnID' is NULL", False, True, Nothing, cache.ParameterText)
                End If

                SCREENDATA.CacheItem = cache
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields

            ' TELRAREL-318 - Suppressing events and IsUpdating, as this is causing double load
            WFSV.IsSuppressEvents = True

            If _cfg.IsInitialised = False Then
                .HasProformaData = False
                .HasTaxPropertyExpense = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' Restores event handling before rethrowing, so a failed load does not leave events
            ' suppressed for the rest of the screen.
            Try
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            ' An abort state skips the flag copies and the IsDirty reset, but still re-enables
            ' events.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' Each flag read depends on LoadScreenData having cached a row for a non-null ID. With
            ' no ID, the flags keep their current values, which are the reset values on first use.
            If .TaxReturnID IsNot Nothing Then
                .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PropertyExpense.Fields.HASPROFORMADATA)
            End If

            If .TaxReturnID IsNot Nothing Then
                .HasTaxPropertyExpense = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PropertyExpense.Fields.HASTAXPROPERTYEXPENSE)
            End If

            If .TaxReturnID IsNot Nothing Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PropertyExpense.Fields.ISNOTVALIDNATIONALITY)
            End If

            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_PropertyExpense.Fields.TAXRETURNSTATUSID_ISFINAL)
            End If

            ' TELRAREL-318 - Suppressing events and IsUpdating, as this is causing double load
            WFSV.IsSuppressEvents = False

            IsDirty = False

        End With
    End Sub

    Public Sub SetControlInitialValues()

        ' nothing to do here, at this stage

    End Sub

#End Region

#Region "Grid"

    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try

                If .TaxReturnID IsNot Nothing Then

                    ' Rows are filtered by the property selected in the filter combo and by the
                    ' current tax return.
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxPropertyExpense_List.Get(.Main_TaxPropertyIDFilterComboBox.SelectedValue, .TaxReturnID)

                    If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                    Dim dt = Grid_DATA.CacheItem.Data

                    ' Client-only status columns whose defaults make fetched rows read as valid,
                    ' not deleted, unchanged and error-free, with empty error text.
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Rows held in ErrorData are merged into the fresh data. The copy is
                    ' positional through ItemArray, so ErrorData must have the same column layout
                    ' as dt.
                    If .Grid.ErrorData IsNot Nothing Then

                        Dim lstMissingRows = New List(Of String)

                        For Each errRow As DataRow In .Grid.ErrorData.Rows
                            ' A row with an ID overwrites the matching fresh row, or is listed as
                            ' missing if the row no longer exists. A row without an ID is inserted
                            ' at the top of the grid.
                            Dim rowID As Integer? = errRow.Field(Of Integer?)(Fields.Grid_Columns.TaxPropertyExpenseID.ColumnName)
                            If rowID IsNot Nothing Then
                                Dim existingRow As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxPropertyExpenseID.ColumnName) = rowID Select row

                                If existingRow.Any = False Then

                                    Dim errorText = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the error text from the first "*" onward. For example,
                                    ' ID 42 with text "Row failed *Amount missing" adds
                                    ' "TaxPropertyExpenseID: 42" and then "*Amount missing" on
                                    ' separate lines.
                                    lstMissingRows.Add($"{Fields.Grid_Columns.TaxPropertyExpenseID.ColumnName}: {rowID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")}")

                                Else

                                    dt.Rows(dt.Rows.IndexOf(existingRow(0))).ItemArray = errRow.ItemArray

                                End If

                            Else
                                Dim dr As DataRow = dt.NewRow
                                dr.ItemArray = errRow.ItemArray
                                dt.Rows.InsertAt(dr, 0)
                            End If
                        Next

                        If lstMissingRows.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join($"{vbNewLine}", lstMissingRows.ToArray())}")

                        ' The error button column is shown read-only when at least one error row
                        ' reached the grid. For example, 3 error rows with 1 missing gives
                        ' ReadOnly; 2 rows with both missing gives Invisible. Rows without an ID
                        ' are never counted as missing.
                        If .Grid.ErrorData.Rows.Count > lstMissingRows.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                        End If

                        ' Merged error rows carry values that are not yet saved, so the grid is
                        ' marked dirty.
                        .Grid.IsDirty = True

                    Else

                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                        .Grid.IsDirty = False

                    End If

                    ' Cleared so the same errors are not merged again on the next refresh.
                    .Grid.ErrorData = Nothing

                    .Grid.RefreshGrid(dt)

                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                Else

                    ' With no tax return there is nothing to list, so the grid is hidden.
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Invisible

                End If

                ' Applies whichever design permission was set above.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End With

    End Sub

#End Region

#Region "MainTab"

    Public Sub RefreshTabFilters_MainTab()

        Try

            With _cfg.Fields

                ' On first use the selection is cleared so that SelectFirstItem below chooses the
                ' default property.
                If _cfg.IsInitialised = False Then
                    .Main_TaxPropertyIDFilterComboBox.SelectedValue = Nothing
                End If

                TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(Nothing, .TaxReturnID, True)

                If TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM, False)

                ' Events are suppressed while the combo is filled, so loading its items does not
                ' trigger change handling.
                WFSV.IsSuppressEvents = True
                .Main_TaxPropertyIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxPropertyID_CACHEITEM.Data, TaxProperty_SimpleList.Fields.TAXPROPERTYID, TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS)
                WFSV.IsSuppressEvents = False

                ' Runs after suppression is lifted, so this selection change is handled normally.
                If .Main_TaxPropertyIDFilterComboBox.SelectedValue Is Nothing Then .Main_TaxPropertyIDFilterComboBox.SelectFirstItem()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Always returns True; no filter checks are made.
    ''' </summary>
    Public Function MainTabFilters_IsValid() As Boolean

        With _cfg.Fields

        End With

        Return True

    End Function

#End Region

End Class
End Namespace
