' Loads, merges and saves the rows of four editable grids on one screen, and fills the combos that
' filter and look up their data. Each Refresh_ method fetches rows through RENNONOR.DataLayer
' using the fragment filter combo's value. It adds five state columns, then merges back any rows a
' previous save left in the grid's ErrorData before binding and applying permissions. The three
' _Save functions go the other way: they send deleted and edited rows one by one and copy each
' failed row into ErrorData, so the next refresh shows it again with its error. Failures during
' refresh are routed to the shared configuration's abort-and-close handling rather than rethrown.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Diagnostics.CodeAnalysis

Imports RalnoRo.Reporting
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace DBFragmentField.Details
        ' ReSharper disable once MemberCanBePrivate.Global
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration; every method reaches the grids, filter combos, custom
        ''' methods and abort state only through this object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Separate from each grid's own IsDirty flag, which is the one the save functions check
        ''' and the refresh methods set.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' The configuration must already hold its Fields before any refresh or save method is
        ''' called, because each one reads _cfg.Fields first.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#Region "REFRESH GRID DATA"

        ''' <summary>
        ''' Rebuilds the fragment grid from the data layer for the fragment currently chosen in the
        ''' main filter combo. The steps are: fetch, add the state columns, overlay pending error
        ''' rows, clear ErrorData, bind the table, then apply permissions. Binding comes after the
        ''' merge so the grid only ever receives the merged table.
        ''' </summary>
        Public Sub Refresh_FragmentGrid()

            Dim cfg_Fields As Fields = _cfg.Fields

            Try

                ' A failed fetch is turned into a ScreenDataException carrying the cache item,
                ' which the Catch below hands to SetAbortAndClose with its message, parameter text
                ' and user message.
                FragmentGrid_DATA.CacheItem = RENNONOR.DataLayer.Fragment.Get(cfg_Fields.FragmentIDFilterComboBox.SelectedValue)
                If Not FragmentGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(FragmentGrid_DATA.CacheItem)
                End If

                'Assign the CanRuntimeUpdate and SetIsNotPersisted column manually
                cfg_Fields.FragmentGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                'Get the data table and add boolean columns required by the Grid

                ' CacheItem.Data hands out a copy, so the state columns go on the one the grid shows
                Dim dtResultSet As DataTable = FragmentGrid_DATA.CacheItem.Data
                ' The state columns are added to the fetched table before any error rows are
                ' copied in, so error rows whose ItemArray includes these columns line up with the
                ' table's columns.
                With dtResultSet

                    ' New rows take these defaults: valid, not deleted, unchanged, no error flag
                    ' and an empty error text. The save functions read ISDELETED and HASCHANGED to
                    ' decide which rows to send.
                    .Columns.Add(New DataColumn(Fields.FragmentGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.FragmentGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.FragmentGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.FragmentGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.FragmentGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                    ' ErrorData holds rows kept back from an earlier failed save. Each error row
                    ' falls into one of three cases: its FragmentID is null, it matches a fetched
                    ' row, or it matches nothing.
                    If cfg_Fields.FragmentGrid.ErrorData IsNot Nothing Then

                        Dim errorRows As New List(Of String)

                        For Each r As DataRow In cfg_Fields.FragmentGrid.ErrorData.Rows

                            ' The key is read as a nullable integer so a row that was never saved,
                            ' and so has no ID yet, takes the insert branch below instead of
                            ' failing the cast.
                            Dim currentId As Integer? = r.Field(Of Integer?)(Fields.FragmentGrid_Columns.FragmentID.ColumnName)

                            If currentId.HasValue Then

                                ' Finds every fetched row with the same FragmentID; the query is
                                ' run again by Any and by rows(0) below, and only the first match
                                ' is overwritten.
                                Dim rows As IEnumerable(Of DataRow) = From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.FragmentGrid_Columns.FragmentID.ColumnName) = currentId Select row

                                ' No matching row means the record is gone from the fetched data,
                                ' so it cannot be shown; it is only reported in the message below.
                                If Not rows.Any Then
                                    Dim messageText As String = r.Field(Of String)(Fields.FragmentGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Builds one report entry from the key column name, the ID and
                                    ' the error text from its first "*" onward. Example: ID 12
                                    ' with text "Save failed *Name required" gives "FragmentID:
                                    ' 12", a line break, then "*Name required".
                                    errorRows.Add($"{Fields.FragmentGrid_Columns.FragmentID.ColumnName}: {currentId}{vbCrLf}{messageText.Substring(messageText.IndexOf("*"c))}{vbCrLf}")
                                Else
                                    ' Replaces every value of the matched row with the error row's
                                    ' values, including its ERRORFLAG and ERRORTEXT, so the user's
                                    ' unsaved edits and the error appear in place of the fresh
                                    ' data.
                                    .Rows(.Rows.IndexOf(rows(0))).ItemArray = r.ItemArray
                                End If
                            Else
                                ' An error row without an ID is added as a new row at position 0,
                                ' so unsaved new rows appear at the top of the grid.
                                Dim n As DataRow = .NewRow()
                                n.ItemArray = r.ItemArray
                                .Rows.InsertAt(n, 0)
                            End If
                        Next

                        ' One message box lists all error rows that could not be placed, rather
                        ' than one box per row.
                        If errorRows.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorRows.ToArray)}")
                        End If

                        ' The error button column is shown read-only when at least one error row
                        ' landed in the grid, and hidden otherwise. Example: 3 error rows with 1
                        ' unmatched gives 3 > 1, so ReadOnly; 2 error rows both unmatched gives 2
                        ' > 2 false, so Hidden.
                        If cfg_Fields.FragmentGrid.ErrorData.Rows.Count > errorRows.Count Then
                            Fields.FragmentGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.FragmentGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Marking the grid dirty after restoring error rows means a following save
                        ' sends them again without the user having to touch them.
                        cfg_Fields.FragmentGrid.IsDirty = True

                    Else
                        ' With no pending errors the error button column is hidden and the grid
                        ' starts clean.
                        Fields.FragmentGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        cfg_Fields.FragmentGrid.IsDirty = False
                    End If


                End With

                'Clear the error data table
                cfg_Fields.FragmentGrid.ErrorData = Nothing


                'Refresh the data
                cfg_Fields.FragmentGrid.RefreshGrid(dtResultSet, Nothing)
                
                'Refresh the ReadOnly / Editable / Hidden permissions
                cfg_Fields.FragmentGrid.ControlPermissions.ApplyPermissionType()


            Catch ex As ScreenDataException
                ' Passes the exception together with the user-facing text that the
                ' ScreenDataException carries from the failed cache item.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is passed on its own, without user error text.
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs whether or not an exception was caught, and reports a critical error only
                ' when the configuration's abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as Refresh_FragmentGrid, keyed on FragmentFieldID, with one difference:
        ''' pending error rows also lock the sort-order buttons.
        ''' </summary>
        Public Sub Refresh_DBFragmentFieldGrid()

            Dim cfg_Fields As Fields = _cfg.Fields

            Try

                ' Filters by both the main fragment combo and the tab's screen control combo,
                ' passing Nothing as the first argument; RefreshTabFilters_DBFragmentFieldTab
                ' fills the second combo.
                DBFragmentFieldGrid_DATA.CacheItem = RENNONOR.DataLayer.DBFragmentField.Get(Nothing, cfg_Fields.FragmentIDFilterComboBox.SelectedValue, cfg_Fields.DBFragmentField_ScreenControlIDFilterComboBox.SelectedValue)
                If Not DBFragmentFieldGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(DBFragmentFieldGrid_DATA.CacheItem)
                End If

                'Assign the CanRuntimeUpdate and SetIsNotPersisted column manually
                cfg_Fields.DBFragmentFieldGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                'Get the data table and add boolean columns required by the Grid

                ' CacheItem.Data hands out a copy, so the state columns go on the one the grid shows
                Dim dtResultSet As DataTable = DBFragmentFieldGrid_DATA.CacheItem.Data
                ' The five state columns are appended to whatever columns the fetch returned, and
                ' the error rows restored below are expected to have this same combined shape.
                With dtResultSet

                    .Columns.Add(New DataColumn(Fields.DBFragmentFieldGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.DBFragmentFieldGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.DBFragmentFieldGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                    'If required, re-add any rows that exist in the Error Data table
                    'On a save this is used to keep a list of rows that failed validation and save and enable the users to correct errors and re-save
                    'After correction take the error data table and insert any rows that could not be matched to the table data
                    'Rows are matched by matching the primary key defined by the Default and Error datatables, if matched replace 
                    'the contents in the Data table with the contents of the Error table
                    If cfg_Fields.DBFragmentFieldGrid.ErrorData IsNot Nothing Then

                        Dim errorRows As New List(Of String)

                        For Each r As DataRow In cfg_Fields.DBFragmentFieldGrid.ErrorData.Rows

                            ' FragmentFieldID is the key used to match an error row to a fetched
                            ' row; a null key marks a row that was never saved.
                            Dim currentId As Integer? = r.Field(Of Integer?)(Fields.DBFragmentFieldGrid_Columns.FragmentFieldID.ColumnName)

                            If currentId.HasValue Then

                                ' Where several fetched rows share the key, rows(0) picks the
                                ' first and the others are left as fetched.
                                Dim rows As IEnumerable(Of DataRow) = From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.DBFragmentFieldGrid_Columns.FragmentFieldID.ColumnName) = currentId Select row

                                If Not rows.Any Then
                                    Dim messageText As String = r.Field(Of String)(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorRows.Add($"{Fields.DBFragmentFieldGrid_Columns.FragmentFieldID.ColumnName}: {currentId}{vbCrLf}{messageText.Substring(messageText.IndexOf("*"c))}{vbCrLf}")
                                Else
                                    ' The fetched values are discarded for the matched row in
                                    ' favour of the error row's values, which keeps the user's
                                    ' rejected edits visible.
                                    .Rows(.Rows.IndexOf(rows(0))).ItemArray = r.ItemArray
                                End If
                            Else
                                Dim n As DataRow = .NewRow()
                                n.ItemArray = r.ItemArray
                                ' New unsaved rows go to the top of the grid in the order the
                                ' error rows are read, so each later one lands above the earlier
                                ' ones.
                                .Rows.InsertAt(n, 0)
                            End If
                        Next

                        If errorRows.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorRows.ToArray)}")
                        End If

                        ' ReadOnly when more error rows were placed in the grid than were reported
                        ' as missing; for example, 4 error rows with 0 missing shows the button.
                        If cfg_Fields.DBFragmentFieldGrid.ErrorData.Rows.Count > errorRows.Count Then
                            Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        'If grid CustomMethod is parameter dependant then wrap the action dependant method call in a button

                        Fields.DBFragmentFieldGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        ' While error rows are pending, both sort-order buttons become read-only,
                        ' so rows cannot be moved until the errors are dealt with.
                        Fields.DBFragmentFieldGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        ' Forces DBFragmentFieldGrid_Save to resend the restored rows, since it
                        ' does nothing for a grid that is not dirty.
                        cfg_Fields.DBFragmentFieldGrid.IsDirty = True

                    Else

                        ' Without pending errors the error button is hidden and reordering is
                        ' allowed again.
                        Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        Fields.DBFragmentFieldGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Editable
                        Fields.DBFragmentFieldGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Editable
                        ' A fresh load starts clean, so a save straight after a refresh sends
                        ' nothing.
                        cfg_Fields.DBFragmentFieldGrid.IsDirty = False

                    End If


                End With

                'Clear the error data table
                cfg_Fields.DBFragmentFieldGrid.ErrorData = Nothing


                'Refresh the data
                cfg_Fields.DBFragmentFieldGrid.RefreshGrid(dtResultSet, Nothing)

                'Refresh the ReadOnly / Editable / Hidden permissions
                cfg_Fields.DBFragmentFieldGrid.ControlPermissions.ApplyPermissionType()


            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the worksheet section grid for the chosen fragment, loading its combo data
        ''' first. It follows the same merge flow, keyed on TaxReturnWorksheetSectionID. Pending
        ''' errors also stop inserts and reordering.
        ''' </summary>
        Public Sub Refresh_CCHTaxReturnWorksheetSectionGrid()

            Dim cfg_Fields As Fields = _cfg.Fields

            Try

                ' Combo data is set before the grid data is bound, so the FragmentID column
                ' already has its lookup rows when RefreshGrid runs; a failed combo fetch throws
                ' and skips the rest of this method.
                Call RefreshGridCombos_CCHTaxReturnWorksheetSectionGrid()

                Call RefreshGridCombos_CCHTaxReturnWorksheetSectionGrid()

                ' Fetches sections only for the fragment in the main filter combo, while the combo
                ' data above is fetched with Nothing rather than that filter value.
                CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem = RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.Get(cfg_Fields.FragmentIDFilterComboBox.SelectedValue)
                If Not CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem)
                End If

                'Assign the CanRuntimeUpdate and SetIsNotPersisted column manually
                cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                'Get the data table and add boolean columns required by the Grid

                ' CacheItem.Data hands out a copy, so the state columns go on the one the grid shows
                Dim dtResultSet As DataTable = CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem.Data
                With dtResultSet

                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                    'If required, re-add any rows that exist in the Error Data table
                    'On a save this is used to keep a list of rows that failed validation and save and enable the users to correct errors and re-save
                    'After correction take the error data table and insert any rows that could not be matched to the table data
                    'Rows are matched by matching the primary key defined by the Default and Error datatables, if matched replace 
                    'the contents in the Data table with the contents of the Error table
                    If cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData IsNot Nothing Then

                        Dim errorRows As New List(Of String)

                        For Each r As DataRow In cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData.Rows

                            Dim currentId As Integer? = r.Field(Of Integer?)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID.ColumnName)

                            If currentId.HasValue Then

                                ' Matching uses TaxReturnWorksheetSectionID, the same column that
                                ' CCHTaxReturnWorksheetSectionGrid_Save sends as the key on delete
                                ' and save.
                                Dim rows As IEnumerable(Of DataRow) = From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID.ColumnName) = currentId Select row

                                If Not rows.Any Then
                                    Dim messageText As String = r.Field(Of String)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorRows.Add($"{Fields.CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID.ColumnName}: {currentId}{vbCrLf}{messageText.Substring(messageText.IndexOf("*"c))}{vbCrLf}")
                                Else
                                    ' Overwrites the whole row, including the ISDELETED and
                                    ' HASCHANGED values from the error row. A row whose delete
                                    ' failed therefore comes back still marked deleted and is
                                    ' retried by the next save.
                                    .Rows(.Rows.IndexOf(rows(0))).ItemArray = r.ItemArray
                                End If
                            Else
                                Dim n As DataRow = .NewRow()
                                n.ItemArray = r.ItemArray
                                .Rows.InsertAt(n, 0)
                            End If
                        Next

                        If errorRows.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorRows.ToArray)}")
                        End If

                        If cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData.Rows.Count > errorRows.Count Then
                            Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' New rows cannot be added while failed rows are waiting to be corrected.
                        cfg_Fields.CCHTaxReturnWorksheetSectionGrid.IsInsertable = False
                        'If grid CustomMethod is parameter dependant then wrap the action dependant method call in a button

                        Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                        ' Marks the grid dirty so the restored rows are sent again on the next
                        ' save.
                        cfg_Fields.CCHTaxReturnWorksheetSectionGrid.IsDirty = True

                    Else

                        Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        ' Without pending errors, insert permission comes from the configuration's
                        ' custom method value rather than being fixed here.
                        cfg_Fields.CCHTaxReturnWorksheetSectionGrid.IsInsertable = _cfg.CustomMethods.CCHTaxReturnWorksheetSectionGrid_IsInsertable
                        Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Editable
                        Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Editable
                        cfg_Fields.CCHTaxReturnWorksheetSectionGrid.IsDirty = False

                    End If


                End With

                'Clear the error data table
                cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData = Nothing


                'Refresh the data
                cfg_Fields.CCHTaxReturnWorksheetSectionGrid.RefreshGrid(dtResultSet, Nothing)

                'Refresh the ReadOnly / Editable / Hidden permissions
                cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ControlPermissions.ApplyPermissionType()


            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the tax return field grid for the chosen fragment, with lookup data for its
        ''' fragment and worksheet section columns loaded first. Error rows are merged on
        ''' TaxReturnFieldID, and pending errors block inserts. Unlike the two grids above, this
        ''' grid leaves the sort-order buttons alone.
        ''' </summary>
        Public Sub Refresh_CCHTaxReturnFieldGrid()

            Dim cfg_Fields As Fields = _cfg.Fields

            Try

                ' Loads both lookup columns before binding; the combo method throws
                ' ScreenDataException on a failed fetch, which the Catch below handles.
                Call RefreshGridCombos_CCHTaxReturnFieldGrid()

                Call RefreshGridCombos_CCHTaxReturnFieldGrid()

                ' Rows are limited to the fragment chosen in the main filter combo.
                CCHTaxReturnFieldGrid_DATA.CacheItem = RENNONOR.DataLayer.CCHTaxReturnField.Get(cfg_Fields.FragmentIDFilterComboBox.SelectedValue)
                If Not CCHTaxReturnFieldGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(CCHTaxReturnFieldGrid_DATA.CacheItem)
                End If

                'Assign the CanRuntimeUpdate and SetIsNotPersisted column manually
                cfg_Fields.CCHTaxReturnFieldGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                'Get the data table and add boolean columns required by the Grid

                ' CacheItem.Data hands out a copy, so the state columns go on the one the grid shows
                Dim dtResultSet As DataTable = CCHTaxReturnFieldGrid_DATA.CacheItem.Data
                With dtResultSet

                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


                    'If required, re-add any rows that exist in the Error Data table
                    'On a save this is used to keep a list of rows that failed validation and save and enable the users to correct errors and re-save
                    'After correction take the error data table and insert any rows that could not be matched to the table data
                    'Rows are matched by matching the primary key defined by the Default and Error datatables, if matched replace 
                    'the contents in the Data table with the contents of the Error table
                    If cfg_Fields.CCHTaxReturnFieldGrid.ErrorData IsNot Nothing Then

                        Dim errorRows As New List(Of String)

                        For Each r As DataRow In cfg_Fields.CCHTaxReturnFieldGrid.ErrorData.Rows

                            Dim currentId As Integer? = r.Field(Of Integer?)(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID.ColumnName)

                            If currentId.HasValue Then

                                Dim rows As IEnumerable(Of DataRow) = From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID.ColumnName) = currentId Select row

                                If Not rows.Any Then
                                    Dim messageText As String = r.Field(Of String)(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Reports the missing row by its TaxReturnFieldID and the part
                                    ' of its error text from the first "*" onward.
                                    errorRows.Add($"{Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID.ColumnName}: {currentId}{vbCrLf}{messageText.Substring(messageText.IndexOf("*"c))}{vbCrLf}")
                                Else
                                    .Rows(.Rows.IndexOf(rows(0))).ItemArray = r.ItemArray
                                End If
                            Else
                                Dim n As DataRow = .NewRow()
                                n.ItemArray = r.ItemArray
                                .Rows.InsertAt(n, 0)
                            End If
                        Next

                        If errorRows.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorRows.ToArray)}")
                        End If

                        If cfg_Fields.CCHTaxReturnFieldGrid.ErrorData.Rows.Count > errorRows.Count Then
                            Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Inserts are turned off while error rows are pending, as in the worksheet
                        ' section grid.
                        cfg_Fields.CCHTaxReturnFieldGrid.IsInsertable = False
                        'If grid CustomMethod is parameter dependant then wrap the action dependant method call in a button

                        cfg_Fields.CCHTaxReturnFieldGrid.IsDirty = True

                    Else

                        Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        ' Insert permission returns to the custom method's value once no error
                        ' rows remain.
                        cfg_Fields.CCHTaxReturnFieldGrid.IsInsertable = _cfg.CustomMethods.CCHTaxReturnFieldGrid_IsInsertable
                        cfg_Fields.CCHTaxReturnFieldGrid.IsDirty = False

                    End If


                End With

                'Clear the error data table
                cfg_Fields.CCHTaxReturnFieldGrid.ErrorData = Nothing


                'Refresh the data
                cfg_Fields.CCHTaxReturnFieldGrid.RefreshGrid(dtResultSet, Nothing)

                'Refresh the ReadOnly / Editable / Hidden permissions
                cfg_Fields.CCHTaxReturnFieldGrid.ControlPermissions.ApplyPermissionType()


            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "REFRESH GRID COMBO DATA"

        ''' <summary>
        ''' Fills the FragmentID lookup column of the worksheet section grid. It throws instead of
        ''' catching, so the calling refresh method's Try reports the failure.
        ''' </summary>
        Private Sub RefreshGridCombos_CCHTaxReturnWorksheetSectionGrid()

            Dim cfg_Fields As Fields = _cfg.Fields

            ' The fetched item is stored on the grid's data holder before being checked, so it
            ' holds the latest result even when that result failed.
            CCHTaxReturnWorksheetSectionGrid_DATA.FragmentID_CACHEITEM = RENNONOR.DataLayer.Fragment.Get(Nothing)
            If Not CCHTaxReturnWorksheetSectionGrid_DATA.FragmentID_CACHEITEM.Success Then
                Throw New ScreenDataException(CCHTaxReturnWorksheetSectionGrid_DATA.FragmentID_CACHEITEM)
            End If
            ' Reached only after the success check, so the Data passed to SetComboData comes from
            ' a successful fetch.
            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.SetComboData(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.FragmentID, CCHTaxReturnWorksheetSectionGrid_DATA.FragmentID_CACHEITEM?.Data)

        End Sub
        ''' <summary>
        ''' Fills both lookup columns of the tax return field grid, fragments first and then
        ''' worksheet sections, each from an unfiltered Get(Nothing). A failure at either fetch
        ''' throws and leaves any later column unset.
        ''' </summary>
        Private Sub RefreshGridCombos_CCHTaxReturnFieldGrid()

            Dim cfg_Fields As Fields = _cfg.Fields

            CCHTaxReturnFieldGrid_DATA.FragmentID_CACHEITEM = RENNONOR.DataLayer.Fragment.Get(Nothing)
            If Not CCHTaxReturnFieldGrid_DATA.FragmentID_CACHEITEM.Success Then
                Throw New ScreenDataException(CCHTaxReturnFieldGrid_DATA.FragmentID_CACHEITEM)
            End If
            cfg_Fields.CCHTaxReturnFieldGrid.SetComboData(Fields.CCHTaxReturnFieldGrid_Columns.FragmentID, CCHTaxReturnFieldGrid_DATA.FragmentID_CACHEITEM?.Data)


            ' Worksheet sections are fetched with Nothing here, unlike the grid refresh, which
            ' passes the fragment filter.
            CCHTaxReturnFieldGrid_DATA.TaxReturnWorksheetSectionID_CACHEITEM = RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.Get(Nothing)
            If Not CCHTaxReturnFieldGrid_DATA.TaxReturnWorksheetSectionID_CACHEITEM.Success Then
                Throw New ScreenDataException(CCHTaxReturnFieldGrid_DATA.TaxReturnWorksheetSectionID_CACHEITEM)
            End If
            ' Supplies the lookup rows for the TaxReturnWorksheetSectionID column, which is the
            ' column CCHTaxReturnFieldGrid_Save sends as the section key.
            cfg_Fields.CCHTaxReturnFieldGrid.SetComboData(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID, CCHTaxReturnFieldGrid_DATA.TaxReturnWorksheetSectionID_CACHEITEM?.Data)

            cfg_Fields = Nothing

        End Sub

#End Region

#Region "REFRESH FILTER DATA"

        ''' <summary>
        ''' Reloads the fragment combo in the main filter panel and sets the filter button's
        ''' visibility. It has no Try block, so a failed fetch throws a ScreenDataException out to
        ''' the caller.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim cfg_Fields As Fields = _cfg.Fields

            ' Events are suppressed while the selection is reset and the combo is re-initialised,
            ' so those changes do not run selection handlers mid-load.
            WFSV.IsSuppressEvents = True

            ' Before the screen is initialised, the fragment filter is cleared. After that, the
            ' user's current choice is left as it is when the combo reloads.
            If Not _cfg.IsInitialised Then
                'Restore Filter to Default Value
                cfg_Fields.FragmentIDFilterComboBox.SelectedValue = Nothing
            End If

            ' Fetches the fragment rows with Nothing as the argument rather than the current
            ' selection.
            FILTER_PANEL_DATA.FragmentID_CACHEITEM = RENNONOR.DataLayer.Fragment.Get(Nothing)
            If Not FILTER_PANEL_DATA.FragmentID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.FragmentID_CACHEITEM)
            End If
            ' Binds the combo to the fetched fragment rows using the FRAGMENTID and WORKSHEETNAME
            ' columns.
            cfg_Fields.FragmentIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FragmentID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Fragment.Fields.FRAGMENTID, TELRAREL.Common.DAL.Silos.Fragment.Fields.WORKSHEETNAME)


            ' Events are turned back on only after the combo holds its new data.
            WFSV.IsSuppressEvents = False


            ' Goes through the configuration's DataBinder rather than Me; Filters_IsValid returns
            ' True, so with the code shown the button is always made editable.
            If _cfg.DataBinder.Filters_IsValid Then
                cfg_Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                cfg_Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            cfg_Fields = Nothing

        End Sub

        ''' <summary>
        ''' Loads the screen control filter combo on the DBFragmentField tab, which
        ''' Refresh_DBFragmentFieldGrid reads as its second filter. Failures go through the same
        ''' abort-and-close path as the grid refreshes.
        ''' </summary>
        Public Sub RefreshTabFilters_DBFragmentFieldTab()

            Dim cfg_Fields As Fields = _cfg.Fields

            Try

                'Refresh the filter combos
                TAB_DBFRAGMENTFIELD_FILTER_DATA.ScreenControlID_CACHEITEM = RENNONOR.DataLayer.DBScreenControl.Get()
                ' The success check comes before events are suppressed, so a failed fetch throws
                ' while events are still on.
                If Not TAB_DBFRAGMENTFIELD_FILTER_DATA.ScreenControlID_CACHEITEM.Success Then
                    Throw New ScreenDataException(TAB_DBFRAGMENTFIELD_FILTER_DATA.ScreenControlID_CACHEITEM)
                End If
                ' Suppression covers only the Initialize call, so binding the screen control rows
                ' does not fire the combo's change handlers.
                WFSV.IsSuppressEvents = True
                cfg_Fields.DBFragmentField_ScreenControlIDFilterComboBox.Initialize(TAB_DBFRAGMENTFIELD_FILTER_DATA.ScreenControlID_CACHEITEM.Data, DBScreenControl.Fields.SCREENCONTROLID, DBScreenControl.Fields.CONTROLFULLNAME)
                WFSV.IsSuppressEvents = False

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "FILTER VALIDATION HELPERS"

        ''' <summary>
        ''' Returns True without checking any filter.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            Dim cfg_Fields As Fields = _cfg.Fields

            Return True

        End Function

        ''' <summary>
        ''' Returns True without checking the tab's screen control filter.
        ''' </summary>
        Public Function DBFragmentFieldTabFilters_IsValid() As Boolean

            Dim cfg_Fields As Fields = _cfg.Fields

            Return True


        End Function

#End Region

#Region "SAVE TAB DATA"


#Region "ACTION DEPENDANT TAB SAVE FUNCTIONS"


#End Region

#Region "PARAMETER DEPENDANT TAB SAVE FUNCTIONS"


#End Region

#Region "GRID ONLY TAB SAVE FUNCTIONS"

        ''' <summary>
        ''' Sends each edited DBFragmentField row to the data layer and returns the grid's
        ''' IsSuccess. Rows marked deleted are excluded by the filter, and there is no delete pass
        ''' for this grid. Rows that fail are flagged and copied into ErrorData, which
        ''' Refresh_DBFragmentFieldGrid merges back into the grid.
        ''' </summary>
        Public Function DBFragmentFieldGrid_Save() As Boolean

            Dim cfg_Fields As Fields = _cfg.Fields

            ' When the grid is not dirty, nothing is sent and the counts are not reset, so
            ' IsSuccess reflects whatever state the grid already holds.
            If cfg_Fields.DBFragmentFieldGrid.IsDirty Then

                'Before the screen is saved always call the ResetCounts to clear the success and error counts for the grid
                cfg_Fields.DBFragmentFieldGrid.ResetCounts()

                ' Edited Rows - Name attribute are based on Alais 'DBA' setting to ensure JSON deserialisation works - if changed JSDON will need to be re-cased as well
                ' *****************************************************************************************************************************************************

                For Each changedRow As DataRow In cfg_Fields.DBFragmentFieldGrid.Data.AsEnumerable() _
          .Where(Function(row) If(row.Field(Of Boolean?)(Fields.DBFragmentFieldGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                                                 row.Field(Of Boolean?)(Fields.DBFragmentFieldGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True, False)).Select(Function(row) row)

                    ' Arguments come from the row by data layer field name, with each ID passed as
                    ' a nullable integer; a row inserted in the grid with no FRAGMENTFIELDID yet
                    ' sends Nothing for it.
                    Dim saveResult As ProcResult = RENNONOR.DataLayer.DBFragmentField.Save(
                        changedRow.Field(Of String)(Silos.DBFragmentField.Fields.BUSINESSLOGICTEXT),
                        changedRow.Field(Of Integer?)(Silos.DBFragmentField.Fields.FRAGMENTFIELDID),
                        changedRow.Field(Of Boolean?)(Silos.DBFragmentField.Fields.ISCOMPLETE).GetValueOrDefault(),
                        changedRow.Field(Of Integer?)(Silos.DBFragmentField.Fields.SCREENCONTROLID),
                        changedRow.Field(Of Integer?)(Silos.DBFragmentField.Fields.SORTORDER)
                        )

                    ' Each row is saved on its own, so one failure does not stop later rows from
                    ' being sent.
                    With saveResult

                        ' The row filter uses If(condition, False) so a null flag counts as false.
                        ' Example: HASCHANGED null gives a null comparison, which becomes False,
                        ' and the row is skipped; HASCHANGED True with ISDELETED null also gives
                        ' null, so that row is skipped too.
                        If Not .Success Then

                            ' Only failures that are not validation failures are logged;
                            ' validation failures are just shown on the row.
                            If .IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)

                            ' Stores the user-facing message on the row, where the merge on
                            ' refresh shows it again and trims it from its first "*".
                            changedRow.SetField(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName, .UserErrorMessage(Nothing, Nothing))

                            changedRow.SetField(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            ' ErrorData is created on the first failure with Clone, which copies
                            ' the grid table's columns, state columns included, but no rows.
                            If cfg_Fields.DBFragmentFieldGrid.ErrorData Is Nothing Then cfg_Fields.DBFragmentFieldGrid.ErrorData = cfg_Fields.DBFragmentFieldGrid.Data.Clone

                            ' ImportRow copies the failed row's values, including the error flag
                            ' and text just set, into ErrorData.
                            cfg_Fields.DBFragmentFieldGrid.ErrorData.ImportRow(changedRow)

                            ' Each row adds to exactly one of ErrorCount or SuccessCount after
                            ' ResetCounts.
                            cfg_Fields.DBFragmentFieldGrid.ErrorCount += 1

                        Else

                            cfg_Fields.DBFragmentFieldGrid.SuccessCount += 1

                        End If

                    End With
                Next


            End If

            ' The result comes from the grid's IsSuccess, built from the counts gathered above
            ' rather than from a local flag.
            Return cfg_Fields.DBFragmentFieldGrid.IsSuccess

        End Function
        ''' <summary>
        ''' Saves the worksheet section grid in two passes, deletes then edits, and returns the
        ''' grid's IsSuccess. Every failed row, deleted or edited, is flagged and copied into
        ''' ErrorData for the next refresh. Because the edit filter excludes deleted rows, each row
        ''' is sent at most once.
        ''' </summary>
        Public Function CCHTaxReturnWorksheetSectionGrid_Save() As Boolean

            Dim cfg_Fields As Fields = _cfg.Fields

            If cfg_Fields.CCHTaxReturnWorksheetSectionGrid.IsDirty Then

                'Before the screen is saved always call the ResetCounts to clear the success and error counts for the grid
                cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ResetCounts()

                ' Deleted Rows - Name attribute are based on Alais 'DBA' setting to ensure JSON deserialisation works - if changed JSDON will need to be re-cased as well
                ' *****************************************************************************************************************************************************

                For Each deletedRow As DataRow In cfg_Fields.CCHTaxReturnWorksheetSectionGrid.Data.AsEnumerable() _
          .Where(Function(row) If(row.Field(Of Boolean?)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED.ColumnName) = True, False)).Select(Function(row) row)

                    ' The key is read as a nullable integer, so a row added and then deleted
                    ' before it was ever saved sends Nothing as its ID.
                    Dim deleteResult As ProcResult = RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.Delete(deletedRow.Field(Of Integer?)(CCHTaxReturnWorksheetSection.Fields.TAXRETURNWORKSHEETSECTIONID))

                    With deleteResult

                        If Not .Success Then

                            If .IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult)

                            deletedRow.SetField(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, .UserErrorMessage(Nothing, Nothing))

                            deletedRow.SetField(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            ' Deletes and edits share one ErrorData table, which is created by
                            ' whichever failure comes first.
                            If cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData Is Nothing Then cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData = cfg_Fields.CCHTaxReturnWorksheetSectionGrid.Data.Clone

                            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData.ImportRow(deletedRow)

                            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorCount += 1

                        Else

                            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.SuccessCount += 1

                        End If

                    End With

                Next


                ' Edited Rows - Name attribute are based on Alais 'DBA' setting to ensure JSON deserialisation works - if changed JSDON will need to be re-cased as well
                ' *****************************************************************************************************************************************************

                For Each changedRow As DataRow In cfg_Fields.CCHTaxReturnWorksheetSectionGrid.Data.AsEnumerable() _
          .Where(Function(row) If(row.Field(Of Boolean?)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                                                 row.Field(Of Boolean?)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True, False)).Select(Function(row) row)

                    ' Argument order follows the data layer's Save signature, not the column order
                    ' of the row.
                    Dim saveResult As ProcResult = RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.Save(
                        changedRow.Field(Of Integer?)(CCHTaxReturnWorksheetSection.Fields.FRAGMENTID),
                        changedRow.Field(Of Integer?)(CCHTaxReturnWorksheetSection.Fields.TAXRETURNWORKSHEETSECTIONID),
                        changedRow.Field(Of String)(CCHTaxReturnWorksheetSection.Fields.WORKSHEETSECTIONNAME),
                        changedRow.Field(Of Integer?)(CCHTaxReturnWorksheetSection.Fields.SORTORDER),
                        changedRow.Field(Of String)(CCHTaxReturnWorksheetSection.Fields.GRIDNAME),
                        changedRow.Field(Of String)(CCHTaxReturnWorksheetSection.Fields.WORKSHEETSUBSECTIONNAME)
                        )

                    With saveResult

                        If Not .Success Then

                            If .IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)

                            changedRow.SetField(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, .UserErrorMessage(Nothing, Nothing))

                            changedRow.SetField(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            If cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData Is Nothing Then cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData = cfg_Fields.CCHTaxReturnWorksheetSectionGrid.Data.Clone

                            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorData.ImportRow(changedRow)

                            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.ErrorCount += 1

                        Else

                            cfg_Fields.CCHTaxReturnWorksheetSectionGrid.SuccessCount += 1

                        End If

                    End With
                Next

            End If

            ' Covers both passes, since delete and edit results feed the same counts.
            Return cfg_Fields.CCHTaxReturnWorksheetSectionGrid.IsSuccess

        End Function

        ''' <summary>
        ''' Saves the tax return field grid the same way: deletes by TAXRETURNFIELDID first, then
        ''' edits of rows not marked deleted. It returns the grid's IsSuccess. Failed rows are kept
        ''' in ErrorData so the next refresh can show them.
        ''' </summary>
        Public Function CCHTaxReturnFieldGrid_Save() As Boolean

            Dim cfg_Fields As Fields = _cfg.Fields

            If cfg_Fields.CCHTaxReturnFieldGrid.IsDirty Then

                'Before the screen is saved always call the ResetCounts to clear the success and error counts for the grid
                cfg_Fields.CCHTaxReturnFieldGrid.ResetCounts()

                ' Deleted Rows - Name attribute are based on Alais 'DBA' setting to ensure JSON deserialisation works - if changed JSDON will need to be re-cased as well
                ' *****************************************************************************************************************************************************

                For Each deletedRow As DataRow In cfg_Fields.CCHTaxReturnFieldGrid.Data.AsEnumerable() _
          .Where(Function(row) If(row.Field(Of Boolean?)(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED.ColumnName) = True, False)).Select(Function(row) row)

                    ' Only the key is sent for a delete; the other columns of the row are not
                    ' used.
                    Dim deleteResult As ProcResult = RENNONOR.DataLayer.CCHTaxReturnField.Delete(deletedRow.Field(Of Integer?)(CCHTaxReturnField.Fields.TAXRETURNFIELDID))

                    With deleteResult

                        If Not .Success Then

                            If .IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult)

                            deletedRow.SetField(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName, .UserErrorMessage(Nothing, Nothing))

                            deletedRow.SetField(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            If cfg_Fields.CCHTaxReturnFieldGrid.ErrorData Is Nothing Then cfg_Fields.CCHTaxReturnFieldGrid.ErrorData = cfg_Fields.CCHTaxReturnFieldGrid.Data.Clone

                            cfg_Fields.CCHTaxReturnFieldGrid.ErrorData.ImportRow(deletedRow)

                            cfg_Fields.CCHTaxReturnFieldGrid.ErrorCount += 1

                        Else

                            cfg_Fields.CCHTaxReturnFieldGrid.SuccessCount += 1

                        End If

                    End With

                Next


                ' Edited Rows - Name attribute are based on Alais 'DBA' setting to ensure JSON deserialisation works - if changed JSDON will need to be re-cased as well
                ' *****************************************************************************************************************************************************

                For Each changedRow As DataRow In cfg_Fields.CCHTaxReturnFieldGrid.Data.AsEnumerable() _
          .Where(Function(row) If(row.Field(Of Boolean?)(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                                                 row.Field(Of Boolean?)(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True, False)).Select(Function(row) row)

                    ' Sends the field name and the two keys; the row's FragmentID column is not
                    ' among the arguments.
                    Dim saveResult As ProcResult = RENNONOR.DataLayer.CCHTaxReturnField.Save(
                        changedRow.Field(Of String)(CCHTaxReturnField.Fields.FIELDNAME),
                        changedRow.Field(Of Integer?)(CCHTaxReturnField.Fields.TAXRETURNFIELDID),
                        changedRow.Field(Of Integer?)(CCHTaxReturnField.Fields.TAXRETURNWORKSHEETSECTIONID)
                        )

                    With saveResult

                        If Not .Success Then

                            If .IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)

                            changedRow.SetField(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT.ColumnName, .UserErrorMessage(Nothing, Nothing))

                            changedRow.SetField(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            ' A failed delete and a failed edit are stored in the same ErrorData
                            ' table, which Refresh_CCHTaxReturnFieldGrid matches back on
                            ' TaxReturnFieldID.
                            If cfg_Fields.CCHTaxReturnFieldGrid.ErrorData Is Nothing Then cfg_Fields.CCHTaxReturnFieldGrid.ErrorData = cfg_Fields.CCHTaxReturnFieldGrid.Data.Clone

                            cfg_Fields.CCHTaxReturnFieldGrid.ErrorData.ImportRow(changedRow)

                            cfg_Fields.CCHTaxReturnFieldGrid.ErrorCount += 1

                        Else

                            cfg_Fields.CCHTaxReturnFieldGrid.SuccessCount += 1

                        End If

                    End With
                Next

            End If

            ' Returns the grid's IsSuccess once both passes have added to its success and error
            ' counts.
            Return cfg_Fields.CCHTaxReturnFieldGrid.IsSuccess

        End Function

#End Region

#End Region


    End Class

End Namespace
