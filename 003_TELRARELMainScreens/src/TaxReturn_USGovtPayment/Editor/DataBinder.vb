Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USGovtPayment

Namespace TaxReturn_USGovtPayment.Editor
''' <summary>
''' Moves data between the screen cache, the Fields values and the data layer, and saves the answer.
''' </summary>
Public Class DataBinder

#Region " Class Level Variables "
  Private ReadOnly _cfg As Configuration
#End Region

#Region " Public Properties "

#Region " Public Property IsDirty as Boolean "
    ''' <summary>
    ''' Sets the dirty flag, which is used to refresh the screen
    ''' </summary>
    Private _IsDirty As Boolean
    ''' <summary>
    ''' True makes the next Refresh reload. Cleared after a reload and after a successful save.
    ''' </summary>
    Public Property IsDirty() As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property
#End Region

#End Region

#Region " Public Sub New(ByVal configuration As Configuration) "
    Public Sub New(configuration As Configuration)

      ' no is dirty
      IsDirty = False

      ' the configuration class contains a reference to the screen control and the data caches.
      _cfg = configuration

      ' no dirty data
      IsDirty = False

    End Sub
#End Region

#Region " Private Sub LoadScreenData() "
    ''' <summary>
    ''' Get screen data from para cache, if SpawnClientReference is set.  This used the screen
    ''' FieldsEnum assigned to each control to load from the CacheItem if a row exists within 
    ''' the CacheItem
    ''' </summary>
    Private Sub LoadScreenData()

      ' Data is loaded only when TaxReturnID has a value. Otherwise CacheItem is Nothing, and the
      ' reads in RefreshControls are skipped by their HasValue guards.
      With _cfg.Fields

        ' get screen data if this is an edit screen
        If .TaxReturnID.HasValue Then
          ' get the screen data
          Dim screenCacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_USGovtPayment.Get(.TaxReturnID, Nothing)
          ' check for Sql query exception
          If Not screenCacheItem.Success Then
            ' A failed query is raised as a non-validation error, and CacheItem keeps its previous
            ' value.
            Throw New ScreenDataException(screenCacheItem, isValidation:=False, isCritical:=False)
          ElseIf Not screenCacheItem.IsSingleRow Then
            ' A result with zero or several rows is raised as a validation error, because the
            ' editor expects exactly one row per TaxReturnID.
            Throw New ScreenDataException(screenCacheItem, isValidation:=True, isCritical:=False)
          End If
          ' set initial screen data caching context
          SCREENDATA.CacheItem = screenCacheItem
        Else
          ' not spawned by reference or add new
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub
#End Region

#Region " Public Sub RefreshControls() "
    ''' <summary>
    ''' Refresh the Screen after creation with any spawn parameters values
    ''' </summary>
    Public Sub RefreshControls()

      ' Events stay suppressed while values are set programmatically. Suppression is switched off
      ' again before each normal return.
      With _cfg.Fields

        ' suppress events
        WFSV.IsSuppressEvents = True

        ' if this configuration is being initialised for the first time
        If Not _cfg.IsInitialised Then

          ' set defaults for new screen
          .IsNotValidNationality = False
          ' Defaults apply only before the first ShowScreen completes. TaxReturnID is then taken
          ' from SpawnParameters, and Nothing means there is no saved row to load.
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False

          ' set default value for any radio lists.  Values must be valid or no default is set.
          .USGovtPaymentYNAnswerIDComboBox.SelectedValue = Nothing

          ' Set the TaxReturnID - Parent will pass this
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        ' load screen data
        LoadScreenData()

        ' has a critical error occured
        If _cfg.IsAbortAndClose Then
          ' turn events back on
          WFSV.IsSuppressEvents = False
          ' Returns without setting any control from data once the screen is marked to abort.
          Exit Sub
        End If

        ' set screen properties
        If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USGovtPayment.Fields.ISNOTVALIDNATIONALITY, True)
        ' Both flags are read only when a row was loaded; otherwise they keep the False defaults
        ' set above.
        If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USGovtPayment.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        ' initialise required page CacheItems
        SCREENDATA.USGovtPaymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        ' The Yes/No lookup is loaded on every refresh, whether or not TaxReturnID is set, and a
        ' failure raises a non-validation error.
        If Not SCREENDATA.USGovtPaymentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USGovtPaymentYNAnswerIDComboBox_CACHEITEM, isValidation:=False, isCritical:=False)

        ' first comboboxes called so that values are available for validation when setting lookup table controls
        .USGovtPaymentYNAnswerIDComboBox.Initialize(SCREENDATA.USGovtPaymentYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        ' The saved answer is Integer?, so a null answer leaves the combo with no selection.
        If .TaxReturnID.HasValue Then .USGovtPaymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USGovtPayment.Fields.USGOVTPAYMENTYNANSWERID, True)

        ' turn events back on
        WFSV.IsSuppressEvents = False

        ' set is dirty after controls have been refreshed
        IsDirty = False
      End With

    End Sub
#End Region

#Region " Public Sub SetControlInitialValues() "
    ''' <summary>
    ''' Set the initial values of any controls that are not data bound to the screen cache item
    ''' </summary>
    Public Sub SetControlInitialValues()
      ' nothing
    End Sub
#End Region

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errorMessages As New List(Of String)

        If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)

        Return (errorMessages.Count = 0)
      End With
    End Function

#Region " Public Function Main_Save() As Boolean "
    ''' <summary>
    ''' Save the data
    ''' </summary>
    Public Function Main_Save() As Boolean

      ' key class references
      With _cfg.Fields

        ' save data
        Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_USGovtPayment.Save(.TaxReturnID, .USGovtPaymentYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

        ' On success the returned value becomes TaxReturnID, so a later save targets the same row.
        ' On failure, only non-validation errors are logged, and every failure is shown to the
        ' user.
        If result.Success Then
          ' set screen properties
          .TaxReturnID = result.ReturnValue
          ' no longer dirty for next refresh
          IsDirty = False
        Else
          ' log sql b-tier exception
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

          ' display message box
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' update row version
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        ' The row-version flag is copied above whether or not the save succeeded.
        Return result.Success
      End With

    End Function
#End Region

End Class
End Namespace
