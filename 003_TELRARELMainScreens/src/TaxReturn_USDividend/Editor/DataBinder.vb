Imports Newtonsoft.Json
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn_USDividend.Editor
''' <summary>
''' Loads, shows and saves the US dividend section of one tax return; TaxReturnID decides whether a
''' stored record is read.
''' </summary>
Public Class DataBinder


    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        IsDirty = False

    End Sub

    ''' <summary>
    ''' Sets CacheItem to Nothing when there is no TaxReturnID. Throws when the fetch fails or does
    ''' not return exactly one row.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim CacheItem = RENNONOR.DataLayer.TaxReturn_USDividend.Get(.TaxReturnID, Nothing)
                If Not CacheItem.Success Then Throw New ScreenDataException(CacheItem, False, False)
                If Not CacheItem.IsSingleRow Then Throw New ScreenDataException(CacheItem, True, False)
                SCREENDATA.CacheItem = CacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' SUPPRESS FORM LEVEL EVENTS WHILE WE RESET THE FIELDS
            WFSV.IsSuppressEvents = True

            ' RESET FIELDS
            If Not _cfg.IsInitialised Then

                .ClientID = Nothing

                .HasTaxDividend_US = False

                .IsNotValidNationality = False

                .TaxReturnID = Nothing

                .TaxReturnStatusID_IsFinal = False

                .VersionNo = Nothing

                .USDividendForm1099AnswerTypeIDComboBox.SelectedValue = CType(Nothing, Integer?)

                .USDividendYNAnswerIDComboBox.SelectedValue = CType(Nothing, Integer?)

                ' Must run after the reset above and before LoadScreenData, which reads
                ' TaxReturnID to choose the record.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

            End If

            ' RESET INITIAL VALUES FROM DATABASE
            LoadScreenData()

            ' Events must be resumed before exiting, or the form stays suppressed after the abort.
            If _cfg.IsAbortAndClose Then
                ' SCREEN NOT VALID 
                ' ABORT
                WFSV.IsSuppressEvents = False ' RESET ALL EVENTS BEFORE ABORT PROCESSING
                Exit Sub
            End If

            ' IF VALID POPULATE FIELDS WITH INITAL DATA
            If Not .TaxReturnID Is Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USDividend.Fields.CLIENTID, True)

            If Not .TaxReturnID Is Nothing Then .HasTaxDividend_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USDividend.Fields.HASTAXDIVIDEND_US, True)

            If Not .TaxReturnID Is Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USDividend.Fields.ISNOTVALIDNATIONALITY, True)

            If Not .TaxReturnID Is Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USDividend.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            If Not .TaxReturnID Is Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USDividend.Fields.VERSIONNO, True)


            '-------------------------------------------------------------------------------
            ' CONTROLS
            '-------------------------------------------------------------------------------
            ' COMBOBOXES
            SCREENDATA.USDividendForm1099AnswerTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.Form1099AnswerType.Get(Nothing, Nothing)
            If Not SCREENDATA.USDividendForm1099AnswerTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USDividendForm1099AnswerTypeIDComboBox_CACHEITEM, False, False)
            .USDividendForm1099AnswerTypeIDComboBox.Initialize(SCREENDATA.USDividendForm1099AnswerTypeIDComboBox_CACHEITEM.Data, Silos.Form1099AnswerType.Fields.FORM1099ANSWERTYPEID, Silos.Form1099AnswerType.Fields.FORM1099ANSWERNAME)
            If Not .TaxReturnID Is Nothing Then .USDividendForm1099AnswerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USDividend.Fields.USDIVIDENDFORM1099ANSWERTYPEID, True)

            SCREENDATA.USDividendYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.USDividendYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USDividendYNAnswerIDComboBox_CACHEITEM, False, False)
            .USDividendYNAnswerIDComboBox.Initialize(SCREENDATA.USDividendYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            If Not .TaxReturnID Is Nothing Then .USDividendYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USDividend.Fields.USDIVIDENDYNANSWERID, True)


            ' RESUME FORM EVENTS AND ENABLE CHANGE PROCESSING LOOP
            WFSV.IsSuppressEvents = False
            ' Loading values is not a user change, so the screen starts clean after every refresh.
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
        ' CALLED AFTER ALL SCREENS/GRIDS ARE SETUP AND CAN BE USED BY THOSE PROCESSES TO SET INITIAL FIELD VALUES 
    End Sub

#Region "GRID spcHas_US_Dividend - Grid_List"

    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try

                ' A record with no TaxReturnID has no dividend rows yet, so the grid stays
                ' read-only.
                If Not .TaxReturnID Is Nothing Then

                    ' CACHE GRID DATA
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxDividend_USList.Get(.TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                    ' ENABLE GRID
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.READWRITE

                    ' ADD ADDITIONAL COLUMNS NOT HELD ON THE TABLE
                    ' ADD COLUMN - IS VALID - BIT COLUMN ASSUMED TO BE FALSE UNTIL VALIDITY CHECK IS PERFORMED
                    ' SET THE DEFAULT VALUE TO TRUE - ASSUMED VALID UNTIL CHECKED
                    Dim GridData As DataTable = Grid_DATA.CacheItem.Data
                    ' These columns must be added before the error merge, because copied error
                    ' rows carry values for them.
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                    ' ADD COLUMN - IS DELETED
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    ' ADD COLUMN - HASCHANGED - BIT COLUMN
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    ' ADD COLUMN - ERRORFLAG - BIT COLUMN
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    ' ADD COLUMN - ERRORTEXT - STRING COLUMN
                    GridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' CHECK EXISTING ERROR VALUES
                    ' REPLACE ANY GRID ROWS WITH CHANGES
                    ' ADD ANY NEW ERROR ROWS
                    If Not .Grid.ErrorData Is Nothing Then
                        ' Collects errors whose grid row was not found.
                        Dim ErrorList As New List(Of String)
                        For Each ErrorRow As DataRow In .Grid.ErrorData.Rows

                            ' GET KEY VALUES FROM ERROR ROW
                            Dim PIDTaxDividend_US? As Integer = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxDividendID.ColumnName)

                            If Not PIDTaxDividend_US Is Nothing Then

                                ' FIND MATCHING GRID ROW - REPLACE ERROR ROW ON GRID ROW
                                Dim GridRow = (From row As DataRow In GridData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxDividendID.ColumnName) = PIDTaxDividend_US Select row)
                                If Not GridRow.Any() Then
                                    ' GRID ROW NOT FOUND - IE ERROR HAS BEEN SENT BACK FOR A ROW DELETED BY REFRESH PROCESS OR SAVE PROCESS WITH REFRESH
                                    ' LEAVE THE GRID ROW NO LONGER EXISTS - UPDATED BY ANOTHER USER - THE ERROR TO STAY ON THE ERROR DATA TABLE UNTIL ITS REFRESHED OR REMOVED BY USER
                                    Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Lists the key with the error text from its first "*" onward;
                                    ' this is shown in one message after the loop instead of on
                                    ' the grid.
                                    ErrorList.Add($"{Fields.Grid_Columns.TaxDividendID.ColumnName}: {PIDTaxDividend_US}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbCrLf}")
                                Else
                                    ' COPY ERROR ROW ONTO THE GRID ROW
                                    GridData.Rows(GridData.Rows.IndexOf(GridRow(0))).ItemArray = ErrorRow.ItemArray
                                End If
                            Else
                                ' ADD ON ANY NEW ERROR ROWS
                                Dim NewRow As DataRow = GridData.NewRow
                                NewRow.ItemArray = ErrorRow.ItemArray
                                ' Rows with no key have never been saved, so they cannot match a
                                ' grid row; they are placed at the top so they are seen first.
                                GridData.Rows.InsertAt(NewRow, 0)
                            End If
                        Next

                        ' SHOW ERROR LIST ROWS AFFECTED
                        If ErrorList.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, ErrorList.ToArray)}", False)
                        End If

                        ' MAKE THE ERROR SAVE CHANGES BUTTON ACTIVE IF ERRPRS PRESENT
                        If .Grid.ErrorData.Rows.Count > ErrorList.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.READWRITE_DELETE
                        Else
                            ' ALL ERRORS WERE NO LONGER VALID - PASTED ONTO AN UPDATED GRID BY ANOTHER USER OR DELETED
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.READ
                        End If

                        ' MUST BE CALLED AFTER GRID REPLACE ERRORS PROCESSED
                        ' MAKE GRID DIRTY 
                        .Grid.IsDirty = True

                    Else

                        ' NO ERRORS - ERROR BUTTON COLUMN INACTIVE
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.READ
                        .Grid.IsDirty = False

                    End If

                    ' THIS WILL POPULATE THE GRID WITH DATA AND REFRESH THE GRID CONTROL
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(GridData, Nothing)

                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.READWRITE

                Else
                    ' NEW SCREEN RECORD
                    ' DISABLE GRID
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.READ

                End If

                ' Applies whichever permission the branch above set, in both the new-record and
                ' loaded cases.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException

                ' ScreenDataException carries parameter and user message detail; any other
                ' exception is passed on without them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                ' ABORT AND CLOSE APPLICATION ON DATA DEFECT
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End With


    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when no validation error was collected; collected errors are shown
    ''' together in one message.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            ' COLLECTION WILL HOLD VALIDATION ERRORS
            Dim ValidationErrorList As New List(Of String)

            If ValidationErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationErrorList), False)
            End If

            Return ValidationErrorList.Count = 0

        End With

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            ' SAVE MAIN SCREEN RECORD FIRST
            Dim ProcResult = RENNONOR.DataLayer.TaxReturn_USDividend.Save(.TaxReturnID, .USDividendYNAnswerIDComboBox.SelectedValue, Nothing, .USDividendForm1099AnswerTypeIDComboBox.SelectedValue, Nothing)

            If ProcResult.Success Then

                ' A new record gets its key here, so later saves and grid loads use the stored
                ' record.
                .TaxReturnID = ProcResult.ReturnValue
                IsDirty = False

            Else

                ' Validation failures are expected user outcomes and are only shown; other
                ' failures are also logged.
                If ProcResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(ProcResult)
                End If
                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)

            End If

            ' SET ROWVERSION VALIDATION PROPERTY FOR Configuration TO DETECT WHEN IT IS APPROPRIATE 
            ' TO SHOW LOCKED RECORD VALIDATION MESSAGE FROM PROCEDURES
            ' SUCCESS = TRUE WILL RESET VALIDATION TRUE TO FALSE. NO VALIDATION TRUE WILL NOT RESET VALIDATION TRUE TO FALSE
            _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

            ' RETURN SUCCESS STATUS
            Return ProcResult.Success

        End With

    End Function


End Class
End Namespace
