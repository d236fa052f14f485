Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Main.Screens.TaxReturn_AdvanceChildTaxCredit.Editor.Fields
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.BO
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region "Data Loading"

    Private Sub LoadScreenData()

        With _cfg.Fields

            '*********************************************************
            'MAIN SCREEN DATA
            '*********************************************************
            'CacheItem for the main Screen table 
            If .TaxReturnID.HasValue Then
                Dim screenCacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Get(.TaxReturnID, Nothing)
                If Not screenCacheItem.Success Then
                    Throw New ScreenDataException(screenCacheItem)
                End If
                ' The single-row check lets the GetSingleValue reads in RefreshControls rely on
                ' exactly one row.
                If Not screenCacheItem.IsSingleRow Then
                    Throw New ScreenDataException(screenCacheItem, isSingleRowCheckError:=True)
                End If
                SCREENDATA.CacheItem = screenCacheItem
            Else
                ' With no TaxReturnID, CacheItem is Nothing. Every read of it in RefreshControls
                ' is guarded by a TaxReturnID check.
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

#End Region

#Region "Refresh Controls"

    Public Sub RefreshControls()

        With _cfg.Fields

            'Stop triggering of change events because of refreshing of controls
            WFSV.IsSuppressEvents = True

            'Clear values in dynamic screen controls if not initialising
            If Not _cfg.IsInitialised Then
                ' Fields are reset only when not yet initialised. TaxReturnID is then taken from
                ' the spawn parameters before the data loads.
                .ClientID = Nothing
                .HasTaxAdvanceChildTaxCredit = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .AdvanceChildTaxCreditYNAnswerIDComboBox.SelectedValue = Nothing
                'Start with the passed in spawnparameters
                'NB: This is important to ensure a value set in the Spawn Parameters is in place
                'for the rest of this process
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            'Load the screen data
            LoadScreenData()

            'Return now if the Abort and Close flag is set
            If _cfg.IsAbortAndClose Then
                ' Events must be switched back on before this early exit, or they would stay
                ' suppressed.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'Initialise controls
            If .TaxReturnID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.CLIENTID, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .HasTaxAdvanceChildTaxCredit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.HASTAXADVANCECHILDTAXCREDIT, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.ISNOTVALIDNATIONALITY, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.VERSIONNO, True)
            End If
            'ComboBox lookup data
            SCREENDATA.AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(Nothing, Nothing, True, Nothing)
            If Not SCREENDATA.AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM)
            End If
            ' The item list must be set before SelectedValue below, so the stored answer ID can
            ' match an item.
            .AdvanceChildTaxCreditYNAnswerIDComboBox.Initialize(SCREENDATA.AdvanceChildTaxCreditYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then
                .AdvanceChildTaxCreditYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_AdvanceChildTaxCredit.Fields.ADVANCECHILDTAXCREDITYNANSWERID, True)
            End If

            'Start triggering of change events again
            WFSV.IsSuppressEvents = False
            ' Values set during loading do not count as user edits.
            IsDirty = False

        End With

    End Sub

#End Region

