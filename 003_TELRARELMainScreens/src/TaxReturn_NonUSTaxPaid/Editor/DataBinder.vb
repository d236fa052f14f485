' Binds a screen about non-US tax paid for one tax return to the data layer, both loading and
' saving. RefreshControls clears the fields on first use and takes TaxReturnID from the spawn
' parameters. It then loads the single tax-return row through LoadScreenData into SCREENDATA and
' fills three yes/no combo boxes, each from its own YNAnswer lookup, selecting the stored answers.
' Refresh_Grid loads the payment rows for the same TaxReturnID, adds tracking columns and merges
' any error rows held on the grid before rebinding. Main_Save writes the combo answers back and
' keeps the returned ID so later refreshes reload the saved record.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSTaxPaid
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxReturn_NonUSTaxPaid.Editor.Configuration
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_NonUSTaxPaid.Editor
''' <summary>
''' Works entirely through the shared configuration, whose Fields carry TaxReturnID, the combo boxes
''' and the grid between these methods.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared on construction, at the end of RefreshControls and after a successful Main_Save;
    ''' nothing in this class sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    'data refresh methods
    Private Sub LoadScreenData()
        ' With a TaxReturnID the row is fetched into SCREENDATA.CacheItem; without one CacheItem
        ' becomes Nothing, which is why every later read from it is guarded by the same ID check.
        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.Get(.TaxReturnID, Nothing)
                If Not cacheItem.Success Then
                    Throw New ScreenDataException(cacheItem, False, False)
                End If
                ' A successful fetch is still rejected unless it is a single row, because
                ' RefreshControls reads each field with GetSingleValue from that one row.
                If Not cacheItem.IsSingleRow Then
                    Throw New ScreenDataException(cacheItem, True, False)
                End If
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            ' Only on first use are the fields and combo selections cleared and TaxReturnID taken
            ' from the spawn parameters; later refreshes keep the current TaxReturnID, including
            ' one set by Main_Save.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .HasTaxPayment_NonUS = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValue = Nothing
                .NonUSTaxReturnYNAnswerIDComboBox.SelectedValue = Nothing
                .NonUSTaxYNAnswerIDComboBox.SelectedValue = Nothing
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            ' When the configuration is flagged to abort and close, events are switched back on
            ' and the method stops before anything reads SCREENDATA.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' These reads are skipped when TaxReturnID is Nothing, since CacheItem is then
            ' Nothing; the fields then keep the values from first-time clearing or from the
            ' previous refresh.
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.CLIENTID, True)
            If .TaxReturnID IsNot Nothing Then .HasTaxPayment_NonUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.HASTAXPAYMENT_NONUS, True)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.VERSIONNO, True)

            'get data for NonUSTaxReturnFileYNAnswerIDComboBox
            SCREENDATA.NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            ' Each combo box runs its own YNAnswer lookup with identical arguments; a failed
            ' lookup throws before that combo box is initialised.
            If Not SCREENDATA.NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            ' The list is bound first, with YNANSWERID as value and YNANSWERNAME as display, so
            ' the stored answer set on the next line can be selected from it.
            .NonUSTaxReturnFileYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSTaxReturnFileYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNFILEYNANSWERID, True)

            'get data for NonUSTaxReturnYNAnswerIDComboBox
            SCREENDATA.NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            .NonUSTaxReturnYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSTaxReturnYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .NonUSTaxReturnYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNYNANSWERID, True)

            'get data for NonUSTaxYNAnswerIDComboBox
            SCREENDATA.NonUSTaxYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.NonUSTaxYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.NonUSTaxYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            .NonUSTaxYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSTaxYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .NonUSTaxYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTaxPaid.Fields.NONUSTAXYNANSWERID, True)


            ' Re-enabling events and clearing IsDirty come last, so the values just loaded count
            ' as unchanged.
            WFSV.IsSuppressEvents = False
            Me.IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Sub Refresh_Grid()
        Try
            With _cfg.Fields
                ' Without a TaxReturnID no data is fetched and the grid is hidden; permissions are
                ' applied in both cases.
                If .TaxReturnID IsNot Nothing Then


                    'get new data
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxPayment_NonUSList.Get(.TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                    End If
                    .Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Full

                    'create a grid data table
                    Dim dt As DataTable = Grid_DATA.CacheItem.Data

                    'now add error and change tracking columns to the data table
                    With dt.Columns
                        ' Every fetched row starts as valid, not deleted, unchanged, without error
                        ' and with empty error text; merged error rows then overwrite these
                        ' values.
                        .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                    End With

                    'cycle through the error data and update the new data table
                    If .Grid.ErrorData IsNot Nothing Then
                        Dim missingParents As New List(Of String)
                        For Each parentInformationErrorRow As DataRow In .Grid.ErrorData.Rows

                            'reset row keys
                            Dim taxPaymentIDKey As Integer? = parentInformationErrorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxPaymentID.ColumnName)

                            'find key related rows in the data table
                            If taxPaymentIDKey Is Nothing Then
                                'add row to data table if deleted
                                Dim newRow As DataRow = dt.NewRow()
                                ' Copying ItemArray requires ErrorData rows to have the same
                                ' columns in the same order as dt, including the five tracking
                                ' columns added above.
                                newRow.ItemArray = parentInformationErrorRow.ItemArray
                                dt.Rows.InsertAt(newRow, 0)
                            Else
                                'find new row related to the error row
                                Dim newRowList = From row As DataRow In dt.Rows
                                                 Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxPaymentID.ColumnName) = taxPaymentIDKey
                                                 Select row

                                'does the related parent row exist
                                If newRowList.Any Then
                                    'update the existing row
                                    dt.Rows(dt.Rows.IndexOf(newRowList(0))).ItemArray = parentInformationErrorRow.ItemArray

                                Else
                                    ' Error rows whose key no longer appears in the fetched data
                                    ' cannot be placed, so they are collected into one message
                                    ' naming each TaxPaymentID.
                                    Dim errText As String = parentInformationErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    missingParents.Add($"{Fields.Grid_Columns.TaxPaymentID.ColumnName}: {taxPaymentIDKey}{vbCrLf}{If(errText.Substring(errText.IndexOf("*"c)) & vbCrLf, "")}")
                                End If

                            End If

                        Next

                        If missingParents.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingParents.ToArray)}", False)
                        End If

                        ' The error button column is shown only if at least one error row landed
                        ' on the grid; two error rows that were both unmatched give 2 > 2, so it
                        ' stays Hidden.
                        If .Grid.ErrorData.Rows.Count > missingParents.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                        End If
                        ' The grid is marked dirty whenever error data existed, even if none of
                        ' its rows could be placed.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                        .Grid.IsDirty = False
                    End If
                    ' ErrorData is cleared before rebinding so the next refresh does not merge the
                    ' same error rows again.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(dt, Nothing)

                    .Grid.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Full
                Else
                    .Grid.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                End If
                ' Applies whichever design permission was chosen above together with the runtime
                ' permission set after a successful fetch.
                .Grid.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As ScreenDataException
            ' Any failure, including a failed fetch, becomes an abort-and-close on the
            ' configuration; the Finally block then reports a critical error for this screen
            ' whenever that flag is set, even if it was set before this call.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(configuration:=_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when no messages were collected; otherwise it shows them joined by line breaks
    ''' and returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errList As New List(Of String)

            If errList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errList), False)
            End If

            Return errList.Count = 0
        End With
    End Function


    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' Sends the current TaxReturnID and the three selected answers; the last two arguments
            ' are always Nothing here.
            Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.Save(.TaxReturnID, .NonUSTaxYNAnswerIDComboBox.SelectedValue, .NonUSTaxReturnYNAnswerIDComboBox.SelectedValue, .NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

            If result.Success Then
                ' The returned value replaces TaxReturnID, so a newly created record is reloaded
                ' by its ID on the next RefreshControls or Refresh_Grid.
                .TaxReturnID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged; every failure shows
                ' its user message.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied after both success and failure, so the configuration always reflects the
            ' latest save attempt.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

End Class
End Namespace
