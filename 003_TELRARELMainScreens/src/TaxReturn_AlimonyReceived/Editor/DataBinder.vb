' Binds the alimony-received tax return screen to its data layer. It loads one tax return row and
' the yes/no answer list into the form's fields, fills the alimony grid, and writes the selected
' answer back. RefreshControls resets the fields on first use and takes the tax return ID from the
' spawn parameters before reading the row. Refresh_Grid and Main_Save key off the same TaxReturnID
' held in the configuration's Fields. Loaded data is kept in SCREENDATA and Grid_DATA, and IsDirty
' is cleared after a full refresh or a successful save.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_AlimonyReceived.Editor

Public Class DataBinder

#Region "Declarations/Constructor"

    ''' <summary>
    ''' Screen configuration supplying Fields, spawn parameters, initialisation state and the
    ''' abort-and-close flag that every method here reads or sets.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' This class only ever sets it False.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Fetches the row for the current TaxReturnID and caches it in SCREENDATA for RefreshControls.
    ''' A failed fetch, or a result that is not a single row, throws ScreenDataException, which is
    ''' not caught here. With no ID the cache is cleared so no stale row survives.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim CacheItem = RENNONOR.DataLayer.TaxReturn_AlimonyReceived.Get(.TaxReturnID, Nothing)
                If Not CacheItem.Success Then Throw New ScreenDataException(CacheItem, False, False)
                If Not CacheItem.IsSingleRow Then Throw New ScreenDataException(CacheItem, True, False)
                SCREENDATA.CacheItem = CacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

#End Region

#Region "Public Methods"

    Public Sub RefreshControls()
        With _cfg.Fields
            'Supress Control Event Handling During Update Operations
            WFSV.IsSuppressEvents = True
            Try
            ' Resets run only until the configuration counts as initialised, so later refreshes
            ' keep the current TaxReturnID, such as one set by Main_Save, instead of going back to
            ' the spawn parameter.
            If Not _cfg.IsInitialised Then
                'Populate Initial Values - Only After First Full Data Refresh
                .ClientID = Nothing
                .HasTaxAlimony_Received = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .AlimonyReceivedYNAnswerIDComboBox.SelectedValue = Nothing
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            ' Leaves before any control is bound when the configuration is already flagged for
            ' abort; IsDirty is left unchanged on this path.
            If _cfg.IsAbortAndClose Then
                'Abort Processing on Screen Error
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Each field is read from the cached row only when an ID exists; otherwise it keeps
            ' its previous value.
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.Fields.CLIENTID, True)
            If .TaxReturnID IsNot Nothing Then .HasTaxAlimony_Received = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.Fields.HASTAXALIMONY_RECEIVED, True)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            ' The answer list is reloaded on every refresh, even without a tax return, so the
            ' combo box has its choices in both cases.
            SCREENDATA.AlimonyReceivedYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.AlimonyReceivedYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.AlimonyReceivedYNAnswerIDComboBox_CACHEITEM, False, False)
            .AlimonyReceivedYNAnswerIDComboBox.Initialize(SCREENDATA.AlimonyReceivedYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            ' Runs after Initialize so the stored answer ID is applied to the newly loaded list.
            If .TaxReturnID IsNot Nothing Then .AlimonyReceivedYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.Fields.ALIMONYRECEIVEDYNANSWERID, True)

            Finally
            'Restart Control Event Handling After Update Operations
            WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when the refresh runs to the end; an exception from loading leaves
            ' IsDirty as it was.
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Loads the alimony rows into the grid, adds working columns, and merges back rows held in the
    ''' grid's ErrorData so their values and error text reappear. Failures are not propagated: they
    ''' flag the configuration for abort and raise the screen's critical error.
    ''' </summary>
    Public Sub Refresh_Grid()
        Dim GridData As DataTable
        Dim PreviousErrorList As List(Of String)
        Dim PreviousError As Integer?

        With _cfg.Fields
            Try
                If .TaxReturnID IsNot Nothing Then
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxAlimony_ReceivedList.Get(.TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editor
                    GridData = Grid_DATA.CacheItem.Data
                    ' These helper columns extend the fetched table, and error rows copied in
                    ' below must share this column layout, because ItemArray assigns values by
                    ' position.
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Default to True ('Pass')
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'Default to False ('Active')
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'Default to False ('Unchanged')
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'Default to False ('Ok')
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) 'Default to "" ('No Error')
                    PreviousErrorList = Nothing
                    If .Grid.ErrorData IsNot Nothing Then
                        PreviousErrorList = New List(Of String)
                        ' Example: an error row with TaxAlimonyID 7 overwrites grid row 7, and one
                        ' with a null ID is inserted at the top. One whose ID is no longer in the
                        ' data is listed for the message below.
                        For Each R As DataRow In .Grid.ErrorData.Rows
                            PreviousError = R.Field(Of Integer?)(Fields.Grid_Columns.TaxAlimonyID.ColumnName)
                            If PreviousError IsNot Nothing Then
                                Dim ErrorRows = From row In GridData.Rows
                                                Let tablerow = row
                                                Where tablerow.Field(Of Integer?)(Fields.Grid_Columns.TaxAlimonyID.ColumnName) = PreviousError
                                                Select tablerow
                                If Not ErrorRows.Any Then
                                    'Primary Key Could Not Be Found On The Dataset...
                                    Dim ErrorMessage = R.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The listed text is the key plus the stored error text from
                                    ' its first asterisk onwards.
                                    PreviousErrorList.Add($"{Fields.Grid_Columns.TaxAlimonyID.ColumnName}: {PreviousError}{vbNewLine}{If(ErrorMessage.Substring(ErrorMessage.IndexOf("*"c)) & vbNewLine, "")}")
                                    Continue For
                                End If
                                GridData.Rows(GridData.Rows.IndexOf(ErrorRows(0))).ItemArray = R.ItemArray
                            Else
                                Dim NewRow = GridData.NewRow
                                NewRow.ItemArray = R.ItemArray
                                GridData.Rows.InsertAt(NewRow, 0)
                            End If
                        Next

                        If PreviousErrorList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, PreviousErrorList.ToArray)}", False)

                        ' The error button stays usable only if at least one error row landed in
                        ' the grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so
                        ' Editor. Two rows that are both unmatched gives 2 > 2, which is false, so
                        ' the button is masked.
                        If .Grid.ErrorData.Rows.Count > PreviousErrorList.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Editor
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.MaskContents
                        End If
                        ' Restored error rows count as unsaved changes; without error data the
                        ' grid starts clean.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.MaskContents
                        .Grid.IsDirty = False
                    End If
                    ' Cleared once merged so the next refresh does not apply the same rows again.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(GridData, Nothing)
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Editor
                Else
                    ' With no tax return the grid is masked and nothing is loaded.
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.MaskContents
                End If
                .Grid.ControlPermissions.ApplyPermissionType()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Runs on every path, but raises the critical error only when the abort flag is
                ' set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Collects screen-specific messages before the database write, shows them together one per
    ''' line, and returns True only when none were added.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim ErrorList As New List(Of String)
            '**************************************************
            'Screen Specific Validation, Pre Database Update
            '**************************************************

            If ErrorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, ErrorList), False)
            Return ErrorList.Count = 0
        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' Saves the selected answer. On success the returned value becomes TaxReturnID, so a
            ' newly created record has its key for later refreshes and saves.
            Dim LogonResult = RENNONOR.DataLayer.TaxReturn_AlimonyReceived.Save(.TaxReturnID, .AlimonyReceivedYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
            If LogonResult.Success Then
                .TaxReturnID = LogonResult.ReturnValue
                IsDirty = False
            Else
                ' Non-validation failures are also logged; every failure shows the data layer's
                ' user message.
                If LogonResult.IsNotValidation Then MainForm.LogScreenProcResultError(LogonResult)
                MessageBoxHelper.ShowOK(LogonResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Row-version validation state is copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = LogonResult.HasRowVersionValidation
            Return LogonResult.Success
        End With
    End Function

#End Region

End Class

End Namespace
