' Loads and binds data for the editor, sharing state through the Configuration passed in.
' RefreshControls resets the unbound flag fields on first open, loads the single screen row for
' the current TaxReturnID into SCREENDATA.CacheItem, and copies four Boolean flags from it.
' RefreshTabFilters_MainTab fills the filter combo from the self-employment simple list.
' Refresh_Grid then queries the expense list by TaxReturnID and that combo's selection, adds
' helper columns and merges pending error rows back in. The grid and filter loaders turn failures
' into the Configuration's abort-and-close state and report it to the main form, while
' RefreshControls rethrows.
Imports AY = TELRAREL.Common.DAL.Silos.TaxAssessmentYear.Fields
Imports CBX = RalnoRo.WinForms.Controls.ComboBoxes
Imports F = TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmploymentExpense.Editor.Fields
Imports TRNUSSEE = TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentExpense.Fields
Imports G = TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentExpense.Fields.Grid_Columns
Imports GRD = RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor

Public Class DataBinder

#Region "CONSTRUCTOR..."

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set False by the constructor and again at the end of each RefreshControls that loads without
    ''' an abort; nothing in this class sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean

    Public Sub New(configuration As Configuration)
        IsDirty = False
        _cfg = configuration
        IsDirty = False
    End Sub
#End Region

#Region "LOAD ALL SCREEN DATA..."

    ''' <summary>
    ''' Needs TaxReturnID already set by RefreshControls; with no ID the cache is set to Nothing. A
    ''' failed query, a result that is not a single row, or a row whose TAXRETURNID is null each
    ''' throw ScreenDataException before SCREENDATA.CacheItem is assigned.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .TaxReturnID.HasValue
                Dim ScreenItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.Get(.TaxReturnID, Nothing)
                If ScreenItem.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(ScreenItem, False, False)

                If ScreenItem.IsSingleRow = False Then
                    'IF THIS ERROR HAPPENS WE NEED A "FILTER POPUP" ON THE RELATED COMBOBOX
                    Throw New TELRAREL.Common.Structures.ScreenDataException(ScreenItem, True, False)
                End If
                ' Indexing row 0 relies on the IsSingleRow check above.
                Dim KeyValue As Integer? = ScreenItem.Data.Rows(0).Field(Of Integer?)(TRNUSSEE.TAXRETURNID)
                If KeyValue.HasValue = False Then
                    Dim FilterText As String = "An error occurred while filtering results for 'Main_TaxSelfEmploymentIDFilterComboBox': 'TaxReturnID' is NULL"
                    Throw New TELRAREL.Common.Structures.ScreenDataException(FilterText, False, True, Nothing, ScreenItem.ParameterText)

                End If
                SCREENDATA.CacheItem = ScreenItem

            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub

#End Region

#Region "LOADERS/REFRESHER FUNCTIONS..."

    ''' <summary>
    ''' On first open (IsInitialised False) the four flags are cleared and TaxReturnID is taken from
    ''' SpawnParameters; on later calls the existing TaxReturnID is reused. Errors from
    ''' LoadScreenData reach the caller, with event suppression lifted first.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            'RESET VARIABLES ON EDITOR OPEN
            If _cfg.IsInitialised = False Then
                'ANY CONTROL BOUND ITEMS REFERENCED BY SP> e.g @IsNew BELONG TO THE CONTEXT OF _HOST 
                'DO NOT RESET THEM HERE
                .HasProformaData = False
                .HasTaxSelfEmploymentExpense_NonUS = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If
            Try
                LoadScreenData()
            Catch
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Throw
            End Try
            ' LoadScreenData never sets this flag, so this reacts to an abort already recorded on
            ' the shared Configuration; the flags then keep their reset values and IsDirty is left
            ' as is.
            If _cfg.IsAbortAndClose = True Then
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'UNBOUND CONTROLS
            If .TaxReturnID.HasValue Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TRNUSSEE.HASPROFORMADATA, True)
            If .TaxReturnID.HasValue Then .HasTaxSelfEmploymentExpense_NonUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TRNUSSEE.HASTAXSELFEMPLOYMENTEXPENSE_NONUS, True)
            If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TRNUSSEE.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TRNUSSEE.TAXRETURNSTATUSID_ISFINAL, True)

            
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub


#Region "GRID REFRESH AND MANIPULATION..."

    ''' <summary>
    ''' With no TaxReturnID the grid is only disabled. Otherwise it reloads from the list query
    ''' filtered by the combo's SelectedValue and appends five helper columns whose defaults are
    ''' True, False, False, False and an empty string.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try
                IF .TaxReturnID.HasValue Then 

                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.Get(.TaxReturnID, .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue)
                    If Grid_DATA.CacheItem.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editor
                    Dim DT As DataTable = Grid_DATA.CacheItem.Data
                    'ADD GRID COLUMNS REQUIRED FOR LOGIC
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                    ' Copying ItemArray assumes each error row has DT's column layout, including
                    ' the five helper columns just added. A keyed error row replaces the loaded
                    ' row with the same TaxSelfEmploymentExpenseID; one whose row no longer exists
                    ' is listed in a message instead. A row with no key is inserted at the top.
                    If .Grid.ErrorData IsNot Nothing Then
                        Dim badData As New List(Of String)
                        Dim keyVal As Integer?
                        For Each error_row As DataRow In .Grid.ErrorData.Rows
                            keyVal = error_row.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentExpenseID.ColumnName)
                            If keyVal.HasValue
                                Dim match = From row As DataRow In DT.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentExpenseID.ColumnName) = keyVal Select row
                                If match.Any = False Then
                                    Dim errorText As String = error_row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the error text from the first '*' onward, so the
                                    ' stored text is expected to contain one.
                                    Dim cleanErrorText = errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine
                                    badData.Add(Fields.Grid_Columns.TaxSelfEmploymentExpenseID.ColumnName & ": " & keyVal & vbNewLine & cleanErrorText)
                                Else
                                    Dim rowIndex As Integer = DT.Rows.IndexOf(match(0))
                                    DT.Rows(rowIndex).ItemArray = error_row.ItemArray
                                End If
                            Else
                                Dim newrow As DataRow = DT.NewRow
                                newrow.ItemArray = error_row.ItemArray
                                DT.Rows.InsertAt(newrow, 0)
                            End If
                        Next
                        If badData.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbNewLine & vbNewLine & "Rows affected:" & vbNewLine & vbNewLine & String.Join(vbNewLine, badData.ToArray), False)
                        ' The error button stays viewable only if some error row was placed on the
                        ' grid: with 3 error rows of which 1 was missing, 3 > 1 gives Viewer; with
                        ' 2 of 2 missing it is Disabled.
                        If (.Grid.ErrorData.Rows.Count > badData.Count) Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewer
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        End If
                        ' The grid counts as dirty when error rows were merged in, and clean after
                        ' a plain reload.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        .Grid.IsDirty = False
                    End If

                    ' ErrorData is used once and cleared, so a later refresh shows only the
                    ' queried rows.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(DT, Nothing)
                    .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editor

                Else

                    .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                End If
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch cdx As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cdx, cdx.Message, cdx.ParameterText, cdx.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSSelfEmploymentExpense\TaxReturn_NonUSSelfEmploymentExpense.Editor\DataBinder.vb", "Refresh_Grid")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSSelfEmploymentExpense\TaxReturn_NonUSSelfEmploymentExpense.Editor\DataBinder.vb", "Refresh_Grid")

            Finally
                If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try
        End With
    End Sub
#End Region


    ''' <summary>
    ''' On first open the combo's selection is cleared, then its items are reloaded for the current
    ''' TaxReturnID with TAXSELFEMPLOYMENTID as value and BUSINESSFULLNAME as display. Refresh_Grid
    ''' reads this selection, so the combo needs filling before the grid is loaded.
    ''' </summary>
    Public Sub RefreshTabFilters_MainTab()
        Try

            With _cfg.Fields

                If Not _cfg.IsInitialised Then
                    .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
                End If

                TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.Get(.TaxReturnID, Nothing, True, False, Nothing)
                If TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM, False, False)
                ' Suppression covers only Initialize; SelectFirstItem runs after it is lifted, so
                ' its selection change is not suppressed.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                .Main_TaxSelfEmploymentIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, TELRAREL.Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList.Fields.BUSINESSFULLNAME)
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                If .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue Is Nothing Then .Main_TaxSelfEmploymentIDFilterComboBox.SelectFirstItem()

            End With
        Catch cdx As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(cdx, cdx.Message, cdx.ParameterText, cdx.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSSelfEmploymentExpense\TaxReturn_NonUSSelfEmploymentExpense.Editor\DataBinder.vb", "RefreshTabFilters_MainTab")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSSelfEmploymentExpense\TaxReturn_NonUSSelfEmploymentExpense.Editor\DataBinder.vb", "RefreshTabFilters_MainTab")

        Finally
            If _cfg.IsAbortAndClose = True Then My.Forms.MainForm.ScreenCriticalError(_cfg)

        End Try
    End Sub

#End Region

#Region "VALIDATE TAB FILTERS..."

    ''' <summary>
    ''' Performs no checks and always returns True.
    ''' </summary>
    Public Function MainTabFilters_IsValid() As Boolean
        With _cfg.Fields

        End With
        Return True
    End Function
#End Region

End Class
End Namespace
