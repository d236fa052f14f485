Option Strict On
Option Explicit On

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_IRAAccount.Editor

    ''' <summary>
    ''' Loads the IRA account answer for a tax return, binds the yes/no dropdown, rebuilds the
    ''' contribution grid with any unsaved error rows, and saves the answer.
    ''' </summary>
    Public Class DataBinder


#Region " Properties "

        Private ReadOnly _cfg As Configuration

        Private _IsDirty As Boolean

        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region


#Region " Constructors "

        Public Sub New(ByVal configuration As Configuration)
            IsDirty = False 'Do not remove.
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region


#Region " Methods - Load Screen Data "

        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    Dim cacheItem As Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_IRAAccount.Get(.TaxReturnID, Nothing)
                    If (Not (cacheItem.Success)) Then
                        Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, False, False)
                    End If
                    ' Exactly one row is required, because RefreshControls reads every field with
                    ' GetSingleValue.
                    If (Not (cacheItem.IsSingleRow)) Then
                        Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True, False)
                    End If
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' With no return ID there is no cache item. That is why each read in
                    ' RefreshControls is guarded by TaxReturnID.HasValue.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

#End Region


#Region " Methods - Refresh Controls "

        ''' <summary>
        ''' Loads the screen fields and the dropdown with events suppressed, then leaves the screen
        ''' marked not dirty.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                ' Values are set below while events are suppressed. The early exit and the normal
                ' end must both switch this back off.
                Settings.WFSV.IsSuppressEvents = True

                ' On first load every field is cleared. TaxReturnID then comes only from the spawn
                ' parameters. Once initialised, the current TaxReturnID is kept, for example the
                ' one set by Main_Save.
                If (Not (_cfg.IsInitialised)) Then
                    .ClientID = Nothing
                    .HasTaxIRAContribution = False
                    .IRADataYNAnswerID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .IRAAccountYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                ' This must run after TaxReturnID is set above, because the screen data is fetched
                ' by that ID.
                LoadScreenData()

                ' This is checked before any read from SCREENDATA.CacheItem, and it turns events
                ' back on before leaving early.
                If _cfg.IsAbortAndClose Then
                    Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                If .TaxReturnID.HasValue Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRAAccount.Fields.ClientID, True)
                End If

                If .TaxReturnID.HasValue Then
                    .HasTaxIRAContribution = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_IRAAccount.Fields.HasTaxIRAContribution, True)
                End If

                If .TaxReturnID.HasValue Then
                    .IRADataYNAnswerID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRAAccount.Fields.IRADataYNAnswerID, True)
                End If

                If .TaxReturnID.HasValue Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_IRAAccount.Fields.IsNotValidNationality, True)
                End If

                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_IRAAccount.Fields.TaxReturnStatusID_IsFinal, True)
                End If

                'IRAAccountYNAnswerIDComboBox
                SCREENDATA.IRAAccountYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If (Not (SCREENDATA.IRAAccountYNAnswerIDComboBox_CACHEITEM.Success)) Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.IRAAccountYNAnswerIDComboBox_CACHEITEM, False, False)
                End If
                ' The items must be loaded before SelectedValue is set below, or the saved answer
                ' has nothing to match.
                .IRAAccountYNAnswerIDComboBox.Initialize(SCREENDATA.IRAAccountYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNAnswerID, Silos.YNAnswer.Fields.YNAnswerName)
                If .TaxReturnID.HasValue Then
                    .IRAAccountYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRAAccount.Fields.IRAAccountYNAnswerID, True)
                End If

                Settings.WFSV.IsSuppressEvents = False

                'Do not change!
                IsDirty = False

            End With
        End Sub

#End Region


#Region " Methods - Set Control Initial Values "

        Public Sub SetControlInitialValues()
        End Sub

#End Region


#Region " Methods - Refresh Grid "

        ''' <summary>
        ''' Reloads the contribution rows and merges back any rows from the last failed grid save.
        ''' Any exception aborts and closes the screen.
        ''' </summary>
        Public Sub Refresh_Grid()
            Try

                With _cfg.Fields

                    ' Without a return ID the grid is not loaded at all, and it is hidden below.
                    If (.TaxReturnID.HasValue) Then

                        'Get the DataTable for the grid data - this can include the original data and newly-added rows together, with a special column ([COLUMN_ISVALID]) that indicates which rows need to be saved to the database (i.e. new rows and existing changed rows).
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxIRAContribution_List.Get(.TaxReturnID)
                        If (Not (Grid_DATA.CacheItem.Success)) Then
                            Throw New TELRAREL.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                        End If

                        'Set to {ReadWrite}..
                        .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

                        'Get the core table data (e.g. from database).
                        Dim gridTable As DataTable = Grid_DATA.CacheItem.Data

                        'Add extra columns.
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .Grid.ErrorData IsNot Nothing Then

                            'Replace error row(s)...
                            Dim errorRows As New List(Of String)
                            For Each errorRow As DataRow In .Grid.ErrorData.Rows
                                ' A null key marks a row that was never saved. A keyed row is
                                ' matched by ID against the reloaded table. Grid rows with a null
                                ' ID never satisfy the Where comparison.
                                Dim rowKey As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxIRAContributionID.ColumnName)
                                If rowKey IsNot Nothing Then
                                    Dim findRows As IEnumerable(Of DataRow) = From row As DataRow In gridTable.Rows().Cast(Of DataRow)
                                                                              Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxIRAContributionID.ColumnName) = rowKey
                                                                              Select row
                                    If Not findRows.Any() Then
                                        'This shouldn't happen, but log any rows it dosen't where it fails to do a row insert/replace. Note that this can happen if the user has pressed the [Refresh] toolbar button (or underlying screen logic has similarly initiated a reload from the server) while one or more unsaved changes exess. It would happen, for example, if a row they had edited and included in the save had already been updated in the database by another user - resulting in a rejection and row-by-row error. In this scenario, this row would no longer exist in the new (reloaded) DataTable and the replace on a per-row basis would fail. This is the reason for this check.
                                        Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        'Strip out all but the technical error text, as two long.
                                        errorRows.Add($"{Fields.Grid_Columns.TaxIRAContributionID.ColumnName}: {rowKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"C)) & vbCrLf, "")}")
                                    Else
                                        Dim rowIndex As Integer = gridTable.Rows().IndexOf(findRows(0))
                                        ' Assigning ItemArray copies values by position, so the
                                        ' error row must have the same column layout as gridTable,
                                        ' including the five extra columns added above in the same
                                        ' order. Only the first row with a matching key is
                                        ' replaced.
                                        gridTable.Rows(rowIndex).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    'Pure-insert error [singleton] row. Insert at position zero (0).
                                    Dim newRow As DataRow = gridTable.NewRow()
                                    newRow.ItemArray = errorRow.ItemArray
                                    ' Each keyless row goes in at index zero, so several of them
                                    ' end up in reverse order. For example, error rows A then B
                                    ' show as B, A at the top of the grid.
                                    gridTable.Rows.InsertAt(newRow, 0)
                                End If
                            Next

                            If errorRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorRows.ToArray())}", False)
                            End If

                            'Show the [Details Available] button if the error rows have any matches on the actual grid...
                            If .Grid.ErrorData.Rows.Count > errorRows.Count Then
                                'Found matches on at least one error row - show the error icon.
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            Else
                                'No matches - do not show the error icon.
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                            End If

                            'Force the FOCUSED event to fire when LEAVING the grid (there is no event for this and the button will not get updated). The action will reset the IsDirty flag when loses focus !!
                            .Grid.IsDirty = True
                        Else
                            'No error cell, just set all to [Hidden] and rest the IsDirty explictly (the Grid_FOCUSED method won't fire) !!
                            'Added Dec 2021 for performance issues when grid got high volume of data (thus re binding) when just the main form had errored.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                            .Grid.IsDirty = False
                        End If

                        'Do not remove (caters for testing a Save error).
                        .Grid.ErrorData = Nothing

                        'Refresh the grid...
                        .Grid.RefreshGrid(gridTable, Nothing)

                        'Set to {ReadWrite}...
                        .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

                    Else

                        .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                    End If
                    ' This runs on both paths, so the ReadWrite or Hidden setting takes effect.
                    .Grid.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    ' The Finally block runs whether or not an exception was caught, so the
                    ' critical error is raised once for either catch.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region


#Region " Methods - Main Pre Save "

        Public Function Main_PreSave() As Boolean

            Dim errorList As New List(Of String)
            With _cfg.Fields
            End With

            'If the FALSE is returned the [Save] action is cancelled.
            If errorList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
            End If

            Return errorList.Count = 0

        End Function

#End Region


#Region " Methods - Save "

        Public Function Main_Save() As Boolean

            With _cfg.Fields
                ' IRADataYNAnswerID is passed back exactly as it was loaded, since nothing on this
                ' screen edits it.
                Dim result As Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_IRAAccount.Save(.TaxReturnID,
                                                                                             .IRAAccountYNAnswerIDComboBox.SelectedValue, .IRADataYNAnswerID, Nothing, Nothing)
                If result.Success Then
                    ' ReturnValue becomes the TaxReturnID, so later refreshes and saves use the
                    ' saved return.
                    .TaxReturnID = result.ReturnValue
                    IsDirty = False
                Else
                    'Show the error.
                    If result.IsNotValidation Then
                        'Technical error - write to the log file.
                        MainForm.LogScreenProcResultError(result)
                    End If
                    ' The message is shown for validation and technical failures alike. Only
                    ' technical failures are logged.
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                'Set the RowVersion validation flag for the AppLostFocus happening before the newly-saved state is recognised(at the refresh level).
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success

            End With

        End Function

#End Region

    End Class

End Namespace
