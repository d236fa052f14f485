' Moves data between the tax-home-history data layer and the editor's Fields. RefreshControls
' clears fields on the first load and fetches the record through LoadScreenData into
' SCREENDATA.CacheItem when an ID exists. It then copies the record's columns into the fields and
' fills the country and type combo boxes from lookup data. For a new record, the tax return ID
' comes from the spawn parameters and the spouse and final-status flags come from the parent tax
' return. Main_Save and Delete call the data layer and show the user message on failure. IsDirty
' is cleared after every refresh and after a successful save, and Configuration.Refresh reads it
' to decide whether to reload.
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxHomeHistory.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared at the end of RefreshControls and after a successful Main_Save. When it is True,
        ''' Configuration.Refresh reloads the controls.
        ''' </summary>
        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub
        ''' <summary>
        ''' With an ID, throws ScreenDataException when the fetch fails, and a second form of it
        ''' when the result is not a single row. Without an ID, the cache is cleared and the screen
        ''' works as an add.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxHomeHistoryID.HasValue Then
                    Dim cacheItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxHomeHistory.Get(.TaxHomeHistoryID)
                    If Not cacheItem.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while fields are filled and are turned back on both at
                ' the abort exit and at the normal end.
                WFSV.IsSuppressEvents = True
                ' First load only: every field is cleared, then the ID comes from the spawn
                ' parameters. A null ID means a new record.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .HasProformaData = False
                    .TaxHomeHistoryFullName = Nothing
                    .TaxHomeHistoryID = Nothing
                    .TaxReturnID = Nothing
                    .CountryIDComboBox.SelectedValue = Nothing
                    .EndDateTextBox.Value = Nothing
                    .StartDateDatePicker.Value = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .InclSpouse_IsNo = False
                    .TaxReturnStatusID_IsFinal = False
                    .TaxHomeHistoryID = _cfg.SpawnParameters.TaxHomeHistoryID
                End If
                LoadScreenData()
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If
                If .TaxHomeHistoryID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.CLIENTID, True)
                If .TaxHomeHistoryID.HasValue Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.HASPROFORMADATA, True)
                ' For a new record on its first load, HasProformaData is forced False. On later
                ' refreshes of an unsaved new record it keeps its current value, as TaxReturnID
                ' does on the line that takes it from the spawn parameters.
                If Not .TaxHomeHistoryID.HasValue AndAlso Not _cfg.IsInitialised Then .HasProformaData = False
                If .TaxHomeHistoryID.HasValue Then .TaxHomeHistoryFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.TAXHOMEHISTORYFULLNAME, True)
                If .TaxHomeHistoryID.HasValue Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.TAXRETURNID, True)
                If Not .TaxHomeHistoryID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                ' The country list is fetched on every refresh. The combo box is filled with the
                ' ID and name columns before the record's value is assigned, so the selection is
                ' made against a loaded list.
                SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(, False, False, True)
                If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM)
                .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)
                If .TaxHomeHistoryID.HasValue Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.COUNTRYID, True)
                If .TaxHomeHistoryID.HasValue Then .EndDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.ENDDATE, True)
                If .TaxHomeHistoryID.HasValue Then .StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.STARTDATE, True)
                ' The type lookup follows the same fetch, fail-by-throwing, fill-then-select order
                ' as the country combo box.
                SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(, True)
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPEID, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPENAME)
                If .TaxHomeHistoryID.HasValue Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.TSJTYPEID, True)
                If .TaxHomeHistoryID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.INCLSPOUSE_ISNO, True)
                ' A new record linked to a tax return takes its spouse flag from that return's
                ' simple record. The final-status flag below is read through a separate fetch of
                ' the same record.
                If Not .TaxHomeHistoryID.HasValue AndAlso .TaxReturnID.HasValue Then
                    .InclSpouse_IsNo = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID), TELRAREL.Common.DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                End If
                If .TaxHomeHistoryID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxHomeHistory.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If Not .TaxHomeHistoryID.HasValue AndAlso .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID), TELRAREL.Common.DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If
            End With
            WFSV.IsSuppressEvents = False
            IsDirty = False
        End Sub
        ''' <summary>
        ''' Only the start date picker is given an initial value.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
            End With
        End Sub
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.TaxHomeHistoryFullName
        End Function
        ''' <summary>
        ''' Collects messages, shows them in a single box with one per line, and returns True only
        ''' when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim msg As New List(Of String)
                If msg.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, msg))
                Main_PreSave = (msg.Count = 0)
            End With
        End Function
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' TaxHomeHistoryID is Nothing for a new record. On success, the returned value
                ' becomes the ID, so a later refresh loads the saved row as an existing record.
                Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxHomeHistory.Save(.TaxHomeHistoryID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .CountryIDComboBox.SelectedValue, .StartDateDatePicker.Value)
                If procResult.Success Then
                    .TaxHomeHistoryID = procResult.ReturnValue
                    IsDirty = False
                Else
                    ' Failures that are not validations are also logged. Every failure shows its
                    ' user message and returns False.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' Copied after both success and failure, so the configuration always reflects the
                ' latest save attempt.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function
        Public Function Delete() As Boolean
            ' Deletes by the current ID with the same logging and message handling as Main_Save.
            ' Neither the fields nor IsDirty are changed here.
            Dim pr = RENNONOR.DataLayer.TaxHomeHistory.Delete(_cfg.Fields.TaxHomeHistoryID)
            If pr.Success Then
                Return True
            Else
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
                Return False
            End If
        End Function
    End Class
End Namespace
