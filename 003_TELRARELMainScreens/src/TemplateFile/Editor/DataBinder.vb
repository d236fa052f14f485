' Fills the editor's fields from one template file record and writes them back through the data
' layer. RefreshControls resets the fields on the first refresh and takes the id from the spawn
' parameters. It then loads the record into SCREENDATA.CacheItem and copies its values into the
' controls while WFSV events are suppressed. A missing id means a new record: no cache item is
' kept and the fields stay blank. Main_Save sends the fields to RENNONOR.DataLayer and, on
' success, keeps the returned id in the fields so that later refreshes load the saved record.
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace TemplateFile.Editor
  ''' <summary>
  ''' Moves one template file record between the data layer and the screen fields and sends saves.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after every refresh and every successful save; nothing in this class sets it to
    ''' True.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Private Sub LoadScreenData()
      With _cfg.Fields
        ' With no id the editor is adding a record, so nothing is fetched and any earlier cache
        ' item is dropped.
        If .TemplateFileID.HasValue Then
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.TemplateFile.Get(.TemplateFileID)
          ' Both a failed read and a read that does not return exactly one row throw.
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
          ' Kept in the SCREENDATA module, whose IsValid drops it once its cache entry is gone or
          ' expired.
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

        ' Only before the screen is initialised are the fields wiped and the id taken from the
        ' spawn parameters; later refreshes keep the id already in the fields, which Main_Save
        ' replaces after a save.
        If Not _cfg.IsInitialised Then
          .TemplateFileID = Nothing
          .FileRefID = Nothing
          .TemplateNameTextBox.Value = Nothing
          .TemplateDescTextBox.Value = Nothing
          .FileRefFullNameTextBox.Value = Nothing
          .TemplateFileID = _cfg.SpawnParameters.TemplateFileID
        End If

        'load screen data
        LoadScreenData()
        ' When the screen is flagged to abort, events are switched back on and the controls are
        ' left as they were.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        'populate controls
        If .TemplateFileID IsNot Nothing Then .FileRefID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TemplateFile.Fields.FILEREFID)
        If .TemplateFileID IsNot Nothing Then .TemplateNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TemplateFile.Fields.TEMPLATENAME)
        If .TemplateFileID IsNot Nothing Then .TemplateDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TemplateFile.Fields.TEMPLATEDESC)
        If .TemplateFileID IsNot Nothing Then .FileRefFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TemplateFile.Fields.FILEREFFULLNAME)

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        ' Values just loaded from the record count as unchanged.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
      ' The name comes from the text box, not the cache item, so the sub title follows unsaved
      ' edits to it.
      Return If(_cfg.Fields.TemplateFileID.HasValue, _cfg.Fields.TemplateNameTextBox.Value, "New Template File")
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        ' Chr(13) & Chr(10) is CR LF, so every collected message sits on its own line in one box.
        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        'save fail if error messages exist
        Return errMessages.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' The id is Nothing for a new record; FileRefID comes from the field, not from a text box.
        Dim result As ProcResult =
          RENNONOR.DataLayer.TemplateFile.Save(.FileRefID, .TemplateDescTextBox.Value, .TemplateFileID, .TemplateNameTextBox.Value)

        If result.Success Then
          ' For a new record this gives the fields an id, so the next refresh loads the saved row
          ' and the sub title shows its name.
          .TemplateFileID = result.ReturnValue
          IsDirty = False
        Else
          ' Validation failures are only shown to the user; any other failure is also logged
          ' before being shown.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' Recorded after every save attempt, successful or not.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

  End Class
End Namespace
