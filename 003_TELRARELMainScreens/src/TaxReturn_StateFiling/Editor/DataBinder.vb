' Binds the state-filing screen of one tax return to its data. It loads the return row and a
' yes/no lookup into the screen's fields and combo box, fills an editable grid of state filings
' while merging back any rows held in the grid's error data, and saves the chosen answer. All
' methods share state through _cfg.Fields, SCREENDATA and Grid_DATA. RefreshControls must load the
' row through LoadScreenData before it reads any field, and Refresh_Grid only shows data once
' TaxReturnID has been set by RefreshControls or Main_Save. IsDirty is cleared after a completed
' refresh or a successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_StateFiling.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Holds the screen's fields, spawn parameters and abort state; every method reads and
        ''' writes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set when control data has changed from original values during .ctor, editing, or save process
        ''' Reset after save
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
            ' _IsDirty is the backing field of IsDirty, so the binder starts clean.
            _IsDirty = False
        End Sub

        ''' <summary>
        ''' Puts the single TaxReturn_StateFiling row for the current TaxReturnID into
        ''' SCREENDATA.CacheItem, or clears it when there is no ID. A failed fetch and a result that
        ''' is not exactly one row both throw ScreenDataException, differing only in the second
        ''' flag.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                'Load TaxReturn_StateFiling data
                If .TaxReturnID IsNot Nothing Then
                    Dim lCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_StateFiling.Get(.TaxReturnID, Nothing)
                    If Not lCacheItem.Success Then
                        Throw New ScreenDataException(lCacheItem, False, False)
                    End If
                    If Not lCacheItem.IsSingleRow Then
                        Throw New ScreenDataException(lCacheItem, True, False)
                    End If
                    SCREENDATA.CacheItem = lCacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Fills the screen fields from the loaded row. On the first call, before initialisation,
        ''' it resets every field and takes TaxReturnID from the spawn parameters. There is no Catch
        ''' here, so load failures reach the caller, but Finally always turns event suppression back
        ''' off.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Suppressing events keeps the programmatic value changes below from firing change
                ' handlers.
                WFSV.IsSuppressEvents = True
                Try

                If Not _cfg.IsInitialised Then

                    .ClientID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    .StateFilingYNAnswerIDComboBox.SelectedValue = Nothing

                    'Some controls may use CacheItem data (eg Children of levels in level groups). Thus CacheItem data must be loaded before initialisation when row is not new
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                LoadScreenData()            'Any data that may be required by controls during initialisation must be loaded before initialisation
                ' Leaving here still runs Finally; the fields keep their reset values.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each read is guarded because SCREENDATA.CacheItem is Nothing when there is no
                ' TaxReturnID.
                If .TaxReturnID IsNot Nothing Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_StateFiling.Fields.CLIENTID, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_StateFiling.Fields.ISNOTVALIDNATIONALITY, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_StateFiling.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If

                If .TaxReturnID IsNot Nothing Then
                    .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_StateFiling.Fields.VERSIONNO, True)
                End If

                ' The yes/no list is fetched on every refresh, whether or not a return is loaded.
                SCREENDATA.StateFilingYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, False, Nothing)
                If Not SCREENDATA.StateFilingYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.StateFilingYNAnswerIDComboBox_CACHEITEM, False, False)
                End If
                ' Binds the list with YNANSWERID as the value and YNANSWERNAME as the display
                ' text.
                .StateFilingYNAnswerIDComboBox.Initialize(SCREENDATA.StateFilingYNAnswerIDComboBox_CACHEITEM.Data,
                                                          DAL.Silos.YNAnswer.Fields.YNANSWERID,
                                                          DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                ' Set after Initialize so the stored answer can be matched against the bound
                ' items.
                If .TaxReturnID IsNot Nothing Then
                    .StateFilingYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_StateFiling.Fields.STATEFILINGYNANSWERID, True)
                End If

                WFSV.IsSuppressEvents = False
                ' Values just copied from the database are not edits, so the screen counts as
                ' unchanged.
                _IsDirty = False
                Finally
                    WFSV.IsSuppressEvents = False
                End Try

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Loads the state filings of the current return into the grid. Every exception is turned
        ''' into an abort-and-close state, which Finally reports as a critical screen error.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields
                Try

                    If .TaxReturnID IsNot Nothing Then
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxStateFiling_List.Get(.TaxReturnID)
                        If Not Grid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                        End If

                        ' Runtime permission is set before the data is bound; design permission
                        ' decides visibility further down.
                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable
                        Dim GridData = Grid_DATA.CacheItem.Data

                        'Add error columns
                        GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        ' These status columns must be added before the merge, because whole
                        ' ItemArrays are copied between error rows and grid rows and the two
                        ' tables must line up column for column.
                        GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                        If .Grid.ErrorData IsNot Nothing Then
                            Dim mismatchedErrorRows As New List(Of String)
                            For Each errorRow As DataRow In .Grid.ErrorData.Rows
                                ' Error rows are matched to fresh rows by TaxStateFilingID. A
                                ' Nothing key marks a row that was never saved.
                                Dim keyValue As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxStateFilingID.ColumnName)
                                If keyValue IsNot Nothing Then
                                    Dim rows = From row As DataRow In GridData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxStateFilingID.ColumnName) = keyValue Select row
                                    If rows.Any = False Then
                                        Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Keeps the key and the error text from its first '*'
                                        ' onward, so the user can be told which row was lost.
                                        mismatchedErrorRows.Add($"{Fields.Grid_Columns.TaxStateFilingID.ColumnName}: {keyValue}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        ' The fresh row is overwritten with the error row's
                                        ' values, so the user's pending edits and error flags are
                                        ' shown in place of the database values.
                                        GridData.Rows(GridData.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    Dim row = GridData.NewRow
                                    row.ItemArray = errorRow.ItemArray
                                    ' Unsaved rows are put at the top of the grid.
                                    GridData.Rows.InsertAt(row, 0)
                                End If
                            Next
                            If mismatchedErrorRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, mismatchedErrorRows.ToArray)}", False)
                            End If
                            ' Example: with 3 error rows and 1 unmatched, 2 are on the grid and
                            ' the error button is enabled; with 3 of 3 unmatched it is hidden.
                            If .Grid.ErrorData.Rows.Count > mismatchedErrorRows.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                            End If
                            ' Restored error rows hold edits that are not saved yet.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                            .Grid.IsDirty = False
                        End If

                        ' Cleared so the same errors are not merged again on the next refresh.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(GridData, Nothing)
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Editable
                    Else
                        ' With no tax return, the grid is hidden instead of bound.
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                    End If
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try

            End With

        End Sub

        ''' <summary>
        ''' Shows any collected messages, joined by line breaks, and returns True only when there
        ''' are none.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim lMessages As New List(Of String)

                If lMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, lMessages), False)
                End If

                Return lMessages.Count = 0

            End With

        End Function

        ''' <summary>
        ''' Saves the current TaxReturnID and selected answer, and returns whether the save
        ''' succeeded.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim lProcResult As ProcResult = RENNONOR.DataLayer.TaxReturn_StateFiling.Save(.TaxReturnID, .StateFilingYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
                If lProcResult.Success Then
                    ' The returned value becomes the ID, so a new row gets its key here for later
                    ' saves and grid refreshes.
                    .TaxReturnID = lProcResult.ReturnValue
                    _IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged; the user sees the
                    ' message in both cases.
                    If lProcResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(lProcResult)
                    End If
                    MessageBoxHelper.ShowOK(lProcResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = lProcResult.HasRowVersionValidation
                Return lProcResult.Success

            End With

        End Function

    End Class

End Namespace
