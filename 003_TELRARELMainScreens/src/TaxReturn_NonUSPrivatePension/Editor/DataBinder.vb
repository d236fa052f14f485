Imports CS = RalnoRo
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSPrivatePension.Editor

  ''' <summary>
  ''' Moves record data between the shared SCREENDATA cache and the Fields controls, and tracks
  ''' unsaved user changes through IsDirty.
  ''' </summary>
  Public Class DataBinder

#Region "Properties"

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' With a TaxReturnID this loads the record, otherwise it clears the cache. Either failure
    ''' below throws, so callers never read a partly loaded item.
    ''' </summary>
    Private Sub LoadScreenData()
      ' Mimics the html Form Fields
      With _cfg.Fields

        If .TaxReturnID IsNot Nothing Then
          ' in edit mode - Load the record's data

          Dim item As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.Get(.TaxReturnID, Nothing)

          If item.Success = False Then
            ' no data - don't suppress an abort
            Throw New Structures.ScreenDataException(item, False, False)
          End If

          ' A load that succeeds is still rejected when IsSingleRow is False, because every later
          ' read uses GetSingleValue.
          If item.IsSingleRow = False Then
            Throw New Structures.ScreenDataException(item, True, False)
          End If

          SCREENDATA.CacheItem = item

        Else
          ' in add mode - return empty data
          SCREENDATA.CacheItem = Nothing
        End If

      End With
    End Sub

  Public Sub RefreshControls()

      With _cfg.Fields

        ' Events stay suppressed while controls are filled, so the TextChanged and
        ' SelectedValueChanged handlers do not react to values set here. It is set back to False
        ' however this method ends.
        WFSV.IsSuppressEvents = True
        Try

        ' IMPORTANT: Set control values once only at the beginning
        '            The SpawnParameters values carryover after search save.
        If _cfg.IsInitialised = False Then
          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .VersionNo = Nothing
          .NonUSPrivatePensionNotesTextBox.Value = Nothing
          .NonUSPrivatePensionYNAnswerIDComboBox.SelectedValue = Nothing
          ' This is taken from the spawn parameters only on first initialisation. Later refreshes
          ' keep the ID that Main_Save wrote back.
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        Call LoadScreenData()

        ' check if loading of screen data requires this screen to close
        If _cfg.IsAbortAndClose = True Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each read is guarded because in add mode CacheItem is Nothing.
        If .TaxReturnID Is Nothing = False Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.CLIENTID, True)
        If .TaxReturnID Is Nothing = False Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID Is Nothing = False Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If .TaxReturnID Is Nothing = False Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.VERSIONNO, True)

        If .TaxReturnID Is Nothing = False Then .NonUSPrivatePensionNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.NONUSPRIVATEPENSIONNOTES, True)
        ' The answer list is fetched on every refresh in both modes. It has to be bound before the
        ' saved answer is selected further down.
        SCREENDATA.NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If SCREENDATA.NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM.Success = False Then
          Throw New Structures.ScreenDataException(SCREENDATA.NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM, False, False)
        End If
        .NonUSPrivatePensionYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSPrivatePensionYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID Is Nothing = False Then .NonUSPrivatePensionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_NonUSPrivatePension.Fields.NONUSPRIVATEPENSIONYNANSWERID, True)
        WFSV.IsSuppressEvents = False
        ' Cleared last, so values set while loading do not count as user edits.
        IsDirty = False
        Finally
          WFSV.IsSuppressEvents = False
        End Try
      End With
    End Sub

    Public Sub SetControlInitialValues()
      ' Mimics the html Form onInit funcitonality where the initial
      ' domain displayed on screen is set.
    End Sub

    ''' <summary>
    ''' Performs screen level validation against entire screen before save
    ''' </summary>
    ''' <returns></returns>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim lstErrors As New List(Of String)

        ' Errors are joined one per line into a single message box.
        If lstErrors.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, lstErrors), False)
        End If

        Return (lstErrors.Count = 0)
      End With
    End Function

    ''' <summary>
    ''' Performs controls level validation then saves the screen data
    ''' </summary>
    ''' <returns>True when the save is successful</returns>
    Public Function Main_Save() As Boolean
      With _cfg.Fields

        Dim result As DAL.Framework.ProcResult

        ' In add mode TaxReturnID is still Nothing here.
        result = RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.Save(
                                                          .TaxReturnID,
                                                          .NonUSPrivatePensionYNAnswerIDComboBox.SelectedValue,
                                                          .NonUSPrivatePensionNotesTextBox.Value,
                                                          Nothing,
                                                          Nothing
                                                      )

        ' if the save was successful, load the values that are generated on save
        If result.Success = True Then
          ' After a first save in add mode this sets the ID, so the next RefreshControls loads the
          ' stored record instead of clearing the cache.
          .TaxReturnID = result.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation failures are logged. Validation failures only
          ' show the message to the user.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSPrivatePension\TaxReturn_NonUSPrivatePension.Editor\DataBinder.vb", "Main_Save")
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' This is recorded on failure as well as on success.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

#End Region

  End Class

End Namespace
