' Binds the US self-employment screen of a tax return: it loads the return's row and a yes/no
' answer list into the screen fields, fills a read-only grid of self-employment records, and saves
' the chosen answer back. RefreshControls resets the fields on first use, calls LoadScreenData to
' fill SCREENDATA.CacheItem, then copies values from that row; Refresh_Grid relies on the
' TaxReturnID it leaves behind. Refresh_Grid also merges rows from the grid's ErrorData into the
' freshly loaded list. Main_PreSave runs before Main_Save, which writes the answer and takes the
' returned ID, so later refreshes read the saved row.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Extensions
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Enums

Namespace TaxReturn_USSelfEmployment.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared by every method here: it holds the screen fields, the spawn parameters and the
        ''' abort state that Refresh_Grid checks.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared at the end of RefreshControls and after a successful Main_Save; nothing in this
        ''' class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#Region "Private Methods"

        ''' <summary>
        ''' A failed fetch throws with second argument False, and a result that is not exactly one
        ''' row throws with it True. With no ID the cache item becomes Nothing, which is why every
        ''' later read of it is guarded by TaxReturnID.HasValue.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    Dim getRslt As CacheItem = RENNONOR.DataLayer.TaxReturn_USSelfEmployment.Get(.TaxReturnID, Nothing)
                    If Not getRslt.Success Then Throw New ScreenDataException(getRslt, False, False)
                    If Not getRslt.IsSingleRow Then Throw New ScreenDataException(getRslt, True, False)
                    SCREENDATA.CacheItem = getRslt
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

#End Region

