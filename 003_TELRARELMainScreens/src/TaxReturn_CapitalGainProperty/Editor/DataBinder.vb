Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.UI.Data
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI.Design
Imports Telerik.WinControls.Styles
Imports RalnoRo.WinForms.Controls.Grid
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Main.Screens.TaxReturn_CapitalGainProperty.Editor
Imports System.Windows.Forms.Layout
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures.SP
Imports TELRAREL.Common.Structures.BE
Imports API = TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainProperty

Namespace TaxReturn_CapitalGainProperty.Editor
''' <summary>
''' Loads the capital gain property answer and its grid rows into the screen controls, and saves the
''' answer back for one tax return.
''' </summary>
Public Class DataBinder

#Region "Variables Setup"

    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean

    Public Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

#End Region

#Region "Screen Control Functionality"

    ''' <summary>
    ''' A new binder starts with the screen marked as not dirty.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        IsDirty = False ' This prevents the onscreen changes at load being saved
        _cfg = configuration
        IsDirty = False ' This prevents the onscreen changes at load being saved
    End Sub

#End Region

#Region "Load Screen Data"

    ''' <summary>
    ''' A null TaxReturnID means a new record, so CacheItem is set to Nothing. Every later read of
    ''' CacheItem is guarded by the same check.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields ' means we don't need to keep referring to _ctl

            ' LOAD THE CACHE ITEM FOR THE SCREENS MAIN RECORD DATA, PARENT IN THIS CASE
            If .TaxReturnID IsNot Nothing Then
                Dim ScreenCacheItem = RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.Get(.TaxReturnID)
                If Not ScreenCacheItem.Success Then Throw New ScreenDataException(ScreenCacheItem)
                ' The screen reads its values with GetSingleValue, so exactly one row is required.
                If Not ScreenCacheItem.IsSingleRow Then Throw New ScreenDataException(ScreenCacheItem, True) ' This is a SP giving Multiple Rows Of Data
                SCREENDATA.CacheItem = ScreenCacheItem
            Else ' No Identity yet, so no record in DB (New Record)
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

#End Region

#Region "Refresh Controls"

    ''' <summary>
    ''' Fills the screen controls from the cached record. Events stay suppressed while the values
    ''' are set, so filling the controls does not trigger saves.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields ' means we don't need to keep referring to _ctl

            ' ---------------------------------------------------------------------------------------------------------------
            ' DISABLE EVENTS HERE THAT MIGHT FIRE AND SAVE THE SCREEN WHILE POPULATING FIELDS
            ' USE THIS BLOCK TO DISABLE ANY EVENTS CAUSED BY CHANGING CONTROL VALUES UNTIL THE SCREEN IS LOADED, BUT LATER
            ' THESE ARE RE-ENABLED BEFORE END OF THIS SUB
            ' ---------------------------------------------------------------------------------------------------------------
            WFSV.IsSuppressEvents = True
            Try

            ' SETUP PARENT IDENTITY CONTROLS - SO WE KNOW WHAT UNIQUE RECORD TO WORK WITH
            If Not _cfg.IsInitialised Then ' CONTROLS ARE BEING INITIALIZED IN THEIR DEFAULT DESIGN-TIME STATE, SO SET DESIGN-TIME DEFAULTS
                ' Defaults are set only on the first refresh. Later refreshes keep TaxReturnID, so
                ' a saved record is reloaded rather than reset.
                .ClientID = Nothing
                .HasTaxCapitalGainProperty = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .CapitalGainPropertyYNAnswerIDComboBox.SelectedValue = Nothing
                ' POPULATE THE IDENTITY PRIMARY KEY VALUES FOR EACH CONTROL THAT HAS A PRIMARY KEY FROM SPAWN PARAMS
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID ' Set the screen(parent) primary key value from any spawn params
            End If

            ' LOAD THE SCREEN DATA
            LoadScreenData()
            ' Events are also turned back on here before returning early.
            If _cfg.IsAbortAndClose Then ' something went very wrong
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' ---------------------------------------------------------------------------------------------------------------
            ' LOAD THE MAIN SCREEN DATA
            ' POPULATE DATABOUND SCREEN READ-WRITE CONTROLS BASED ON DATA LIST FROM SQL, FROM THE PRIMARY PROCEDURE LIST(S)
            ' NOTES:
            '      * THIS SUB MUST ALWAYS INCLUDE THE CREATOR OR OWNER ID IF ONE EXISTS ON THE SCREEN SO THAT THE SCREEN
            '        CAN BE RE-SAVED AFTER EDITING WITHOUT ERROR
            '      * ONLY DO RETURN COLUMN VALUE ASSIGNMENTS FROM ONE PRIMARY PROC, THE MAIN ONE
            ' ---------------------------------------------------------------------------------------------------------------

            ' SET THE SCREEN(PARENT)'S IDENTITY CONTROL VALUE(S) BASED ON BUSINESS OBJECT(SP) COLUMN VALUES
            If .TaxReturnID IsNot Nothing Then
                ' CacheItem is Nothing for a new record, so each read is skipped while TaxReturnID
                ' is Nothing.
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(API.Fields.CLIENTID)
            End If

            ' SET THE OTHER SCREEN CONTROL VALUES BASED ON BUSINESS OBJECT(SP) COLUMN VALUES

            If .TaxReturnID IsNot Nothing Then
                .HasTaxCapitalGainProperty = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(API.Fields.HASTAXCAPITALGAINPROPERTY)
            End If
            If .TaxReturnID IsNot Nothing Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(API.Fields.ISNOTVALIDNATIONALITY)
            End If
            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(API.Fields.TAXRETURNSTATUSID_ISFINAL)
            End If

            ' LOAD THE COMBOBOXES 
            ' A Screen has Two Combobox Load Methods:
            ' 1.  EASY LOAD - Load Combobox by passing just the SQL Procedure and no filter parameters - This Loads ALL Items in SQL Table into COMBOBOX
            ' 2.  COMPLEX LOAD - Load Combobox by passing SQL Procedure and filter parameters - This Loads ONLY filter parameter applicable Items in SQL Table into COMBOBOX
            ' In Both Load Methods, the Combobox Data Source is cached to enable a fast filter so all items are loaded once and managed by Filter State 

            ' EASY COMBOBOXLOAD EXAMPLE - This Combobox Grabs the WHOLE DATAROWLIST of YNAnswer and Creates Combobox Items for each row
            ' These Combobox Items Are Loaded Once And Filtered As Needed
            SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
            If Not SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM)
            ' The combo box items are loaded before the saved answer is selected below.
            .CapitalGainPropertyYNAnswerIDComboBox.Initialize(SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

            ' Now Set The Combobox Value
            If .TaxReturnID IsNot Nothing Then
                .CapitalGainPropertyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(API.Fields.CAPITALGAINPROPERTYYNANSWERID)
            End If
            Finally

            ' ---------------------------------------------------------------------------------------------------------------
            ' RE-ENABLE ANY LATE EVENTS DISABLED 
            ' ---------------------------------------------------------------------------------------------------------------
            WFSV.IsSuppressEvents = False
            End Try
            ' Filling the controls above must not count as user edits, so dirtiness is reset only
            ' after all values are set.
            IsDirty = False ' This defaults the screen back to not dirty (no changes)
        End With ' End Config.Fields ' means we don't need to keep referring to _ctl
    End Sub


    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' Loads the child property rows for the tax return, adds the grid's state-tracking columns,
    ''' and merges back rows that failed to save.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields ' means we don't need to keep referring to _ctl

            Try

                ' HERE WE POPULATE THE GRID WITH REQUIRED SQL DATA
                ' 1. POPULATE THE GRID WHEN THE SCREEN IS LOADED
                ' 2. MANAGE THE EXISTING GRID DATA AFTER SAVING THE GRID EDITS (MAINTAINS THE RECORD KEY VALUES WITHOUT requerying the database)
                ' 3. Offer to Add New Row in List
                ' 4. Send back a list Of Primary key values that have been deleted, new and old updated to prevent a requery of the database in a Manainer Gridview

                ' CHECK WE HAVE AN EXISTING PARENT KEY (RECORD) TO LOAD CHILDREN FOR
                If .TaxReturnID IsNot Nothing Then

                    ' POPULATE THE GRID CONTROL (1)
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxCapitalGainProperty_List.Get(.TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem) ' REMOVE IF GRID IS ADDED AS CHILD AFTER MAIN SAVE
                    ' UNLOCK CONTROL (making control available - work it out from the primary record state)
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.FullControl ' Allow Add/Edit/Delete buttons to be used by the screen
                    ' NOW PUT THE GRID DATA INTO A DATATABLE READY TO BIND TON GRID
                    Dim DT = Grid_DATA.CacheItem.Data
                    ' Now add our custom columns that are used to track state and happenings at Grid level
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' Loaded rows start as valid, not deleted, unchanged and with no error text.
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                    ' ErrorData holds rows from a failed grid save. Their values are merged over
                    ' the reloaded rows so the user sees the edits and errors again.
                    If .Grid.ErrorData IsNot Nothing Then
                        Dim AffectedRowText As New List(Of String)
                        For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
                            Dim ErrorChildRow = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainPropertyID.ColumnName)
                            If ErrorChildRow IsNot Nothing Then
                                Dim ErrorChildDataRow = (From row As DataRow In DT.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxCapitalGainPropertyID.ColumnName) = ErrorChildRow Select row)
                                ' The row's ID is no longer in the freshly loaded list, so its
                                ' error cannot be attached to a grid row and is listed in a
                                ' message instead.
                                If Not ErrorChildDataRow.Any Then
                                    Dim CurrentErrors = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the part of the error text from its first '*' onward is
                                    ' listed.
                                    AffectedRowText.Add($"{Fields.Grid_Columns.TaxCapitalGainPropertyID.ColumnName}: {ErrorChildRow}{vbCrLf}{CurrentErrors.Substring(CurrentErrors.IndexOf("*"c)) & vbCrLf}")
                                Else
                                    ' ItemArray copies by position, so ErrorData must hold the
                                    ' same columns in the same order as DT after the tracking
                                    ' columns are added. Only the first row with a matching ID
                                    ' takes the failed edit's values, replacing what was just read
                                    ' from the database.
                                    DT.Rows(DT.Rows.IndexOf(ErrorChildDataRow.ElementAtOrDefault(0))).ItemArray = ErrorRow.ItemArray
                                End If
                            Else
                                ' A row with no ID was never inserted, so it cannot match a
                                ' database row; it is put back at the top of the grid instead.
                                Dim NewRow = DT.NewRow
                                NewRow.ItemArray = ErrorRow.ItemArray
                                DT.Rows.InsertAt(NewRow, 0)
                            End If
                        Next
                        If AffectedRowText.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbNewLine, AffectedRowText.ToArray)}")
                        End If
                        ' The error button shows only if at least one error row landed on the
                        ' grid. For example, 3 error rows with 1 missing gives 3 > 1, so the
                        ' button shows; 2 rows both missing gives 2 > 2 as false, so it is hidden.
                        ' Rows with no ID are never counted as missing.
                        If .Grid.ErrorData.Rows.Count > AffectedRowText.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadAndWrite
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                        End If
                        ' Re-shown failed rows are still unsaved, so the grid stays dirty until
                        ' they are saved again.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                        .Grid.IsDirty = False
                    End If
                    ' Cleared after merging so that the next refresh does not apply the same
                    ' errors again.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(DT) ' This Sets The grid To Read Only (Display Mode)
                    ' Restored after RefreshGrid so that later permission changes start from full
                    ' control.
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.FullControl ' set back to it's default state so future permission application works

                Else
                    ' THERE IS NO KEY YET, SO LOCK THE GRID AND RETURN NO DATA AGAINST IT
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                End If

                ' Applies FullControl when a parent key exists and NoAccess when it does not.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch seEx As ScreenDataException
                _cfg.SetAbortAndClose(seEx, seEx.Message, seEx.ParameterText, seEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Any failure in this sub sets the abort flag, and the critical error is then
                ' reported from here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Returns True only when no validation messages were collected. All messages are shown
    ''' together in one box.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields ' means we don't need to keep referring to _ctl

            ' ---------------------------------------------------------------------------------------------------------------
            ' PERFORM ANY PRESAVE VALIDATION TO GET THE MAIN CONTROLS (BACK TO NON-DB BASED) VALID STATE
            ' PUT ALL VALIDATIONS IN HERE TO 
            '       1. GET THE USER TO CORRECT ISSUES BEFORE SAVING
            '       2. DO QUICK VALIDATIONS CUSTOMISED AT FORM LEVEL WITHOUT NEEDING A DATABASE ROUNDTRIP
            '       3. Improve MANAINITY BY PUTTING ALL VALIDATIONS TOGETHER IN ONE PLACE
            ' ---------------------------------------------------------------------------------------------------------------

            Dim ErrorList As New List(Of String)

            If ErrorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, ErrorList), False)
            Return ErrorList.Count = 0 ' can save if no error(s)
        End With ' End Config.Fields ' means we don't need to keep referring to _ctl
    End Function

    ''' <summary>
    ''' Saves the yes/no answer for the tax return. HasRowVersionValidation is set on every call,
    ''' whether the save succeeded or not.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields ' means we don't need to keep referring to _ctl

            ' ---------------------------------------------------------------------------------------------------------------
            ' HERE WE SAVE ONLY DATA CHANGED ON THE MAIN PART OF THE SCREEN USING APPROPRIATE SQL PROCEDURES AND READ DATA 
            ' BACK INTO CONTROLS
            ' ---------------------------------------------------------------------------------------------------------------
            Dim SaveResult = RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.Save(.TaxReturnID, .CapitalGainPropertyYNAnswerIDComboBox.SelectedValue)
            If SaveResult.Success Then
                ' SET THE SCREENS IDENTITY PARENT CONTROL TO THE SCREENS PARENT IDENTITY VALUES
                ' THIS MEANS THAT ANY SUBSEQUENT SAVES ARE UPDATES, AND NOT ANOTHER INSERT OF SAME THING
                .TaxReturnID = SaveResult.ReturnValue
                ' ALWAYS RESET TO NOT DIRTY FOR THE INDIVIDUAL CONTROLS AND THE OVERALL SCREEN
                ' GOOD WAY TO IDENTIFY CONTROLS CHANGED IN DEV ENVIRONMENT AND UPDATE CODE 
                IsDirty = False ' This button is saved, so screen is not new or different to what it was before

            Else ' SAVE ERROR MESSAGE MUST BE SHOWN

                ' OUTPUT THE ISSUE
                If SaveResult.IsNotValidation Then
                    ' Only failures that are not validation errors are logged. Validation failures
                    ' are just shown to the user.
                    MainForm.LogScreenProcResultError(SaveResult)
                End If

                ' TELL USER WHAT HAPPENED
                MessageBoxHelper.ShowOK(SaveResult.UserErrorMessage)
            End If

            ' report to the configuration if a row version caused the error so that a tailored message can be shown
            ' it is imperative to make the previous result specific to the parent row at save of the parent
            _cfg.HasRowVersionValidation = SaveResult.HasRowVersionValidation

            ' Tell calling code if the save worked 
            Return SaveResult.Success

        End With ' End Config.Fields ' means we don't need to keep referring to _ctl

    End Function

#End Region

End Class
End Namespace
