' Binds one US travel tax return record and its trip list to the screen fields held in the shared
' configuration. RefreshControls turns off WinForms events and, on first load only, resets the
' fields and takes the tax return ID from the spawn parameters. It then calls LoadScreenData to
' cache the record, copies that record's values into the fields and fills the yes/no combo box.
' Refresh_Grid loads the trips for the same tax return and merges back any error rows the grid
' still holds. Main_PreSave and then Main_Save write the combo selection back and store the
' returned ID.
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Screen
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USTravel.Editor

    Public Class DataBinder


#Region "Local Declarations"
        ''' <summary>
        ''' Shared screen configuration that holds the field controls, spawn parameters and abort
        ''' state used by every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared after each full refresh and after each successful save.
        ''' </summary>
        Public Property [IsDirty] As Boolean = False
#End Region


#Region "Constructor"
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub
#End Region


#Region "Refresh Controls"
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .TaxReturnID.HasValue Then
                    ' Loads by tax return ID. A failed call and a result that is not exactly one
                    ' row both throw, so the cache only ever holds a single row.
                    Dim cacheItem = RENNONOR.DataLayer.TaxReturn_USTravel.Get(.TaxReturnID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' With no ID the record does not exist yet, so the cache is cleared; every
                    ' later read of it is guarded by TaxReturnID.HasValue.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub


        Public Sub RefreshControls()

            With _cfg.Fields

                'Suppress refresh events and set initial values on initial load
                WFSV.IsSuppressEvents = True
                ' First load only: the fields are blanked before the ID is copied from the spawn
                ' parameters, so values from an earlier record cannot survive.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .HasTaxTrip = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .USTravelYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                'Refresh data
                LoadScreenData()
                ' Events must be turned back on before this early return, or suppression would
                ' stay on for the rest of the screen.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If


                'Refresh each control with the value from the current data row
                If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USTravel.Fields.CLIENTID)
                If .TaxReturnID.HasValue Then .HasTaxTrip = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTravel.Fields.HASTAXTRIP)
                If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTravel.Fields.ISNOTVALIDNATIONALITY)
                If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTravel.Fields.TAXRETURNSTATUSID_ISFINAL)
                ' The combo's answer list is fetched on every refresh, even when there is no ID,
                ' so a new record still has choices to pick from.
                SCREENDATA.USTravelYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.USTravelYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.USTravelYNAnswerIDComboBox_CACHEITEM)
                End If
                ' The list must be bound, with the ID as value and the name as display text,
                ' before SelectedValue is set, so the stored answer can match an item.
                .USTravelYNAnswerIDComboBox.Initialize(SCREENDATA.USTravelYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID.HasValue Then .USTravelYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USTravel.Fields.USTRAVELYNANSWERID)

                'Restore events and reset dirty flag
                WFSV.IsSuppressEvents = False
                ' Reset after events are restored, so the assignments above do not count as user
                ' edits.
                Me.IsDirty = False

            End With

        End Sub


        Public Sub SetControlInitialValues()
        End Sub


        Public Sub Refresh_Grid()

            With _cfg.Fields

                ' Every failure in this block becomes an abort request, and the Finally block then
                ' reports it as a critical screen error.
                Try

                    If .TaxReturnID.HasValue Then

                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxTrip_List.Get(.TaxReturnID)
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                        .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Designer

                        Dim DT_Result = Grid_DATA.CacheItem.Data
                        With DT_Result
                            ' New columns take these defaults for rows already loaded, so database
                            ' rows start as valid, unchanged and error-free with empty error text.
                            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                        End With

                        'Add any error data to the grid
                        If .Grid.ErrorData IsNot Nothing Then
                            ' Collects a description of each error row whose trip no longer exists
                            ' in the freshly loaded table.
                            Dim pkList As New List(Of String)
                            For Each r As DataRow In .Grid.ErrorData.Rows
                                Dim vTaxTripID As Integer? = r.Field(Of Integer?)(Fields.Grid_Columns.TaxTripID.ColumnName)
                                If vTaxTripID.HasValue Then
                                    ' Matches on TaxTripID; an error row for trip 12 finds the
                                    ' loaded row whose TaxTripID is 12.
                                    Dim rowExists = (From row As DataRow In DT_Result.Rows
                                                     Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxTripID.ColumnName) = vTaxTripID
                                                     Select row)
                                    If Not rowExists.Any Then
                                        Dim errorData As String = r.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Builds text such as "TaxTripID: 12", a newline, then the
                                        ' error text from its first '*' onward, followed by
                                        ' another newline.
                                        pkList.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxTripID.ColumnName, vTaxTripID, vbNewLine, If(errorData.Substring(errorData.IndexOf("*"c)) & vbNewLine, "")))
                                    Else
                                        ' Overwrites the loaded row with the error row's values,
                                        ' so the grid shows the pending edit together with its
                                        ' error flags.
                                        DT_Result.Rows(DT_Result.Rows.IndexOf(rowExists(0))).ItemArray = r.ItemArray
                                    End If
                                Else
                                    'Add the new row to the grid
                                    Dim row = DT_Result.NewRow
                                    row.ItemArray = r.ItemArray
                                    ' Error rows without a trip ID were never saved, so they are
                                    ' re-added at the top of the grid.
                                    DT_Result.Rows.InsertAt(row, 0)
                                End If
                            Next

                            ' Lists every unmatched error row in a single message box instead of
                            ' showing one per row.
                            If pkList.Count > 0 Then
                                MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, pkList.ToArray)), False)
                            End If

                            'Enable the grid's Clear Errors button if there are any rows with errors
                            If .Grid.ErrorData.Rows.Count > pkList.Count Then
                                ' The button is enabled only if at least one error row was shown:
                                ' 3 error rows with 1 unmatched gives 3 > 1, so it is enabled; 2
                                ' rows both unmatched gives 2 > 2, so it stays read-only.
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Updater
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Reader
                            End If

                            'Set the grid to dirty as errors are being displayed
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Reader
                            .Grid.IsDirty = False
                        End If

                        ' Cleared after merging so that the next refresh does not merge the same
                        ' errors again.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(DT_Result)
                        .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Designer

                    Else
                        ' With no saved tax return there are no trips to show, so the grid is
                        ' read-only.
                        .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Reader
                    End If

                    ' Applies whichever permission type was chosen above.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch expt As ScreenDataException
                    ' Passes the exception's message, parameter text and user message on to the
                    ' abort state.
                    _cfg.SetAbortAndClose(expt, expt.Message, expt.ParameterText, expt.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try

            End With

        End Sub

#End Region


#Region "PreSave and Save"
        ''' <summary>
        ''' Returns True only when no messages were collected; any collected messages are shown
        ''' together, one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim aryStr As New List(Of String)

                If aryStr.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, aryStr), False)
                End If

                Return (aryStr.Count = 0)

            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' Passes the current ID, which is Nothing for a record not yet stored, and the
                ' selected answer.
                Dim RV = RENNONOR.DataLayer.TaxReturn_USTravel.Save(.TaxReturnID,
                                                           .USTravelYNAnswerIDComboBox.SelectedValue
                                                           )

                If RV.Success Then
                    ' Stores the returned ID so that later refreshes and saves use the stored
                    ' record.
                    .TaxReturnID = RV.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only non-validation failures are logged, but the user message is shown for
                    ' every failure.
                    If RV.IsNotValidation Then MainForm.LogScreenProcResultError(RV)
                    MessageBoxHelper.ShowOK(RV.UserErrorMessage)
                End If

                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = RV.HasRowVersionValidation
                Return RV.Success

            End With

        End Function
#End Region



    End Class

End Namespace