#Region "GridControl Loading"

    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try

                If .TaxReturnID.HasValue Then

                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.Get(.TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.FULL

                    ' Add DataColumns that are not in the SQL
                    Dim dt As DataTable = Grid_DATA.CacheItem.Data
                    ' These columns must be added before the error rows are merged below, or the
                    ' ItemArray copies would not line up. DataColumnCollection.Add throws if a
                    ' column with the same name is already on this table.
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'Grid control error(s) to display?
                    If .Grid.ErrorData IsNot Nothing Then

                        'Store any messages related to rows that no longer exist (for reporting)
                        Dim problemMessageList As New List(Of String)

                        'Update loaded column values in grid data table for error rows
                        For Each errRow As DataRow In .Grid.ErrorData.Rows
                            ' A null ID marks a row that was never saved to the database.
                            Dim tax_advance_child_tax_credit_id As Integer? = errRow.Field(Of Integer?)(Grid_Columns.TaxAdvanceChildTaxCreditID.ColumnName)
                            If tax_advance_child_tax_credit_id IsNot Nothing Then
                                ' Find the row matching the error TaxAdvanceChildTaxCreditID
                                Dim grdRows = From row In dt.Rows Select row Where row.Field(Of Integer?)(Grid_Columns.TaxAdvanceChildTaxCreditID.ColumnName) = tax_advance_child_tax_credit_id
                                'Update any matching row with the error data
                                If grdRows.Any Then
                                    ' Only the first matching row takes the error data.
                                    Dim grdRow As DataRow = grdRows(0)
                                    ' The whole ItemArray is copied by position, so the error
                                    ' table must have the same columns in the same order as this
                                    ' table, including the five added above. The row then shows
                                    ' the values that failed to save, not the loaded ones.
                                    dt.Rows(dt.Rows.IndexOf(grdRow)).ItemArray = errRow.ItemArray
                                Else
                                    Dim error_message As String = errRow.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the text from the first "*" onward is reported, so the
                                    ' error text must contain a "*".
                                    problemMessageList.Add($"{Grid_Columns.TaxAdvanceChildTaxCreditID.ColumnName}: {tax_advance_child_tax_credit_id}{ControlChars.CrLf}{error_message.Substring(error_message.IndexOf("*"c))}{ControlChars.CrLf}")
                                End If
                            Else
                                'Add in an error row (which has not yet been saved to the database) at the start of the grid
                                Dim newErrRow As DataRow = dt.NewRow
                                newErrRow.ItemArray = errRow.ItemArray
                                ' Each unsaved row goes in at index 0, so they end up in reverse
                                ' order. Error rows A then B are shown as B, A above the loaded
                                ' rows.
                                dt.Rows.InsertAt(newErrRow, 0)
                            End If
                        Next

                        'Display a message box listing the reason for any rows that have errors and no longer match grid records (and cannot be displayed)
                        If problemMessageList.Count > 0 Then
                            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.CrLf & ControlChars.CrLf &
                                                    "Rows affected:" & ControlChars.CrLf & ControlChars.CrLf & String.Join(ControlChars.CrLf, problemMessageList.ToArray))
                        End If

                        'Display the ErrorButton column if any errors can be displayed on the grid
                        If .Grid.ErrorData.Rows.Count > problemMessageList.Count Then
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EDIT
                        Else
                            'Hide the ErrorButton column
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
                        End If

                        'GridControl is in error
                        .Grid.IsDirty = True

                    Else
                        'Reset the column status
                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
                        'GridControl is not in error
                        .Grid.IsDirty = False
                    End If

                    'Clear any ErrorData which has been consumed
                    .Grid.ErrorData = Nothing

                    'Refresh the display data
                    .Grid.RefreshGrid(dt)

                    .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL

                Else
                    ' Without a TaxReturnID, no grid data is loaded and the grid is hidden.
                    .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
                End If

                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                ' Both catch blocks only set the abort flag, so no exception leaves this method.
                ' The critical-error handling runs here instead.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End With

    End Sub

#End Region

#Region "SetControlInitialValues"

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Save"

    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            ' Validation messages go in this list, and the save goes ahead only when it stays
            ' empty.
            Dim ErrStr As New List(Of String)

            'Has validation failed?
            If ErrStr.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, ErrStr))
            End If

            Return (ErrStr.Count = 0)

        End With

    End Function

    ''' <summary>
    ''' On success, TaxReturnID takes the save's return value, so later saves use that ID.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            'Attempt the save
            Dim studentResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Save(.TaxReturnID, .AdvanceChildTaxCreditYNAnswerIDComboBox.SelectedValue)


            'Did the save go successfully?
            If studentResult.Success Then
                'Reset dirty flag
                .TaxReturnID = studentResult.ReturnValue
                Me.IsDirty = False
            Else
                'Save failure handling
                If studentResult.IsNotValidation Then
                    ' Only non-validation failures are logged, but the user sees the message for
                    ' every failure.
                    MainForm.LogScreenProcResultError(studentResult)
                End If
                MessageBoxHelper.ShowOK(studentResult.UserErrorMessage)
            End If

            'Set the rowversion validation flag (where applicable)
            _cfg.HasRowVersionValidation = studentResult.HasRowVersionValidation

            ' The row-version flag above is set whether or not the save succeeded.
            Return studentResult.Success

        End With

    End Function

#End Region

End Class

End Namespace
