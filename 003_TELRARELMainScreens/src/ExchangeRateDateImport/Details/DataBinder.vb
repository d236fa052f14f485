' Loads the valid and invalid exchange rate date import grids and resets the screen's import
' flags, all through the Fields and abort handling of one shared Configuration. RefreshControls
' resets the flags only while the configuration is not yet initialised, with events suppressed
' around the changes. Each grid refresh follows the same steps: fetch the data from the data
' layer, add bookkeeping columns, merge in any error rows held on the grid, then rebind the grid
' and apply its permissions. ErrorData is used once and cleared on every refresh that reaches the
' rebind, so a later refresh shows no error rows unless ErrorData is set again. Any failure goes
' to _cfg.SetAbortAndClose, and MainForm.ScreenCriticalError runs whenever the abort flag is set.
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Enums
Imports TELRAREL.Common.DataCache
Imports TELRAREL.Common.Helpers
Imports System.Collections.Generic
Namespace ExchangeRateDateImport.Details
Public Class DataBinder
    ''' <summary>
    ''' Set once in the constructor; supplies the grids and flags (Fields), the initialised state
    ''' and the abort-and-close handling that every method here relies on.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean
    ''' <summary>
    ''' Only the constructor and RefreshControls write this flag; the grid refreshes set each grid's
    ''' own IsDirty instead.
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Public Sub New(configuration As Configuration)
        IsDirty = False
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' The flags are reset only before the configuration is initialised; afterwards this only
    ''' toggles event suppression and clears IsDirty.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Suppression stays on until the reset below has finished, and it is only switched off
            ' again in the line that follows the reset.
            Settings.WFSV.IsSuppressEvents = True

            'Initialise fields
            If Not _cfg.IsInitialised Then
                .HasExchangeRateDateImport = False
                .HasInvalidImport = False
                .HasValidImport = False
                ' The counts are set to Nothing rather than to a chosen number.
                .InvalidCount = Nothing
                .ValidCount = Nothing
            End If

            If Not _cfg.IsInitialised Then
                .HasExchangeRateDateImport = False
            End If

            If Not _cfg.IsInitialised Then
                .HasInvalidImport = False
            End If

            If Not _cfg.IsInitialised Then
                .HasValidImport = False
            End If

            Settings.WFSV.IsSuppressEvents = False
            ' Cleared after the programmatic reset so that the reset values are not counted as
            ' changes.
            IsDirty = False

        End With
    End Sub

    ''' <summary>
    ''' Holds no work for this screen, so calling it changes nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()
        'none
    End Sub


    ''' <summary>
    ''' Rebuilds the valid import grid from the data layer and folds in error rows left on the
    ''' grid's ErrorData, then binds the result.
    ''' </summary>
    Public Sub Refresh_ExchangeRateDate_ValidImportGrid()
        With _cfg.Fields
            Try
                'Get data from the cache

                ExchangeRateDate_ValidImportGrid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRateDate_ValidImport.Get()
                ' A failed fetch becomes a ScreenDataException carrying the cache item, which the
                ' first Catch turns into abort-and-close.
                If Not ExchangeRateDate_ValidImportGrid_DATA.CacheItem.Success Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(ExchangeRateDate_ValidImportGrid_DATA.CacheItem)
                End If

                ' Marked ReadOnly at runtime; the permission takes effect only when
                ' ApplyPermissionType runs after the rebind.
                .ExchangeRateDate_ValidImportGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

                'Get the current (unfiltered) dataset in the collection
                Dim dt As DataTable = ExchangeRateDate_ValidImportGrid_DATA.CacheItem.Data

                'Add any other necessary columns

                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' Rows from the data layer get these defaults: valid, not deleted, unchanged, no
                ' error. Error rows are copied in by ItemArray, which is positional, so
                ' ErrorData's columns must line up with the table's columns in the same order once
                ' these five are added.
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Add error rows from error data
                If (.ExchangeRateDate_ValidImportGrid.ErrorData IsNot Nothing) Then

                    ' Collects one message line per error row whose ImportID no longer matches any
                    ' row in the freshly loaded table.
                    Dim missingRows As New List(Of String)
                    For Each rwError As DataRow In .ExchangeRateDate_ValidImportGrid.ErrorData.Rows
                        ' An ImportID of Nothing means the error row has no matching stored row,
                        ' so it is inserted rather than matched.
                        Dim ImportID = rwError.Field(Of Integer?)(Fields.ExchangeRateDate_ValidImportGrid_Columns.ImportID.ColumnName)
                        If ImportID IsNot Nothing Then
                            'Edit/Delete rows
                            Dim rows = From row As DataRow In dt.Rows
                                  Where row.Field(Of Integer?)(Fields.ExchangeRateDate_ValidImportGrid_Columns.ImportID.ColumnName) = ImportID
                                   Select row

                            ' When no row matches, a message is built from the ImportID column
                            ' name, the ID and the error text from its first asterisk onward. For
                            ' example, ID 42 with text "x *bad rate" gives "<column name>: 42"
                            ' plus "*bad rate". This relies on the text containing an asterisk.
                            ' When a row does match, only the first match is overwritten.
                            If Not rows.Any Then
                                'Ignore the error for the deleted row
                                Dim errorText = rwError.Field(Of String)(Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                missingRows.Add($"{Fields.ExchangeRateDate_ValidImportGrid_Columns.ImportID.ColumnName}: {ImportID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                            Else
                                'Update the datarow values with the updated values from the error data row
                                dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = rwError.ItemArray
                            End If
                        Else
                            'Add new rows to the top of the collection
                            Dim row As DataRow = dt.NewRow
                            ' The error row's values, bookkeeping columns included, replace the
                            ' defaults.
                            row.ItemArray = rwError.ItemArray
                            ' Each new row goes to index 0, so new rows end up in reverse order.
                            ' For example, error rows A then B show B above A.
                            dt.Rows.InsertAt(row, 0)
                        End If
                    Next

                    ' All missing rows are reported together in one message box, not one box per
                    ' row.
                    If missingRows.Count > 0 Then
                        Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" & String.Join(vbCrLf, missingRows.ToArray))
                    End If

                    'Add error button - we could have several rows with the same error button
                    If (.ExchangeRateDate_ValidImportGrid.ErrorData.Rows.Count > missingRows.Count) Then
                        ' The button is shown when at least one error row reached the grid. For
                        ' example, 3 error rows with 1 missing shows it, while 3 with 3 missing
                        ' hides it.
                        Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[Enabled]
                    Else
                        'No error data for current rows - remove the error button
                        Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If
                    ' Marked dirty whenever error data was merged, even if every error row was
                    ' missing; without error data the grid is left clean.
                    .ExchangeRateDate_ValidImportGrid.IsDirty = True
                Else
                    Fields.ExchangeRateDate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    .ExchangeRateDate_ValidImportGrid.IsDirty = False
                End If

                'Update .Grid
                .ExchangeRateDate_ValidImportGrid.ErrorData = Nothing

                ' Binds the merged table. ErrorData was cleared just before, so the same errors
                ' are not merged again on the next refresh.
                .ExchangeRateDate_ValidImportGrid.RefreshGrid(dt, Nothing)
                .ExchangeRateDate_ValidImportGrid.ControlPermissions.ApplyPermissionType()

            Catch selDataEx As TELRAREL.Common.Structures.ScreenDataException
                ' Passes the exception's parameter text and user message on, unlike the general
                ' case below, which passes only the exception.
                _cfg.SetAbortAndClose(selDataEx, selDataEx.Message, selDataEx.ParameterText, selDataEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs on success as well, so the critical-error path depends only on the abort
                ' flag being set.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Mirrors the valid grid refresh step for step, but uses the invalid import data layer call,
    ''' its own DATA holder and its own column definitions.
    ''' </summary>
    Public Sub Refresh_ExchangeRateDate_InvalidImportGrid()
        With _cfg.Fields
            Try
                'Get data from the cache

                ExchangeRateDate_InvalidImportGrid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRateDate_InvalidImport.Get()
                ' An unsuccessful cache item is thrown as ScreenDataException and handled by the
                ' first Catch.
                If Not ExchangeRateDate_InvalidImportGrid_DATA.CacheItem.Success Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(ExchangeRateDate_InvalidImportGrid_DATA.CacheItem)
                End If

                ' The ReadOnly permission only applies once ApplyPermissionType runs after the
                ' rebind.
                .ExchangeRateDate_InvalidImportGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

                'Get the current (unfiltered) dataset in the collection
                Dim dt As DataTable = ExchangeRateDate_InvalidImportGrid_DATA.CacheItem.Data

                'Add any other necessary columns

                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' These columns are appended after the data layer's own columns, and the
                ' positional ItemArray copies below depend on that order.
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Add error rows from error data
                If (.ExchangeRateDate_InvalidImportGrid.ErrorData IsNot Nothing) Then

                    ' Gathers message lines for error rows whose stored row is not in the reloaded
                    ' table.
                    Dim missingRows As New List(Of String)
                    For Each rwError As DataRow In .ExchangeRateDate_InvalidImportGrid.ErrorData.Rows
                        Dim ImportID = rwError.Field(Of Integer?)(Fields.ExchangeRateDate_InvalidImportGrid_Columns.ImportID.ColumnName)
                        ' Error rows with an ImportID are matched against the reloaded rows, while
                        ' rows without one are inserted as new.
                        If ImportID IsNot Nothing Then
                            'Edit/Delete rows
                            Dim rows = From row As DataRow In dt.Rows
                                  Where row.Field(Of Integer?)(Fields.ExchangeRateDate_InvalidImportGrid_Columns.ImportID.ColumnName) = ImportID
                                   Select row

                            If Not rows.Any Then
                                'Ignore the error for the deleted row
                                Dim errorText = rwError.Field(Of String)(Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The message lists the ID and the error text from its first
                                ' asterisk, which the text is expected to contain.
                                missingRows.Add($"{Fields.ExchangeRateDate_InvalidImportGrid_Columns.ImportID.ColumnName}: {ImportID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                            Else
                                'Update the datarow values with the updated values from the error data row
                                dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = rwError.ItemArray
                            End If
                        Else
                            'Add new rows to the top of the collection
                            Dim row As DataRow = dt.NewRow
                            row.ItemArray = rwError.ItemArray
                            ' Inserting at index 0 puts new rows first, in reverse order of
                            ' ErrorData.
                            dt.Rows.InsertAt(row, 0)
                        End If
                    Next

                    ' A single message box reports every error row that could not be placed.
                    If missingRows.Count > 0 Then
                        Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" & String.Join(vbCrLf, missingRows.ToArray))
                    End If

                    'Add error button - we could have several rows with the same error button
                    If (.ExchangeRateDate_InvalidImportGrid.ErrorData.Rows.Count > missingRows.Count) Then
                        ' Enabled when error rows outnumber missing ones, meaning at least one
                        ' error row is now shown in the grid.
                        Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[Enabled]
                    Else
                        'No error data for current rows - remove the error button
                        Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If
                    ' The grid stays dirty after merging error data and is reset to clean when
                    ' there is none.
                    .ExchangeRateDate_InvalidImportGrid.IsDirty = True
                Else
                    Fields.ExchangeRateDate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    .ExchangeRateDate_InvalidImportGrid.IsDirty = False
                End If

                'Update .Grid
                .ExchangeRateDate_InvalidImportGrid.ErrorData = Nothing

                ' Binds the merged table after ErrorData has been cleared, so each set of errors
                ' is merged only once.
                .ExchangeRateDate_InvalidImportGrid.RefreshGrid(dt, Nothing)
                .ExchangeRateDate_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

            Catch selDataEx As TELRAREL.Common.Structures.ScreenDataException
                ' Abort-and-close receives the exception's user message and parameter text.
                _cfg.SetAbortAndClose(selDataEx, selDataEx.Message, selDataEx.ParameterText, selDataEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The critical-error path runs only when an earlier step has set the abort flag.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub

End Class
End Namespace
