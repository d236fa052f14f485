Imports RalnoRo

Namespace QualityDesc.List
    ''' <summary>
    ''' Loads the filter combo boxes and the quality description grid. On reload, it merges back
    ''' edited rows whose save failed.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#Region "REFRESH ROUTINES"
        Public Sub Refresh_Grid()

            With _cfg.Fields

                Try
                    'GET THE DATA
                    Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.QualityDesc.Get(Nothing, .TeamRoleIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue)

                    'CHECK IT HAS LOADED SUCCESSFULLY
                    If Not Grid_DATA.CacheItem.Success Then
                        ' Thrown into the catch below, so a failed load never reaches the grid or
                        ' clears ErrorData.
                        Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    'SET THE GRID PERMISSION TO 'VIEW' (NEEDED IN CASE THIS IS A RETRY AFTER 'REVERT' WHICH IS ONLY AVAILABLE IF PERMISSION IS 'EDIT')
                    .Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.View

                    'DO ANY FORMATTING/PRE AND POST PROCESSING HERE (e.g. COMBO BOX ID TO NAME CONVERSION)
                    Dim gridData = Grid_DATA.CacheItem.Data

                    'ADD EXTRA SYSTEM COLUMNS FOR BUSINESS RULES
                    gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' These system columns must keep this order and come before the error-row
                    ' merge. Error rows are copied into these tables by ItemArray position.
                    gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'IF THIS IS A REFRESH AFTER 'RETRY' THEN OVERWRITE (IN THE GRID TABLE) WITH THE ROW IN THE ERROR DATA TABLE WITH A MATCHING PRIMARY KEY
                    If .Grid.ErrorData IsNot Nothing Then
                        'WE'RE GOING TO CHECK IF WE CAN APPLY THE ROWS ON THE ERROR DATA TO THE GRID DATA, AND ONLY APPLY THOSE THAT CAN'T WE SHOULD LIST THE ROWS NOT APPLIED TO THE USER
                        Dim rowsReplacedFailed As New List(Of String)

                        For Each errorDataRow As Data.DataRow In .Grid.ErrorData.Rows

                            ' A DBNull ID reads as Nothing, so that row is treated as a new,
                            ' unsaved row rather than matched.
                            Dim errorDataRowID As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.QualityDescID.ColumnName)

                            ' Only rows with an ID can match an existing grid row. Rows without
                            ' one are always inserted.
                            If errorDataRowID.HasValue Then

                                'LOCATE COLUMN/ROW ON GRID DATA TABLE FOR THIS ROW FROM ERRORDATA TABLE
                                Dim gridDataRow = gridData.Rows.
                                    Cast(Of Object)().
                                    Select(Function(row As Object) DirectCast(row, Data.DataRow)).
                                    Where(Function(row As Data.DataRow) row.Field(Of Integer?)(Fields.Grid_Columns.QualityDescID.ColumnName) = errorDataRowID).
                                    Select(Function(row As Data.DataRow) row)

                                'CHECK WE FOUND A ROW
                                If Not gridDataRow.Any Then
                                    Dim errorMessage = errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                    ' The error text must be non-null and contain a "*", since
                                    ' only the part from the first "*" onward is listed. Without
                                    ' one, IndexOf gives -1, Substring throws, and the catch below
                                    ' aborts the screen.
                                    rowsReplacedFailed.Add($"{Fields.Grid_Columns.QualityDescID.ColumnName}: {errorDataRowID}{vbCrLf}{errorMessage.Substring(errorMessage.IndexOf("*"c))}{vbCrLf}" & "")

                                Else
                                    'SUBSTITUTE IN THE EDITS FROM THE ERRORDATA TABLE
                                    'REMEMBER TO INCLUDE THE SYSTEM COLUMNS (ERROR MESSAGES ETC)
                                    gridData.Rows(gridData.Rows.IndexOf(gridDataRow(0))).ItemArray = errorDataRow.ItemArray
                                End If
                            Else
                                'NEW ROW TO BE ADDED TO GRID
                                Dim newRow As Data.DataRow = gridData.NewRow
                                ' The copy is by position, so error rows must have the same column
                                ' order as gridData, including the five system columns added
                                ' above.
                                newRow.ItemArray = errorDataRow.ItemArray
                                ' Each new row goes in at index 0, so unsaved new rows show at the
                                ' top in reverse order. The last error row ends up first.
                                gridData.Rows.InsertAt(newRow, 0)
                            End If
                        Next

                        'ANY EDITED ROWS THAT COULD NOT BE PLACED ON THE GRID?
                        If rowsReplacedFailed.Count > 0 Then
                            ' This is shown before the grid is repopulated. Unmatched rows are
                            ' dropped, because ErrorData is cleared below.
                            WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, rowsReplacedFailed.ToArray))
                        End If

                        'IF THERE ARE MORE ROWS IN THE ERROR DATA TABLE THAT ARE NOT IN THE REPLACE FAILED LIST OR SUCCESSFULLY REPLACED EDITED ROWS LOADED INTO THE GRID
                        If .Grid.ErrorData.Rows.Count > rowsReplacedFailed.Count Then
                            'EDITED ROWS THAT COULD NO LONGER BE APPLIED TO THE GRID DATA
                            'ENABLE THE ROW ERROR (!) COLUMN
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Edit
                        Else
                            'DISABLE THE ROW ERROR (!) COLUMN
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                        End If

                        'TURN ON THE SAVE BUTTON
                        .Grid.IsDirty = True
                    Else
                        'DISABLE THE ROW ERROR (!) COLUMN
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden

                        'TURN OFF THE SAVE BUTTON
                        .Grid.IsDirty = False
                    End If

                    'CLEAR THE ERROR DATA TABLE TO SANITIZE IT (IF IT WAS POPULATED)
                    .Grid.ErrorData = Nothing

                    'POPULATE THE GRID
                    .Grid.RefreshGrid(gridData, Nothing)

                    'NOW WE CAN APPLY THE PERMISSIONS, SO WE DON'T OVERWRITE ACTION BUTTON PERMISSIONS DURING THE REFRESH
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As Common.Structures.ScreenDataException
                    ' Keeps the data layer's parameter text and user message so the critical-error
                    ' screen can show them.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' This checks the flag, not whether this call threw. An abort flag that is
                    ' already set also triggers the critical error.
                    If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Events are suppressed while the combo boxes load, so their change handlers do not
        ''' refresh the grid in the middle of loading.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields
                'SET SETTING SO EVENTS CAN BE SUPPRESSED DWHILE LOADING FILTERS
                WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                'ONLY CLEAR IF WE'VE NEVER LOADED INTO THIS INSTANCE OF THE FORM
                If Not _cfg.IsInitialised Then
                    'CLEAR SAVED FILTER SETTING
                    .TeamRoleIDFilterComboBox.SelectedValue = Nothing
                    ' Only on the first load. Later refreshes keep the user's filter choices when
                    ' the combo boxes are re-initialised.
                    .JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
                End If

                'LOAD IN TEAMROLEID COMBO BOX (FILTER PANEL)...
                FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.TeamRole.Get(Nothing, False, True)
                If Not FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM)
                ' Binds using the field names as value and display members. SelectedValue then
                ' holds the ID passed to the grid query.
                .TeamRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Data, Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME)

                'LOAD IN JOBTITLEGROUPID COMBO BOX (FILTER PANEL)...
                FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.JobTitleGroup.Get
                If Not FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM)
                .JobTitleGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Data, Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)

                Finally
                    WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

                'WE ONLY HAVE VALIDATION RULES ON THE FILTER PANEL AT THE MOMENT (THE MODAL BUTTON IS ON TOP OF THE FILTER PANEL)
                If _cfg.DataBinder.Filters_IsValid Then
                    ' Filters_IsValid always returns True, so the filter button is always set to
                    ' View here.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.View
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
                End If

            End With

        End Sub
#End Region

#Region "VALIDATION"
        ''' <summary>
        ''' Has no rules yet and always returns True.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

            End With

            Return True
        End Function
#End Region

    End Class

End Namespace
