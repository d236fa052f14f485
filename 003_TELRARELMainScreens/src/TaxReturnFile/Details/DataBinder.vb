Imports System.IO
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Simple
Imports TELRAREL.Common.DAL.Silos.TaxReturnFile
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports SCREENDATA = TELRAREL.Main.Screens.TaxReturnFile.Details.ScreenData
Imports ConfigurationFilter = TELRAREL.Common.Configuration.ConfigurationFilter
Imports Fields = TELRAREL.Main.Screens.TaxReturnFile.Details.Fields
Imports SELECTCOMMAND = TELRAREL.Common.DAL.Silos.TaxReturnFile.SP_SEL
Imports TaxReturnFile_Config = TELRAREL.Main.Screens.TaxReturnFile.Details.Configuration
Imports TELRAREL.Common.Helpers.WinForms
Imports ControlFactory = TELRAREL.Common.WinForms.Factories.ControlFactory
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ListBoxes

Namespace TaxReturnFile.Details
Public Class DataBinder
    ' Private variable for dependency injected screen configuration class
    Private ReadOnly _cfg As Configuration

    ' Holds whether the screen DataBinder has been changed by the user - control changes, Backed column grid changes, etc
    Public Property IsDirty As Boolean = False

#Region " Methods - Class Methods "
    ''' <summary>
    ''' Instatitates the databinder class
    ''' </summary>
    ''' <param name="configuration"></param>
    Public Sub New(configuration As Configuration)
        ' Instatiate the screen Configuration class
        _cfg = configuration

        IsDirty = False
    End Sub

    ''' <summary>
    ''' Accepts a SELECTCOMMAND CacheItem object and sets SCREENDATA.CacheItem
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            ' If the screen is an Add screen, then initial load the default data into the cache item
            If (.TaxReturnID Is Nothing) Then
                ' ..there is no file record to load
                SCREENDATA.CacheItem = Nothing

                ' With no TaxReturnID the cache item is Nothing. Every read from it in
                ' RefreshControls is guarded by a TaxReturnID check for that reason.
                Exit Sub
            End If

            ' It is an Edit screen, so load the existing file data into the cache item
            Dim pr As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing)

            ' ALWAYS check if the loading of data was successful
            If (pr.Success = False) Then
                Throw New ScreenDataException(pr, False, False)
            End If

            ' OPTIONAL: Some screens can only be opened for a single row. If that is the case, then check if we got more than 1 row returned
            If (pr.IsSingleRow = False) Then
                Throw New ScreenDataException(pr, True, False)
            End If

            ' ASSIGN to the SCREENDATA.CacheItem
            SCREENDATA.CacheItem = pr
        End With
    End Sub
#End Region

