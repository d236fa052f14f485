' Moves data between the shared screen data and the editor fields. It fetches the tax return row
' and the yes/no answer list, fills the fields and combo box from them, and writes the chosen
' answer back on save. Configuration.Refresh calls RefreshControls on first show, when IsDirty is
' set, or when the data is invalid. A successful Main_Save stores the returned ID and clears
' IsDirty.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxReturn_USCapitalGainNonProperty.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#Region "Screen Data"

    ''' <summary>
    ''' With a TaxReturnID, the row must load and be a single row, otherwise a ScreenDataException
    ''' is thrown for Configuration to turn into an abort. Without an ID, the cached row is cleared.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxReturnID.HasValue Then
          Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.Get(.TaxReturnID, Nothing)
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

#End Region

#Region "Refresh Controls"

    Public Sub RefreshControls()

      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' Only the first load resets every field and takes the ID from the spawn parameters. Later
        ' refreshes keep the current ID, such as one stored by Main_Save.
        If _cfg.IsInitialised = False Then

          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .USCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue = Nothing

          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If
        LoadScreenData()

        ' Events are turned back on before leaving, so an abort does not leave event handling
        ' suppressed.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' These values are read only when a record exists. Otherwise they keep what they already
        ' hold, which on first load are the reset values Nothing and False.
        If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Common.DAL.Silos.TaxReturn_USCapitalGainNonProperty.Fields.CLIENTID, True)

        If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_USCapitalGainNonProperty.Fields.ISNOTVALIDNATIONALITY, True)

        If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_USCapitalGainNonProperty.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        SCREENDATA.USCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.USCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.USCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM, False, False)
        End If
        ' The list is bound first, with the ID as value and the name as display text, so the saved
        ' answer ID can then be selected from it.
        .USCapitalGainNonPropertyYNAnswerIDComboBox.Initialize(SCREENDATA.USCapitalGainNonPropertyYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID.HasValue Then .USCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Common.DAL.Silos.TaxReturn_USCapitalGainNonProperty.Fields.USCAPITALGAINNONPROPERTYYNANSWERID, True)

        WFSV.IsSuppressEvents = False
        IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Main Save"

    ''' <summary>
    ''' Joins any collected missing-field messages with line breaks into one message box, and
    ''' returns True only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim missingText As New List(Of String)

        If missingText.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, missingText), False)
        End If

        Return (missingText.Count = 0)

      End With

    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.Save(.TaxReturnID, .USCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

        ' Storing the returned ID means the next refresh loads the saved row.
        If result.Success Then
          .TaxReturnID = result.ReturnValue
          IsDirty = False

        Else

          ' Only non-validation failures are logged, while the user sees the error message in both
          ' cases.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

        End If

        ' Copied on success and failure alike, so the configuration reflects the latest save
        ' attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success

      End With

    End Function

#End Region

#Region "Keys"
#End Region

  End Class
End Namespace
