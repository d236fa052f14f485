' Loads one remote server record into the editor's fields, fills the server type list, and sends
' the field values back to the data layer on save. RefreshControls is the entry point. On the
' first pass it clears every control and takes the server ID from the spawn parameters. It then
' calls LoadScreenData to put the record in the shared SCREENDATA module, and fills each control
' only when an ID exists. Main_PreSave runs ahead of Main_Save, and a successful save stores the
' returned ID, so the next refresh loads the saved record.
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace RemoteServer.Editor
  ''' <summary>
  ''' Moves one remote server record between the data layer and the screen fields and sends saves.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared at the end of a completed refresh and after a successful save.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' With no ID, which means a new server, the shared cache item is set to Nothing, so every read
    ''' in RefreshControls must stay behind the ID check. The second exception argument is False for
    ''' a failed read and True for a wrong row count.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .RemoteServerID.HasValue Then
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.RemoteServer.Get(.RemoteServerID)
          ' Both a failed read and a read that does not return exactly one row throw.
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
          ' Kept in the shared module so SCREENDATA.IsValid can later test this record's cache
          ' entry and expiry.
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        'suppress events during update
        WFSV.IsSuppressEvents = True

        ' Controls are cleared and the ID is taken from the spawn parameters only before the
        ' screen is initialised; later refreshes keep the current ID, which Main_Save may have
        ' just set.
        If Not _cfg.IsInitialised Then
          .RemoteServerID = Nothing
          .AdminNameTextBox.Value = Nothing
          .DisplayNameTextBox.Value = Nothing
          .EmailSignatureTextBox.Value = Nothing
          .IsSecureCheckBox.IsChecked = False
          .LoginPasswordTextBox.Value = Nothing
          .PortTextBox.Value = Nothing
          .RootFolderTextBox.Value = Nothing
          .ServerNameTextBox.Value = Nothing
          .ServerTypeIDComboBox.SelectedValue = Nothing
          .UNCFolderTextBox.Value = Nothing
          .UserNameTextBox.Value = Nothing
          .RemoteServerID = _cfg.SpawnParameters.RemoteServerID
        End If

        'load screen data
        LoadScreenData()
        ' Events are turned back on before leaving early, so suppression is not left active.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        'populate controls
        If .RemoteServerID IsNot Nothing Then .AdminNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERNAME)
        ' Each control is filled only when an ID exists; for a new server the values cleared above
        ' stay in place. The admin name box above is filled from the REMOTESERVERNAME column.
        If .RemoteServerID IsNot Nothing Then .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME)
        If .RemoteServerID IsNot Nothing Then .EmailSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.EMAILSIGNATURE)
        ' A null ISSECURE value becomes False through GetValueOrDefault, so the box shows
        ' unchecked.
        If .RemoteServerID IsNot Nothing Then .IsSecureCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean?)(Common.DAL.Silos.RemoteServer.Fields.ISSECURE).GetValueOrDefault
        If .RemoteServerID IsNot Nothing Then .LoginPasswordTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.LOGINPASSWORD)
        ' Read as Integer?, so a null port leaves the box empty instead of showing 0.
        If .RemoteServerID IsNot Nothing Then .PortTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.RemoteServer.Fields.PORT)
        If .RemoteServerID IsNot Nothing Then .RootFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.ROOTFOLDER)
        If .RemoteServerID IsNot Nothing Then .ServerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.SERVERNAME)
        ' The type list is initialised before the saved type is selected, because the value must
        ' exist among the items.
        SCREENDATA.ServerTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.RemoteServerType.Get()
        ' The type list is loaded on every refresh, even for a new server, and a failed read
        ' throws with False.
        If Not SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ServerTypeIDComboBox_CACHEITEM, False)
        ' REMOTESERVERTYPEID is the stored value of each item and REMOTESERVERTYPENAME is the text
        ' shown.
        .ServerTypeIDComboBox.Initialize(SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.RemoteServerType.Fields.REMOTESERVERTYPEID, Common.DAL.Silos.RemoteServerType.Fields.REMOTESERVERTYPENAME)
        If .RemoteServerID IsNot Nothing Then .ServerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERTYPEID)
        If .RemoteServerID IsNot Nothing Then .UNCFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.UNCFOLDER)
        If .RemoteServerID IsNot Nothing Then .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.RemoteServer.Fields.USERNAME)

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
      ' Once Main_Save gives a new server an ID, the subtitle switches from "New Remote Server" to
      ' the admin name box text.
      Return If(_cfg.Fields.RemoteServerID.HasValue, _cfg.Fields.AdminNameTextBox.Value, "New Remote Server")
    End Function

    ''' <summary>
    ''' Any collected messages are shown in one box, joined by CR LF. The save goes ahead only when
    ''' the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        'save fail if error messages exist
        Return errMessages.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' The current ID goes with the field values, so a new server sends Nothing. The port box
        ' value is converted with CType to Integer?.
        Dim result As ProcResult =
          RENNONOR.DataLayer.RemoteServer.Save(
            .RemoteServerID,
            .AdminNameTextBox.Value,
            .ServerTypeIDComboBox.SelectedValue,
            .ServerNameTextBox.Value,
            CType(.PortTextBox.Value, Integer?),
            .UserNameTextBox.Value,
            .LoginPasswordTextBox.Value,
            .DisplayNameTextBox.Value,
            .EmailSignatureTextBox.Value,
            .IsSecureCheckBox.IsChecked,
            .RootFolderTextBox.Value,
            .UNCFolderTextBox.Value)

        If result.Success Then
          ' Storing the returned ID makes later refreshes and the subtitle treat the screen as an
          ' existing server.
          .RemoteServerID = result.ReturnValue
          IsDirty = False
        Else
          ' Only failures that are not validation failures are logged, but every failure shows its
          ' user message.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' Copied to the configuration whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

  End Class
End Namespace
