' Loads one SIPP tax return row and the yes/no answer list into the editor's fields, and writes
' edits back. RefreshControls resets the fields on first load and calls LoadScreenData to fill
' SCREENDATA.CacheItem. It then copies the row's columns into the fields and fills the combo box,
' with WFSV event suppression on so the change handlers stay silent. Main_PreSave currently
' collects no messages, so it always passes. Main_Save stores the returned ID and clears IsDirty.
Imports RalnoRo
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxReturn_SIPP.Editor
Public Class DataBinder
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared after every completed refresh and after each successful save.
  ''' </summary>
  Public Property IsDirty As Boolean = False
    
  Public Sub New(configuration As Configuration)
    Me._cfg = configuration
    Me.IsDirty = False

  End Sub

  
  ''' <summary>
  ''' A null TaxReturnID means a new record, so the cache is emptied instead of fetched. A failed
  ''' call and a result that is not exactly one row both throw ScreenDataException, differing only
  ''' in the second flag.
  ''' </summary>
  Private Sub LoadScreenData()
    with _cfg.Fields
    
      if .TaxReturnID IsNot Nothing 
        Dim result = DataLayer.TaxReturn_SIPP.Get(.TaxReturnID, Nothing)
        If Not result.Success Then Throw New Structures.ScreenDataException(result, False, False)
        If Not result.IsSingleRow Then Throw  New Structures.ScreenDataException(result, true, False)

        SCREENDATA.CacheItem = result
      Else
        SCREENDATA.CacheItem = nothing
      End If
    End with
  end Sub

  
  Public Sub RefreshControls () 
    With _cfg.Fields
      ' Suppression prevents programmatic assignments from firing the handlers Controller wired.
      ' The early return and the Catch both switch it off again, so a failure cannot leave events
      ' muted.
      WFSV.IsSuppressEvents = true
      Try
      ' Only on first load are the fields reset and TaxReturnID taken from the spawn parameters.
      ' Later refreshes keep the current ID, such as one set by Main_Save.
      If not _cfg.IsInitialised Then
        .ClientID = Nothing
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .VersionNo = Nothing
        .SIPPNotesTextBox.value = Nothing
        .SIPPYNAnswerIDComboBox.SelectedValue = Nothing
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If
      LoadScreenData()
      ' Returns before any control is filled, leaving IsDirty unchanged.
      If _cfg.IsAbortAndClose then
        WFSV.IsSuppressEvents = false
        Return 
      End If

      ' Each column is read only when a row was loaded; for a new record the fields keep their
      ' reset values.
      If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_SIPP.Fields.CLIENTID, True)
      If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_SIPP.Fields.ISNOTVALIDNATIONALITY, True)
      If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_SIPP.Fields.TAXRETURNSTATUSID_ISFINAL, True)
      If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_SIPP.Fields.VERSIONNO, True)
      If .TaxReturnID IsNot Nothing Then .SIPPNotesTextBox.value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_SIPP.Fields.SIPPNOTES, True)

      SCREENDATA.SIPPYNAnswerIDComboBox_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
      If Not SCREENDATA.SIPPYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.SIPPYNAnswerIDComboBox_CACHEITEM, False, False)
      .SIPPYNAnswerIDComboBox.Initialize(SCREENDATA.SIPPYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
      
      If .TaxReturnID IsNot Nothing Then .SIPPYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_SIPP.Fields.SIPPYNANSWERID, True)
      Catch
        WFSV.IsSuppressEvents = false
        Throw
      End Try


      WFSV.IsSuppressEvents = false
      IsDirty = false
    End With
  End Sub
  
  Public Sub SetControlInitialValues() 
    
  End Sub
  
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields    
      Dim ErrMessages As New List(Of String)


  
      if ErrMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, ErrMessages), false)

      Return (ErrMessages.Count = 0)
    End With
  End Function    
  
  Public Function Main_Save() As Boolean
    Dim result As Common.DAL.Framework.ProcResult
    With _cfg.Fields
      ' A Nothing TaxReturnID is saved as a new row. Its ReturnValue then becomes the ID, so the
      ' next save targets the same row.
      result = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.Save(.TaxReturnID, .SIPPYNAnswerIDComboBox.SelectedValue, .SIPPNotesTextBox.Value, Nothing, Nothing)
      if result.Success
        .TaxReturnID = result.ReturnValue
        IsDirty = false
      Else
        ' Only non-validation failures are logged, but every failure is shown to the user.
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_SIPP\TaxReturn_SIPP.Editor\DataBinder.vb", "Main_Save")
        End If
        MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), false)
      End If

      ' Recorded whether or not the save succeeded.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success
    End With
  End Function 
End Class
End Namespace
