' Edits one dependant-care provider record: loads its row into the editor fields, and saves or
' deletes it. RefreshControls is the entry point. It calls LoadScreenData, which puts the row in
' SCREENDATA.CacheItem, then copies values from that row into the fields. With no provider ID the
' screen edits a new record, and the tax return supplies the tax return ID and two status flags.
' Main_PreSave is meant to run before Main_Save. A successful save writes the returned ID back
' into the fields, so later refreshes and saves use the saved row.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace TaxDependentProvider.Editor
    ''' <summary>
    ''' Binds one dependant-care provider of a tax return to the editor fields. It loads, saves and
    ''' deletes the provider through RENNONOR.DataLayer.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' Holds the editor fields, the spawn parameters and the screen state flags shared by every
        ''' method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after each full refresh and after each successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            Me._cfg = configuration
            Me.IsDirty = False
        End Sub

#Region "Load data for screen"
        ''' <summary>
        ''' With a provider ID, the row is fetched and must come back successfully and as exactly
        ''' one row, or the screen fails with ScreenDataException. Without an ID the cache item is
        ''' cleared; every read from it in RefreshControls is guarded by a HasValue check on the ID.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxDependentProviderID.HasValue Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxDependentProvider.Get(.TaxDependentProviderID, Nothing)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                    ' A successful call that does not return a single row is reported separately
                    ' from a failed call, using different exception flags.
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
#End Region
    End Class

    Partial Public Class DataBinder
#Region "RefreshControls"
        ''' <summary>
        ''' Fills every control from the current provider row, or from defaults for a new one. It
        ''' can be called again after a save to reload from the stored ID.
        ''' </summary>
        Public Sub RefreshControls()
            With Me._cfg.Fields
                ' Events are held back so that filling the controls does not trigger change
                ' handlers; both normal exits turn them back on.
                WFSV.IsSuppressEvents = True
                ' Only before the screen is initialised: all fields are reset, and the provider ID
                ' is taken from the spawn parameters. A Nothing ID there means a new provider.
                If Not _cfg.IsInitialised Then
                    .HasProformaData = False
                    .ProviderAddressID = Nothing
                    .TaxDependentProviderFullName = Nothing
                    .TaxDependentProviderID = Nothing
                    .TaxReturnID = Nothing
                    .ProviderNameTextBox.Value = Nothing
                    .ProviderRefTextBox.Value = Nothing
                    .ProviderTypeIDComboBox.SelectedValue = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .InclSpouse_IsNo = False
                    .TaxReturnStatusID_IsFinal = False
                    .ProviderFullAddressTextBox.Value = Nothing

                    .TaxDependentProviderID = _cfg.SpawnParameters.TaxDependentProviderID
                End If
                LoadScreenData()

                ' Stops before any field is read when the configuration asks to abort, and turns
                ' events back on first.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                If .TaxDependentProviderID.HasValue Then
                    .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxDependentProvider.Fields.HASPROFORMADATA, True)
                End If

                If .TaxDependentProviderID.HasValue Then
                    .ProviderAddressID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(DAL.Silos.TaxDependentProvider.Fields.PROVIDERADDRESSID, True)
                End If

                If .TaxDependentProviderID.HasValue Then
                    .TaxDependentProviderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxDependentProvider.Fields.TAXDEPENDENTPROVIDERFULLNAME, True)
                End If

                If .TaxDependentProviderID.HasValue Then
                    .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(DAL.Silos.TaxDependentProvider.Fields.TAXRETURNID, True)
                End If
                ' Only a new record on its first refresh takes the tax return ID from the spawn
                ' parameters. On later refreshes of an unsaved record the ID already in the field
                ' is kept.
                If (Not .TaxDependentProviderID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                If .TaxDependentProviderID.HasValue Then
                    .ProviderNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERNAME, True)
                End If

                If .TaxDependentProviderID.HasValue Then
                    .ProviderRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERREF, True)
                End If

                ' Both combo lists are reloaded on every refresh, whether or not a provider
                ' exists, so a new record still has options to choose from. Each list is
                ' initialised before its SelectedValue is set.
                SCREENDATA.ProviderTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProviderType.Get(Nothing, Nothing)
                If Not SCREENDATA.ProviderTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProviderTypeIDComboBox_CACHEITEM, False, False)
                .ProviderTypeIDComboBox.Initialize(SCREENDATA.ProviderTypeIDComboBox_CACHEITEM.Data, DAL.Silos.ProviderType.Fields.PROVIDERTYPEID, DAL.Silos.ProviderType.Fields.PROVIDERTYPENAME)
                If .TaxDependentProviderID.HasValue Then
                    .ProviderTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(DAL.Silos.TaxDependentProvider.Fields.PROVIDERTYPEID, True)
                End If

                SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TSJType.Fields.TSJTYPEID, DAL.Silos.TSJType.Fields.TSJTYPENAME)
                If .TaxDependentProviderID.HasValue Then
                    .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(DAL.Silos.TaxDependentProvider.Fields.TSJTYPEID, True)
                End If

                If .TaxDependentProviderID.HasValue Then
                    .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxDependentProvider.Fields.INCLSPOUSE_ISNO, True)
                End If
                ' For a new provider the flag comes from the parent tax return. For example, a new
                ' provider under tax return 42 takes InclSpouse_IsNo from row 42 of
                ' TaxReturn_Simple.
                If (Not .TaxDependentProviderID.HasValue) AndAlso (.TaxReturnID.HasValue) Then .InclSpouse_IsNo = DirectCast(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)

                If .TaxDependentProviderID.HasValue Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxDependentProvider.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If
                ' Same fallback as above: a new provider takes the final-status flag from its tax
                ' return.
                If (Not .TaxDependentProviderID.HasValue) AndAlso (.TaxReturnID.HasValue) Then .TaxReturnStatusID_IsFinal = DirectCast(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                If .TaxDependentProviderID.HasValue Then
                    .ProviderFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERFULLADDRESS, True)
                End If

                ' For a new record, the address text comes from the Address row when an address ID
                ' is already set. On the first refresh that ID was just reset to Nothing, so this
                ' only applies on later refreshes.
                If (Not .TaxDependentProviderID.HasValue) AndAlso (.ProviderAddressID.HasValue) Then .ProviderFullAddressTextBox.Value = DirectCast(RENNONOR.DataLayer.Address.Get(.ProviderAddressID, Nothing), DAL.Framework.CacheItem).GetSingleValue(Of String)(DAL.Silos.Address.Fields.FULLADDRESS, True)

                WFSV.IsSuppressEvents = False
                ' The controls now match the stored data, so the screen starts out unchanged.
                Me.IsDirty = False
            End With ' _cfg.Fields
        End Sub
