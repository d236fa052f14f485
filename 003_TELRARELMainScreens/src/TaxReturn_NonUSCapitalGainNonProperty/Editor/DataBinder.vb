' Loads one tax return's non-US capital gain (non-property) answer into the editor's controls,
' saves it back, and fills a grid with that return's capital gain rows. RefreshControls sets
' first-time defaults, calls LoadScreenData to cache the return row in SCREENDATA, then copies
' that row's values and the yes/no answer list onto the configuration's fields. Refresh_Grid
' reloads the list into Grid_DATA, adds status columns and merges any error rows held on the grid
' before redisplaying it. Main_PreSave is the validation step and Main_Save persists the answer.
' IsDirty is cleared after a refresh and after a successful save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers


Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor
Public Class DataBinder

    ''' <summary>
    ''' Shared state for every method here: the screen fields, the spawn parameters and the
    ''' abort-and-close flag all live on this configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Property IsDirty As Boolean = False


    Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        IsDirty = False
    End Sub


    ''' <summary>
    ''' Requires TaxReturnID to be set first. With an ID, the fetch must succeed and return exactly
    ''' one row, or a ScreenDataException is thrown to the caller. Without an ID, the cache is
    ''' emptied so a new record starts blank.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            'LOAD MAIN DATA
            If .TaxReturnID IsNot Nothing Then

                Dim cacheItem = RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.Get(.TaxReturnID)
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                SCREENDATA.CacheItem = cacheItem

            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub


    Public Sub RefreshControls()

        With _cfg.Fields

            ' Stops the control changes made below from firing change handlers. It is switched
            ' back on before each normal return.
            WFSV.IsSuppressEvents = True

            'SET INITIAL FIELD VALUES FOR NEW INSTANCE
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .HasTaxCapitalGain = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue = Nothing
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If


            ' Must come after TaxReturnID is set, because the lookup key comes from that field.
            LoadScreenData()

            ' If loading set the abort flag, no control values are written and events are switched
            ' back on.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            'SET CONTROL VALUES:

            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.CLIENTID, True)
            ' These reads happen only for an existing return. A new record keeps the defaults set
            ' in the first-time block.
            If .TaxReturnID IsNot Nothing Then .HasTaxCapitalGain = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.HASTAXCAPITALGAIN, True)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.TAXRETURNSTATUSID_ISFINAL, True)


            'LOAD COMBOBOX ITEMS
            SCREENDATA.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get()
            ' The answer list is refetched on every refresh, and a failed fetch aborts like a
            ' failed main load.
            If Not SCREENDATA.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM)
            ' Items are bound before SelectedValue is set below, so the stored answer ID can match
            ' an item. IDs are the values and names are the displayed text.
            .NonUSCapitalGainNonPropertyYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

            'SET COMBOBOX VALUES
            If .TaxReturnID IsNot Nothing Then .NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.NONUSCAPITALGAINNONPROPERTYYNANSWERID, True)


            WFSV.IsSuppressEvents = False
            ' The controls now match the stored data, so nothing is pending.
            Me.IsDirty = False

        End With
    End Sub


    Public Sub SetControlInitialValues()
    End Sub


    ''' <summary>
    ''' Without a TaxReturnID the grid is deactivated and nothing is fetched. Any failure is turned
    ''' into abort-and-close and reported as a critical screen error.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            Try

                If .TaxReturnID Is Nothing Then
                    .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.DeactivateControl
                Else

                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxCapitalGain_List.Get(.TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Editable

                    Dim gridDataTable = Grid_DATA.CacheItem.Data
                    ' Each fetched row starts as valid, not deleted, unchanged and error-free,
                    ' because these default values fill every existing row.
                    gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Error rows are merged by TaxCapitalGainID. For example, given error rows
                    ' with keys 5, 9 and null, where only row 5 exists in the fetch: row 5 is
                    ' overwritten, 9 is listed in the message, and the null-key row is inserted at
                    ' the top. 3 > 1, so the error button stays visible.
                    If .Grid.ErrorData IsNot Nothing Then
                        'MAP ERROR USING PRIMARY KEY AND PREFIX VALID PRE-POPULATED DISPLAY COLUMNS (THOSE THAT DISPLAY ON THE GRID) WITH THE ERROR TEXT:

                        'COUNT ALL ROWS AFFECTED SO THAT IF ANY ERROR ROWS CANNOT BE MAPPED, THE USER MAY BE NOTIFIED:
                        Dim errorFeedbackRowsAffected = New List(Of String)
                        For Each row As DataRow In .Grid.ErrorData.Rows
                            Dim rowMatchingPrimaryKeyID = row.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainID.ColumnName) 'ADD OTHER MATCHING KEYS IF MULTI-COLUMN PK EXISTS

                            If rowMatchingPrimaryKeyID IsNot Nothing Then
                                Dim rowMatchingPrimaryKey = From r As DataRow In gridDataTable.Rows
                                                            Where r.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainID.ColumnName) = rowMatchingPrimaryKeyID 'ADD OTHER MATCHING KEYS IF MULTI-COLUMN PK EXISTS
                                                            Select r

                                If Not rowMatchingPrimaryKey.Any() Then
                                    Dim errorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)  'ROW STILL CONTAINS ORIGINAL ERROR TEXT WITH LINE BREAKS
                                    ' Only the error text from its first asterisk onward is shown,
                                    ' after the key name and value.
                                    errorFeedbackRowsAffected.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxCapitalGainID.ColumnName, rowMatchingPrimaryKeyID, vbNewLine, errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine & ""))    'ADD OTHER MATCHING KEYS IF MULTI-COLUMN PK EXISTS
                                Else
                                    ' The whole ItemArray is copied, so the error rows must have
                                    ' the same columns in the same order as gridDataTable,
                                    ' including the five added above.
                                    gridDataTable.Rows(gridDataTable.Rows.IndexOf(rowMatchingPrimaryKey(0))).ItemArray = row.ItemArray
                                End If
                            Else
                                ' A row without a key has never been saved, so it is re-added at
                                ' the top rather than matched.
                                Dim newDatatableRow = gridDataTable.NewRow
                                newDatatableRow.ItemArray = row.ItemArray
                                gridDataTable.Rows.InsertAt(newDatatableRow, 0)
                            End If
                        Next

                        If errorFeedbackRowsAffected.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorFeedbackRowsAffected.ToArray)), False)


                        ' The error button is usable read-only when at least one error row landed
                        ' on the grid, and deactivated when none did.
                        If .Grid.ErrorData.Rows.Count > errorFeedbackRowsAffected.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DeactivateControl
                        End If

                        ' Rows carrying errors hold edits not yet saved, so the grid is flagged as
                        ' changed.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.DeactivateControl
                        .Grid.IsDirty = False
                    End If

                    ' Cleared so the same errors are not merged again on the next refresh.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(gridDataTable)

                    .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable

                End If
                ' Applies whichever design permission was set in either branch.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' Screen data failures pass their parameter text and user message. Any other
                ' exception is passed on its own.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Reports the error whenever the abort flag is set, including by an earlier step.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With

    End Sub


    ''' <summary>
    ''' Returns True only when no messages were collected. As written the list stays empty, so the
    ''' check passes.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errorList As New List(Of String) 'CAN POPULATE WITH ANY VALIDATION ERROR MESSAGES

            If errorList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
            End If

            Return (errorList.Count = 0)
        End With
    End Function


    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' TaxReturnID is Nothing for a new record. The returned value becomes the ID, so later
            ' saves target the same row.
            Dim result = RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.Save(.TaxReturnID, .NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue)
            If result.Success Then
                .TaxReturnID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged. The user message is
                ' shown in both cases.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If

            ' Copied whether or not the save succeeded, so the configuration reflects this
            ' attempt's row-version outcome.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success
        End With
    End Function

#Region " Event Handlers "

#End Region

End Class
End Namespace