#Region " Methods - Public Data Layer Methods "
    ''' <summary>
    ''' If we have a configured SCREENDATA.CacheItem, and the details elements need to be populated with data from the database
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events stay suppressed while controls are set from code. Every exit path must turn
            ' this back off.
            WFSV.IsSuppressEvents = True
            Try

            ' Only set this if the screen is NOT already initialised
            ' (e.g. when re-fetching data after saving a record)
            If (_cfg.IsInitialised = False) Then
                ' ***** Refresh controls
                ' NOTE: This must be done first to reset the controls to default values
                .ClientID = Nothing
                .HasTaxReturnFile = False
                .TaxReturnFullName = Nothing
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .FileRefID = Nothing
                .FileSubTypeIDComboBox.SelectedValue = Nothing

                ' TaxReturnID comes from the spawn parameters only on first initialisation. Later
                ' refreshes keep the current value.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' ***** Refresh SCREENDATA.CacheItem
            ' ** LOAD the screen data into memory cache
            LoadScreenData()

            ' ** OPTIONAL: Check whether failure to load screen data should result in aborting the screen
            If (_cfg.IsAbortAndClose = True) Then
                ' Restored before the early exit, otherwise the screen's control events would stay
                ' suppressed.
                WFSV.IsSuppressEvents = False

                Exit Sub
            End If

            ' ***** Refresh controls
            ' The Fields must be loaded in the order they appear on the screen, so that they appear in the tab order
            ' ClientID :
            If (.TaxReturnID IsNot Nothing) Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.ClientID, True)
            ' HasTaxReturnFile :
            If (.TaxReturnID IsNot Nothing) Then .HasTaxReturnFile = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.HasTaxReturnFile, True)
            ' TaxReturnFullName :
            If (.TaxReturnID IsNot Nothing) Then .TaxReturnFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturn_Simple.Fields.TaxReturnFullName, True)
            ' TaxReturnStatusID_IsFinal :
            If (.TaxReturnID IsNot Nothing) Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TaxReturnStatusID_IsFinal, True)
            ' FileSubTypeIDComboBox :
            ' Comment: WHY do we not filter for TaxType here? Because we don't get it in the search result data model
            SCREENDATA.FileSubTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.FileSubType.Get(Nothing, True, Nothing)

            If (SCREENDATA.FileSubTypeIDComboBox_CACHEITEM.Success = False) Then
                ' A failed sub-type load throws out of RefreshControls. There is no catch here, so
                ' the caller handles it.
                Throw New ScreenDataException(SCREENDATA.FileSubTypeIDComboBox_CACHEITEM, False, False)
            End If

            ' The combo box uses FileSubTypeID as its value and FileSubTypeName as its displayed
            ' text.
            .FileSubTypeIDComboBox.Initialize(SCREENDATA.FileSubTypeIDComboBox_CACHEITEM.Data, FileSubType.Fields.FileSubTypeID,
                                        FileSubType.Fields.FileSubTypeName)

            ' ** Reset IsDirty to false
            WFSV.IsSuppressEvents = False
            IsDirty = False
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Sets the control initial values so that when they are changed the IsDirty flag is set to true
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    Public Sub Refresh_TaxReturnFileGrid()
        With _cfg.Fields
            Try
                ' Data binding the TaxReturnFileGrid :
                If (.TaxReturnID IsNot Nothing) Then
                    TaxReturnFileGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturnFile.Get(Nothing, .TaxReturnID, Nothing, Nothing)

                    If (TaxReturnFileGrid_DATA.CacheItem.Success = False) Then
                        Throw New ScreenDataException(TaxReturnFileGrid_DATA.CacheItem, False, False)
                    End If

                    ' ** Refresh controls DataBinder

                    ' Set the permission type to allow the grid row data to be loaded on this screen
                    .TaxReturnFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.AllowEdit

                    ' The extra columns are added to the freshly loaded table before any error
                    ' rows are merged. ErrorData is cloned from the grid's Data, which already has
                    ' these columns, so ItemArray copies only line up once both tables have the
                    ' same columns in the same order.
                    Dim dt As DataTable = TaxReturnFileGrid_DATA.CacheItem.Data

                    ' Add the Valid, Deleted and HasChanged columns
                    dt.Columns.Add(New DataColumn(Fields.TaxReturnFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.TaxReturnFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxReturnFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    ' Add the ErrorFlag and ErrorText columns
                    dt.Columns.Add(New DataColumn(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' If we have error data to re-populate on the grid, then we need to merge it here while loading the Grid
                    If (.TaxReturnFileGrid.ErrorData IsNot Nothing) Then
                        ' Merge this data into the original grid DataTable after we've added the Error column but BEFORE we call the RefreshGrid() method
                        Dim rowsErrorMessages As New List(Of String)

                        For Each rowError As DataRow In .TaxReturnFileGrid.ErrorData.Rows
                            ' We can't just search for the CompositeKey value for parent/child rows as the child can exist in multiple parents!

                            Dim IDvalue = rowError.Field(Of Integer?)(Fields.TaxReturnFileGrid_Columns.TaxReturnFileID.ColumnName)
                            If (IDvalue IsNot Nothing) Then
                                ' We have a PrimaryKey value, so check if the row exists in the existing grid data
                                Dim fieldRows = From row As DataRow In dt.Rows
                                    Where row.Field(Of Integer?)(Fields.TaxReturnFileGrid_Columns.TaxReturnFileID.ColumnName) = IDvalue
                                    Select row

                                If (fieldRows.Any = False) Then
                                    ' The row could not be found (was probably updated or deleted by another), so add a warning message
                                    ' NOTE: We show the description of the parent data
                                    Dim fieldErrorText As String = rowError.Field(Of String)(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                    ' Builds one entry per unmatched row: the ID column name, ":
                                    ' ", the ID value, a line break, then the error text. For ID
                                    ' 42 the entry starts with the column name followed by ": 42".
                                    rowsErrorMessages.Add(String.Format("{0}: {1}{2}{3}",
                                             Fields.TaxReturnFileGrid_Columns.TaxReturnFileID.ColumnName, IDvalue, vbCrLf,
                                             If(fieldErrorText.Substring(fieldErrorText.IndexOf("*"c)) & vbCrLf,
                                                  "")))

                                    Continue For
                                End If

                                ' UPDATE the existing row data into the parent object
                                dt.Rows(dt.Rows.IndexOf(fieldRows(0))).ItemArray = rowError.ItemArray
                            Else
                                ' ADD the error data as the parent data does not exist in the grid
                                Dim newRow As DataRow = dt.NewRow
                                newRow.ItemArray = rowError.ItemArray
                                ' Rows with no TaxReturnFileID were never saved, so there is
                                ' nothing to match them against. They are inserted at the top of
                                ' the grid.
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        Next

                        ' WARN the user if a row could not be updated as it probably doesn't exist in the grid anymore
                        If (rowsErrorMessages.Count > 0) Then
                            ' All unmatched rows are reported in a single message rather than one
                            ' box per row.
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsErrorMessages.ToArray)}", False)
                        End If

                        ' Set the button to be visible if some row error(s) were successfully loaded, otherwise keep it hidden
                        If (.TaxReturnFileGrid.ErrorData.Rows.Count > rowsErrorMessages.Count) Then
                            Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowView
                        Else
                            Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HideControl
                        End If

                        ' We have rows to update, so set IsDirty
                        .TaxReturnFileGrid.IsDirty = True
                    Else
                        ' Always hide the button if the are NO Error data rows to load on the grid
                        Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HideControl

                        .TaxReturnFileGrid.IsDirty = False
                    End If

                    ' Clear out the ErrorData DataTable - the data has successfully been added to the original grid DataTable
                    .TaxReturnFileGrid.ErrorData = Nothing

                    ' ** Refresh the grid data 
                    .TaxReturnFileGrid.RefreshGrid(dt, Nothing)

                    ' Make the grid viewable
                    .TaxReturnFileGrid.ControlPermissions.DesignPermissionType =
                         PermissionType.AllowEdit
                Else
                    ' Without a tax return there is no grid data to show, so the grid is hidden.
                    .TaxReturnFileGrid.ControlPermissions.DesignPermissionType = PermissionType.HideControl
                End If

                ' Applies the design permission chosen above; the runtime AllowEdit was set only
                ' when data was loaded.
                .TaxReturnFileGrid.ControlPermissions.ApplyPermissionType()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Only shutdown the current screen as to not disturb user activity on other screens if there a failed database transaction occurs
                If (_cfg.IsAbortAndClose) Then
                    ' Only this screen is closed, whichever exception set the abort.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub
#End Region

#Region " Methods - Screen Titles "
    ''' <summary>
    ''' Returns the screen title based on the screen data
    ''' </summary>
    ''' <returns></returns>
    Public Function GetScreenSubTitle() As String
        With _cfg.Fields
            ' The bound data available - make the title more specific
            Return .TaxReturnFullName
        End With
    End Function
#End Region

#Region " Methods - Save Screen Grid Data "

    ''' <summary>
    ''' Save the grid data
    ''' </summary>
    Public Function TaxReturnFileGrid_Save() As Boolean
        With _cfg.Fields
            ' When the grid is not dirty the counts are not reset, and IsSuccess reflects whatever
            ' they last held.
            If (.TaxReturnFileGrid.IsDirty) Then
                ' Reset the grid update result counts
                .TaxReturnFileGrid.ResetCounts()

                ' *** Save the deleted rows
                For Each deletedRow As DataRow In (From r In .TaxReturnFileGrid.Data
                                                   Where r.Field(Of Boolean?)(
                                                        Fields.TaxReturnFileGrid_Columns.COLUMN_ISDELETED.ColumnName).
                                                        GetValueOrDefault
                                                   Select r)
                    Dim pr As ProcResult = RENNONOR.DataLayer.TaxReturnFile.Delete(deletedRow.Field(Of Integer?)(
                         TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.TaxReturnFileID), Nothing, Nothing)

                    If (pr.Success = False) Then
                        ' Validation failures are not logged, but they are still recorded on the
                        ' row and counted as errors.
                        If (pr.IsNotValidation) Then
                            MainForm.LogScreenProcResultError(pr)
                        End If

                        ' One or more rows could not be deleted - update the error count so when the Grid_Result screen is called will it display the issue to the user
                        deletedRow.SetField(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, pr.UserErrorMessage(Nothing, Nothing))
                        deletedRow.SetField(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Clone copies the schema without rows, and ImportRow then copies this
                        ' row's values, including the error text and flag just set.
                        ' Refresh_TaxReturnFileGrid uses this table to merge failed rows back onto
                        ' the reloaded grid.
                        If (.TaxReturnFileGrid.ErrorData Is Nothing) Then .TaxReturnFileGrid.ErrorData = .TaxReturnFileGrid.Data.Clone()
                        .TaxReturnFileGrid.ErrorData.ImportRow(deletedRow)

                        ' ErrorCount and SuccessCount together decide the IsSuccess value returned
                        ' below.
                        .TaxReturnFileGrid.ErrorCount += 1
                    Else
                        .TaxReturnFileGrid.SuccessCount += 1
                    End If
                Next
            End If

            Return .TaxReturnFileGrid.IsSuccess
        End With
    End Function

#End Region

    ''' <summary>
    ''' When success is False nothing is uploaded or linked.
    ''' </summary>
    Friend Sub SaveFile(success As Boolean)
        With _cfg.Fields
            If (success) Then
                ' Iterates over a copied list of the items, not the live collection.
                For Each item As ListBoxItem In .FileListBox.Items.ToList
                    ' Passed as Nothing on every call, so no existing link ID is ever supplied to
                    ' Save.
                    Dim pkFileRefID As Integer? = Nothing

                    Dim fileName As String = item.Item2

                    ' Every file is uploaded with the same selected sub-type and the return's
                    ' ClientID.
                    Dim result As FileUploadHelperResult = FileUploadHelper.UploadFile(fileName, .FileSubTypeIDComboBox.SelectedValue.Value, .ClientID, Nothing, Nothing, False, Nothing)

                    ' On a critical upload error no link is saved for this file, and the loop
                    ' moves on to the next file.
                    If (result.IsCriticalError) Then
                        ' A file upload error occurred and upload was aborted mid-way
                        .UpdateErrorList.Add(result.UserErrorMessage)
                        Continue For
                    End If

                    ' Links the uploaded file's FileRefID to this tax return.
                    Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturnFile.Save(
                        pkFileRefID, .TaxReturnID, result.FileRefID, Nothing, Nothing)

                    If (procResult.Success = False) Then
                        ' NOTE: We do NOT log validation errors
                        ' UPDATE the result counts to include an error and show an error message
                        If (procResult.IsNotValidation) Then
                            MainForm.LogScreenProcResultError(procResult)
                        End If

                        ' Only the file name is shown, not its full path.
                        .UpdateErrorList.Add($"An error occurred while saving '{Path.GetFileName(item.Item2)}':{vbCrLf}{procResult.ErrorMessage}")

                        Continue For
                    End If
                Next

                ' If we have some errors, then warn the user, otherwise allow to continue
                If (.UpdateErrorList.Count > 0) Then
                    ' All upload and save failures are shown together in one message, separated by
                    ' blank lines.
                    MessageBoxHelper.ShowOK($"Error(s) occurred while uploading the file(s):{vbCrLf & vbCrLf}{String.Join(vbCrLf & vbCrLf, .UpdateErrorList.ToArray)}", False)
                End If
            End If
        End With
    End Sub

End Class
End Namespace
