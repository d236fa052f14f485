' Loads tax threshold records into an editable grid and writes the user's deletions, inserts and
' updates back through the data layer. Refresh_Grid fills the calendar-year combo, fetches the
' rows, adds tracking columns, and merges in any rows that failed during the last save so the user
' can correct them. Grid_Save deletes flagged rows first, then saves changed rows, and copies each
' failed row into the grid's ErrorData table. That table links the two methods: a save fills it,
' and the next refresh merges it into the fresh rows and then clears it.
#Region " Imports "

Imports RalnoRo.WinForms.Data.DataBinders
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Data.DataTypes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common.Structures
Imports SGC = TELRAREL.Common
#End Region

Namespace TaxThreshold.List
Public Class DataBinder
#Region " Constructors "

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

    End Sub

#End Region

#Region " Declarations "

    ''' <summary>
    ''' Supplies Fields, which holds the grid and its column definitions, and the abort-and-close
    ''' state that Refresh_Grid checks in its Finally block.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' This flag is separate from the grid's own IsDirty, which is the one Grid_Save checks and
    ''' Refresh_Grid sets.
    ''' </summary>
    Private _IsDirty As Boolean = False
    Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

#End Region

#Region " Methods - Main "

    ''' <summary>
    ''' Any failure while loading is caught here and turned into an abort-and-close on the
    ''' configuration, so nothing is thrown to the caller.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try

                ' load combo data objects for the grid combo controls
                RefreshGridCombos_Grid()

                ' load combo data for the grid combo controls
                RefreshGridCombos_Grid()

                ' get the grid data
                Grid_DATA.CacheItem = SGC.Helpers.RENNONOR.DataLayer.TaxThreshold.Get()

                ' CACHE VALIDATION
                If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                ' set permissions
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Full


                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' The defaults make each fetched row start out valid, not deleted, unchanged and
                ' error-free. Add throws if the fetched table already has a column of the same
                ' name, and the general catch below handles that.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' A non-null ErrorData means the previous Grid_Save left failed rows that must be
                ' shown again.
                If .Grid.ErrorData IsNot Nothing Then

                    Dim errorRowMessages As List(Of String) = New List(Of String)

                    For Each errDataRow As DataRow In .Grid.ErrorData.Rows

                        ' An error row without an ID was never stored, so it is handled by the
                        ' insert branch below rather than matched.
                        Dim tax_threshold_id = errDataRow.Field(Of Integer?)(Screens.TaxThreshold.List.Fields.Grid_Columns.TaxThresholdID.ColumnName)

                        If tax_threshold_id.HasValue Then

                            ' The query is lazy and runs again for both Any and the index below.
                            ' With a null ID on either side, the comparison is Nothing, which
                            ' Where treats as no match.
                            Dim matchedRow = From row As DataRow In dt.Rows
                                             Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxThresholdID.ColumnName) = tax_threshold_id

                            If Not matchedRow.Any Then

                                ' The ID no longer exists in the fresh data, so the error can only
                                ' be reported in the message box.
                                Dim er = errDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                ' Each entry is the ID column name and value on one line, followed
                                ' by the error text from its first asterisk onward, for example
                                ' "name: 42" and then "*text".
                                errorRowMessages.Add($"{Fields.Grid_Columns.TaxThresholdID.ColumnName}: {tax_threshold_id}{ControlChars.CrLf}{er.Substring(er.IndexOf("*"c)) & ControlChars.CrLf}")

                            Else

                                ' Overwrites the fresh row with the failed row's whole ItemArray,
                                ' so the user's unsaved edits and the error flag and text
                                ' reappear. The layouts match because ErrorData was cloned from
                                ' this same extended grid table.
                                dt.Rows(dt.Rows.IndexOf(matchedRow(0))).ItemArray = errDataRow.ItemArray

                            End If

                        Else

                            'insert a new row in the first grid position
                            Dim newRow As DataRow = dt.NewRow
                            ' Failed new rows go at the top so they stay visible for correction.
                            newRow.ItemArray = errDataRow.ItemArray
                            dt.Rows.InsertAt(newRow, 0)

                        End If

                    Next

                    ' Messages exist only for error rows whose ID vanished; merged rows need no
                    ' message.
                    If errorRowMessages.Count > 0 Then

                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.CrLf & ControlChars.CrLf}Rows affected:{ControlChars.CrLf & ControlChars.CrLf}{String.Join(ControlChars.CrLf, errorRowMessages.ToArray)}")

                    End If

                    ' The error button is shown only when at least one error row made it into the
                    ' grid. With 3 error rows and 1 unmatched, 3 > 1 gives View; with 2 rows and
                    ' both unmatched, it gives Hidden.
                    If .Grid.ErrorData.Rows.Count > errorRowMessages.Count Then

                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View

                    Else

                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    End If

                    ' Inserts are blocked while restored error rows are pending. Marking the grid
                    ' dirty makes the next Grid_Save process them again.
                    .Grid.IsInsertable = False

                    .Grid.IsDirty = True

                Else

                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    .Grid.IsInsertable = True

                    .Grid.IsDirty = False

                End If

                ' Cleared so the same errors are not merged twice. Grid_Save recreates the table
                ' on its next failure.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(dt)

                ' apply Grid permissions
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException

                ' ScreenDataException carries its own parameter text and user message through to
                ' the abort handler.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' CRITICAL ERROR HANDLER
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Has no handler of its own. A failed fetch throws ScreenDataException, and the caller's catch
    ''' handles it.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()

        With _cfg.Fields

            '*re-load the list of items for the field. This method should return a Cache Item with the required data for the control.
            'For Example, fields and list based grid columns requiring data from a lookup table will be loaded in this method.

            Grid_DATA.CalendarYear_CACHEITEM =
                    SGC.Helpers.RENNONOR.DataLayer.CalendarYear.Get(False, True, True, False, False, False, False, Nothing, False, False, Nothing)

            ' CACHE VALIDATION
            If Not Grid_DATA.CalendarYear_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.CalendarYear_CACHEITEM)

            ' LOAD CONTROLS WITH DATA

            ' load the combo with data items
            .Grid.SetComboData(Fields.Grid_Columns.CalendarYear, Grid_DATA.CalendarYear_CACHEITEM?.Data)

        End With

    End Sub

    ''' <summary>
    ''' Returns the grid's IsSuccess. When the grid is not dirty, nothing is sent and the counts are
    ''' not reset, so IsSuccess reflects the earlier state.
    ''' </summary>
    Public Function Grid_Save() As Boolean

        With _cfg.Fields

            If .Grid.IsDirty Then

                'reset record, success and error counts
                .Grid.ResetCounts()

                ' delete
                For Each deletedRow As DataRow In (From dRow In .Grid.Data.AsEnumerable
                                                   Where dRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
                                                   Select dRow)

                    ' Deletion goes by TaxThresholdID only. Each row is deleted independently, so
                    ' one failure does not stop the rest.
                    Dim result = SGC.Helpers.RENNONOR.DataLayer.TaxThreshold.Delete(deletedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.TAXTHRESHOLDID))

                    If Not result.Success Then

                        ' Only non-validation failures are logged. Validation failures are still
                        ' shown to the user through the row's error text.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Created on the first failure only. Clone copies the structure without
                        ' rows, and ImportRow then adds a copy of each failed row.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone

                        .Grid.ErrorData.ImportRow(deletedRow)

                        ' These counts were zeroed by ResetCounts and feed the IsSuccess result
                        ' returned at the end.
                        .Grid.ErrorCount += 1

                    Else

                        .Grid.SuccessCount += 1

                    End If

                Next

                ' insert/update
                For Each changedRow As DataRow In (From cRow In .Grid.Data.AsEnumerable
                                                   Where cRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) _
                                                         AndAlso Not cRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                                   Select cRow)

                    ' Rows flagged both changed and deleted are skipped, so nothing is saved after
                    ' its delete. A null HasChanged value counts as false in the filter. All
                    ' values are passed as nullable, including the ID, which is Nothing for rows
                    ' never stored.
                    Dim result = SGC.Helpers.RENNONOR.DataLayer.TaxThreshold.Save(changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.CALENDARYEAR), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.FEIEEARNINGSTHRESHOLD), changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.TAXTHRESHOLDID), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.GIVENGIFTTHRESHOLD), changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.MAXCHILDTAXCREDITDEPENDENTAGE), changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.MAXDEPENDENTCOUNT), changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.MAXHEADOFHOUSEHOLDDEPENDENTAGE), changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.MAXHEADOFHOUSEHOLDDEPENDENTFTEAGE), changedRow.Field(Of Integer?)(SGC.DAL.Silos.TaxThreshold.Fields.MAXPROPERTYCOUNT), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.RECEIVEDGIFTTHRESHOLD), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.FOREIGNASSETTHRESHOLD), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.FTEEARNINGSTHRESHOLD), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.HEADOFHOUSEHOLDDEDUCTION), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.MARRIEDFILINGJOINTLYDEDUCTION), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.RECEIVEDCORPORATEGIFTTHRESHOLD), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.SINGLEORMARRIEDFILINGSEPARATELYDEDUCTION), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLD), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDOFYEAR), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDYEARMFJ), changedRow.Field(Of Decimal?)(SGC.DAL.Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDMFJ))
                    If Not result.Success Then

                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        ' Failed saves are recorded the same way as failed deletes, so
                        ' Refresh_Grid can restore them later.
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone

                        .Grid.ErrorData.ImportRow(changedRow)

                        .Grid.ErrorCount += 1

                    Else

                        .Grid.SuccessCount += 1

                    End If

                Next

            End If

            ' If any row failed, ErrorData is left populated for the next Refresh_Grid to merge
            ' back into the grid.
            Return .Grid.IsSuccess

        End With

    End Function

#End Region

End Class
End Namespace