#End Region

#Region "SetControlInitialValues"
        Public Sub SetControlInitialValues()
        End Sub
#End Region

        ''' <summary>
        ''' Returns the full name from the loaded row. For a new, unsaved provider the field holds
        ''' Nothing.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            GetScreenSubTitle = _cfg.Fields.TaxDependentProviderFullName
        End Function

        ''' <summary>
        ''' Collects error messages, shows them all in one box joined by line breaks, and returns
        ''' True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errmsgs As New List(Of String)

                If errmsgs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errmsgs), False)
                Return (errmsgs.Count = 0)
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' Passes the current field and control values. A Nothing provider ID is sent for a
                ' new record.
                Dim res = RENNONOR.DataLayer.TaxDependentProvider.Save(.TaxDependentProviderID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .ProviderTypeIDComboBox.SelectedValue, .ProviderNameTextBox.Value, .ProviderAddressID, .ProviderRefTextBox.Value, Nothing, Nothing)
                If res.Success Then
                    ' Keeping the returned ID means the next save and refresh work on the stored
                    ' row rather than creating another one.
                    .TaxDependentProviderID = res.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged. Every failure
                    ' shows its message to the user.
                    If (res.IsNotValidation) Then
                        MainForm.LogScreenProcResultError(res, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependentProvider\TaxDependentProvider.Editor\DataBinder.vb", "Main_Save")
                    End If
                    MessageBoxHelper.ShowOK(res.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Recorded after both success and failure, so the caller can react to a
                ' row-version conflict.
                _cfg.HasRowVersionValidation = res.HasRowVersionValidation
                Return res.Success
            End With
        End Function

        ''' <summary>
        ''' Deletes the provider by its current ID. Returns False after showing the error, and logs
        ''' it when it is not a validation failure. The fields are left unchanged in both cases.
        ''' </summary>
        Function Delete() As Boolean
            Dim res = RENNONOR.DataLayer.TaxDependentProvider.Delete(_cfg.Fields.TaxDependentProviderID, Nothing, Nothing)
            If res.Success Then
                Return True
            Else
                If (res.IsNotValidation) Then
                    MainForm.LogScreenProcResultError(res, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxDependentProvider\TaxDependentProvider.Editor\DataBinder.vb", "Delete")
                End If
                MessageBoxHelper.ShowOK(res.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
        End Function


    End Class
End Namespace