#Region "Refresh Screen Controls"

        Public Sub RefreshControls()

            With _cfg.Fields
                ' Events stay suppressed so that setting field and combo values does not fire
                ' change handlers; the Finally block restores them even when a load throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Prepare the individual data
                If Not _cfg.IsInitialised Then
                    ' Runs only on first use: the fields go back to their defaults and the ID
                    ' comes from the spawn parameters. On later refreshes the current TaxReturnID
                    ' is kept, including one set by Main_Save.
                    .HasTaxSelfEmployment_US = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .USSelfEmploymentYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If


                LoadScreenData()

                ' There is no Catch here, so a ScreenDataException from LoadScreenData reaches the
                ' caller; this check only covers an abort already flagged on the configuration.
                If _cfg.IsAbortAndClose Then WFSV.IsSuppressEvents = False : Return

                ' With no TaxReturnID these flags keep the False values given on first use.
                If .TaxReturnID.HasValue Then .HasTaxSelfEmployment_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment.Fields.HASTAXSELFEMPLOYMENT_US, True)


                If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment.Fields.ISNOTVALIDNATIONALITY, True)

                If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                ' The answer list is loaded on every refresh, whether or not a return exists, so
                ' the combo always has items.
                SCREENDATA.USSelfEmploymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.USSelfEmploymentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USSelfEmploymentYNAnswerIDComboBox_CACHEITEM, False, False)

                ' The combo must be initialised with its items before SelectedValue is set on the
                ' next line, so that the stored ID can match an item.
                .USSelfEmploymentYNAnswerIDComboBox.Initialize(SCREENDATA.USSelfEmploymentYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
                ' The value is read as Integer?, so a null answer in the row clears the selection.
                If .TaxReturnID.HasValue Then .USSelfEmploymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment.Fields.USSELFEMPLOYMENTYNANSWERID, True)

                ' Dirty is reset after all values are set, so loading never counts as a user edit.
                WFSV.IsSuppressEvents = False : IsDirty = False
                Finally
                    WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' Errors are caught and handed to SetAbortAndClose, and the Finally block then raises a
        ''' critical screen error, so callers never see an exception from this method.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim newDataTable As DataTable

            With _cfg.Fields
                Try
                    'Grid
                    If .TaxReturnID.HasValue Then

                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxSelfEmployment_USList.Get(.TaxReturnID)

                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                        ' Only the runtime permission is set here; the design permission is chosen
                        ' below from whether a return exists.
                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly

                        newDataTable = Grid_DATA.CacheItem.Data

                        'Specific Grid Column Add -- Not Contained in Proc
                        newDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        newDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        newDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        newDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        newDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        'Process Grid Errors
                        If .Grid.ErrorData IsNot Nothing Then
                            Dim rowsNotAdded As New List(Of String)
                            ' Merge rules: a keyed row that matches a loaded row overwrites it, a
                            ' keyed row with no match is reported, and a row with no key is
                            ' inserted at the top. Example: rows with keys 5 and 9 plus one
                            ' without a key and only 5 loaded give row 5 replaced, 9 listed in the
                            ' message, and the keyless row placed first.
                            For Each row As DataRow In .Grid.ErrorData.Rows
                                'Add in New Errored Rows
                                Dim newRowPK = row.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentID.ColumnName)

                                If newRowPK.HasValue Then
                                    Dim query = From row1 In newDataTable.Rows.Cast(Of DataRow)()
                                                Where row1.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentID.ColumnName) = newRowPK
                                                Select row1
                                    If Not query.Any Then
                                        Dim errStr As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Only the part of the error text from its first asterisk
                                        ' onward is shown.
                                        rowsNotAdded.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxSelfEmploymentID.ColumnName, newRowPK, vbCrLf, errStr.Substring(errStr.IndexOf("*"c)) & vbCrLf))
                                    Else
                                        ' ItemArray copies values by position, so error rows must
                                        ' have the same column layout as the loaded table,
                                        ' including the five added columns.
                                        newDataTable.Rows(newDataTable.Rows.IndexOf(query(0))).ItemArray = row.ItemArray
                                    End If
                                Else
                                    Dim newDataTableRow As DataRow = newDataTable.NewRow()
                                    newDataTableRow.ItemArray = row.ItemArray
                                    newDataTable.Rows.InsertAt(newDataTableRow, 0)
                                End If
                            Next
                            If rowsNotAdded.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, Join(rowsNotAdded.ToArray, vbCrLf)), False)
                            ' The error button is enabled when at least one error row was placed
                            ' in the grid. In the example above, 3 error rows against 1 not added
                            ' enables it.
                            If .Grid.ErrorData.Rows.Count > rowsNotAdded.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Removed
                            End If
                            ' The grid now holds unsaved error rows, so it is flagged dirty.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Removed
                            .Grid.IsDirty = False
                        End If
                        ' ErrorData is cleared so the next refresh does not merge the same rows
                        ' again.
                        .Grid.ErrorData = Nothing

                        .Grid.RefreshGrid(newDataTable, Nothing)
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        ' Without a tax return there is nothing to list, so the grid is removed.
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Removed
                    End If

                    ' This applies whichever design permission was chosen above.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex1 As ScreenDataException
                    _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' This also fires when a caught exception has just set the abort flag.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub


#End Region

#Region "Main Save Events"

        ''' <summary>
        ''' Validation messages are joined with line breaks into one box, and any message blocks the
        ''' save by returning False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim validationText As New List(Of String)

                If validationText.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationText), False)
                End If
                Return validationText.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' Saving the values for TaxReturn_USSelfEmployment
                Dim saveRslt As ProcResult = RENNONOR.DataLayer.TaxReturn_USSelfEmployment.Save(.TaxReturnID,
                .USSelfEmploymentYNAnswerIDComboBox.SelectedValue,
                Nothing,
                Nothing
                )
                If saveRslt.Success Then
                    ' A new return gets its key from ReturnValue, so later refreshes load the
                    ' saved row.
                    .TaxReturnID = saveRslt.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged; the user sees the
                    ' message either way.
                    If saveRslt.IsNotValidation Then MainForm.LogScreenProcResultError(saveRslt)
                    MessageBoxHelper.ShowOK(saveRslt.UserErrorMessage(), False)
                End If
                ' The row-version flag is recorded whether or not the save succeeded.
                _cfg.HasRowVersionValidation = saveRslt.HasRowVersionValidation
                Return saveRslt.Success
            End With
        End Function

#End Region

    End Class
End Namespace
