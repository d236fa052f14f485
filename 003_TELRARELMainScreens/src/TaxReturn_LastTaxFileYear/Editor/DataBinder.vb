' Moves one tax return's last-tax-file-year record between the data layer and the screen.
' RefreshControls resets the Fields values on the first load and takes TaxReturnID from the spawn
' parameters. It then loads the single row through LoadScreenData and copies its columns into
' Fields and the controls, filling each combo box from its own lookup query first. Main_Save sends
' the control values back and stores the returned ID. IsDirty is cleared after every load and
' every successful save, and Configuration.Refresh reads it to decide whether to reload.
Option Infer On
Imports RalnoRo.DAL.Base
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Lookups
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Lookups
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.TDE
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_LastTaxFileYear.Editor
#Disable Warning IDE1006 ' Naming Styles
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Configuration.Refresh reloads the controls while this is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal config As Configuration)
        _cfg = config
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With a TaxReturnID, the load must succeed and return exactly one row, otherwise a
    ''' ScreenDataException is thrown. Without one, the cache is set to Nothing, and every row read
    ''' in RefreshControls is skipped by its own TaxReturnID check.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TaxReturnID IsNot Nothing Then
                Dim result As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.Get(.TaxReturnID, Nothing)
                If Not result.Success Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(result, False, False)
                ElseIf Not result.IsSingleRow Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(result, True, False)
                End If
                SCREENDATA.CacheItem = result
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            '//suppress before resetting controls
            WFSV.IsSuppressEvents = True

            ' Runs only on the first load. Later refreshes keep the current TaxReturnID, including
            ' one stored by Main_Save.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .WorkflowTypeID = Nothing
                .LastTaxFileYearTextTextBox.Value = Nothing
                .LastTaxFileYearTypeIDComboBox.SelectedValue = Nothing
                .TaxFileByIDComboBox.SelectedValue = Nothing

                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            ' Turns events back on before leaving early, so the flag set above does not stay on.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            If .TaxReturnID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.ClientID, True)
            End If

            If .TaxReturnID IsNot Nothing Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.IsNotValidNationality, True)
            End If

            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.TaxReturnStatusID_IsFinal, True)
            End If

            If .TaxReturnID IsNot Nothing Then
                .WorkflowTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.WorkflowTypeID, True)
            End If

            If .TaxReturnID IsNot Nothing Then
                .LastTaxFileYearTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.LastTaxFileYearText, True)
            End If

            ' The year-type list is loaded on every refresh, whether or not a record exists, and
            ' the combo is initialised before its SelectedValue is set, so the stored ID can match
            ' an item.
            SCREENDATA.LastTaxFileYearTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.LastTaxFileYearType.Get(Nothing, Nothing)
            If Not SCREENDATA.LastTaxFileYearTypeIDComboBox_CACHEITEM.Success Then
                Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.LastTaxFileYearTypeIDComboBox_CACHEITEM, False, False)
            End If

            .LastTaxFileYearTypeIDComboBox.Initialize(SCREENDATA.LastTaxFileYearTypeIDComboBox_CACHEITEM.Data, DAL.Silos.LastTaxFileYearType.Fields.LastTaxFileYearTypeID, DAL.Silos.LastTaxFileYearType.Fields.LastTaxFileYearTypeName)

            If .TaxReturnID IsNot Nothing Then
                .LastTaxFileYearTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.LastTaxFileYearTypeID, True)
            End If

            ' The TaxFileBy list depends on the row's WorkflowTypeID. When it is Nothing, for
            ' example when there is no TaxReturnID, the combo's dependency permission is set to
            ' Disabled and the combo is not initialised.
            If .WorkflowTypeID IsNot Nothing Then
                .TaxFileByIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                SCREENDATA.TaxFileByIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxFileBy.Get(Nothing, .WorkflowTypeID, Nothing)
                If Not SCREENDATA.TaxFileByIDComboBox_CACHEITEM.Success Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TaxFileByIDComboBox_CACHEITEM, False, False)
                End If
                .TaxFileByIDComboBox.Initialize(SCREENDATA.TaxFileByIDComboBox_CACHEITEM.Data, DAL.Silos.TaxFileBy.Fields.TaxFileByID, DAL.Silos.TaxFileBy.Fields.TaxFileByName)
            Else
                .TaxFileByIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
            End If

            If .TaxReturnID IsNot Nothing Then
                .TaxFileByIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_LastTaxFileYear.Fields.TaxFileByID, True)
            End If

            ' Turns events back on and clears IsDirty only after every control is filled, so
            ' values loaded from the row do not count as edits.
            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Shows any collected messages in one box, one per line, and returns True only when none were
    ''' collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim errors As New List(Of String)

            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
            End If

            Return (errors.Count = 0)

        End With


    End Function

    ''' <summary>
    ''' Sends TaxReturnID, which is Nothing for no existing record, along with the two combo values
    ''' and the text to the data layer. On success the returned value becomes TaxReturnID and
    ''' IsDirty is cleared. On failure only non-validation errors are logged, but the user message
    ''' is always shown.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim result As TELRAREL.Common.DAL.Framework.ProcResult
            result = RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.Save(.TaxReturnID,
                                                                   .LastTaxFileYearTypeIDComboBox.SelectedValue,
                                                                   .TaxFileByIDComboBox.SelectedValue,
                                                                   .LastTaxFileYearTextTextBox.Value,
                                                                   Nothing,
                                                                   Nothing
                                                                   )

            If result.Success Then
                .TaxReturnID = result.ReturnValue
                IsDirty = False
            Else
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied on success and on failure alike, so the flag always reflects the latest save
            ' attempt.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success

        End With

    End Function

End Class
#Enable Warning IDE1006 ' Naming Styles
End Namespace
