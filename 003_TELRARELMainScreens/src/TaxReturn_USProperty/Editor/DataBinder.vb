' Loads one US property tax return record into the editor's controls and writes the edited values
' back through the data layer. RefreshControls settles the TaxReturnID and calls LoadScreenData,
' which puts the record into SCREENDATA.CacheItem. It then fills the text and check fields and
' binds each combo box's lookup list before selecting the stored value, with WFSV.IsSuppressEvents
' held True throughout. Main_PreSave gathers error messages, and Main_Save sends the control
' values to the data layer. Main_Save depends on the TaxReturnID that RefreshControls or an
' earlier save left in the fields.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.AFSV.Types
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USProperty.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Source of Fields (controls and keys), SpawnParameters and the flags this class reads and
    ''' sets; it is fixed at construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Private _IsDirty As Boolean


    ''' <summary>
    ''' Reset to False after a refresh and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean
      Set(value As Boolean)
        _IsDirty = value
      End Set
      Get
        Return _IsDirty
      End Get
    End Property


    ''' <summary>
    ''' Only stores the configuration; no data is read until RefreshControls runs.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      IsDirty = False

      _cfg = configuration

      IsDirty = False

    End Sub

    ''' <summary>
    ''' With a TaxReturnID, the record is fetched and must succeed and be exactly one row, or a
    ''' ScreenDataException is thrown. Without one, CacheItem is Nothing, which marks a new, unsaved
    ''' record.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxReturnID IsNot Nothing Then
          Dim CacheItem = RENNONOR.DataLayer.TaxReturn_USProperty.Get(TaxReturnID:=.TaxReturnID)
          ' Success is checked before row count, so a failed fetch is reported as a data error
          ' rather than as a row-count error.
          If Not CacheItem.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(CacheItem)
          If Not CacheItem.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(CacheItem, isSingleRowDataError:=True)
          SCREENDATA.CacheItem = CacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub


    Public Sub RefreshControls()

      With _cfg.Fields

        ' The Try/Finally resets the flag even when a lookup fetch throws a ScreenDataException.
        WFSV.IsSuppressEvents = True
        Try
        ' On first load every field is blanked so no earlier values show, and the key comes from
        ' the spawn parameters. Once initialised, the current TaxReturnID is kept, so a refresh
        ' reloads the same record.
        If Not _cfg.IsInitialised Then


          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .USPropertyEnergySavingTextTextBox.Value = Nothing
          .USPropertyEnergySavingYNAnswerIDComboBox.SelectedValue = Nothing
          .USPropertyFTBYNAnswerIDComboBox.SelectedValue = Nothing
          .USPropertyPurchaseMonthComboBox.SelectedValue = Nothing
          .USPropertyPurchaseYearComboBox.SelectedValue = Nothing
          .USPropertyYNAnswerIDComboBox.SelectedValue = Nothing

          ' Foreign key SPAWN PARAMETERS MUST BE SET OR CARRIED FORWARD FROM EXISTING SCREEN CONFIGURATION
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        End If
        ' Must follow the key assignment above, because LoadScreenData picks the record by
        ' .TaxReturnID.
        LoadScreenData()
        If _cfg.IsAbortAndClose Then   ' If the screen is aborting the load in LoadScreenData, then stop processing
          WFSV.IsSuppressEvents = False
          Return
        End If
        ' Every read from CacheItem is guarded by TaxReturnID, because CacheItem is Nothing for a
        ' new record. For example, a spawn with no TaxReturnID leaves these fields at the blanks
        ' set above.
        If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.CLIENTID, True)
        If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If .TaxReturnID IsNot Nothing Then .USPropertyEnergySavingTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYENERGYSAVINGTEXT, True)


        ' Each combo box gets its own fetch and cache item, even when the same YNAnswer list is
        ' used. A failed fetch throws before the control is bound.
        SCREENDATA.USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get()
        If Not SCREENDATA.USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM)
        .USPropertyEnergySavingYNAnswerIDComboBox.Initialize(SCREENDATA.USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

        ' SelectedValue is set only after Initialize has bound the list, so the stored ID is
        ' applied to a populated list.
        If .TaxReturnID IsNot Nothing Then .USPropertyEnergySavingYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYENERGYSAVINGYNANSWERID, True)
        SCREENDATA.USPropertyFTBYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get()
        If Not SCREENDATA.USPropertyFTBYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USPropertyFTBYNAnswerIDComboBox_CACHEITEM)
        .USPropertyFTBYNAnswerIDComboBox.Initialize(SCREENDATA.USPropertyFTBYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

        If .TaxReturnID IsNot Nothing Then .USPropertyFTBYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYFTBYNANSWERID, True)
        SCREENDATA.USPropertyPurchaseMonthComboBox_CACHEITEM = RENNONOR.DataLayer.MonthOfYear.Get()
        If Not SCREENDATA.USPropertyPurchaseMonthComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USPropertyPurchaseMonthComboBox_CACHEITEM)
        .USPropertyPurchaseMonthComboBox.Initialize(SCREENDATA.USPropertyPurchaseMonthComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.MonthOfYear.Fields.MONTHOFYEARID, TELRAREL.Common.DAL.Silos.MonthOfYear.Fields.MONTHNAME)

        If .TaxReturnID IsNot Nothing Then .USPropertyPurchaseMonthComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYPURCHASEMONTH, True)
        SCREENDATA.USPropertyPurchaseYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get()
        If Not SCREENDATA.USPropertyPurchaseYearComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USPropertyPurchaseYearComboBox_CACHEITEM)
        ' CALENDARYEAR serves as both value and display field, so the year shown is the value
        ' saved.
        .USPropertyPurchaseYearComboBox.Initialize(SCREENDATA.USPropertyPurchaseYearComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR, TELRAREL.Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR)

        If .TaxReturnID IsNot Nothing Then .USPropertyPurchaseYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYPURCHASEYEAR, True)
        SCREENDATA.USPropertyYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get()
        If Not SCREENDATA.USPropertyYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USPropertyYNAnswerIDComboBox_CACHEITEM)
        .USPropertyYNAnswerIDComboBox.Initialize(SCREENDATA.USPropertyYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

        If .TaxReturnID IsNot Nothing Then .USPropertyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYYNANSWERID, True)

        Finally
          WFSV.IsSuppressEvents = False
        End Try

      End With

      WFSV.IsSuppressEvents = False

      ' Cleared last, so values loaded above are not counted as user edits.
      IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()

    End Sub


    ''' <summary>
    ''' All messages go into one OK box, one per line. True is returned only when the list is empty,
    ''' so the save can go ahead.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim Errors As New List(Of String)

        If Errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, Errors))
        Return Errors.Count = 0

      End With

    End Function


    ''' <summary>
    ''' A new record goes in with a TaxReturnID of Nothing. The returned key is then stored, so the
    ''' next save targets the same row.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields
        Dim ProcResult = RENNONOR.DataLayer.TaxReturn_USProperty.Save(TaxReturnID:=.TaxReturnID,
            USPropertyEnergySavingText:=.USPropertyEnergySavingTextTextBox.Value,
            USPropertyEnergySavingYNAnswerID:=.USPropertyEnergySavingYNAnswerIDComboBox.SelectedValue,
            USPropertyFTBYNAnswerID:=.USPropertyFTBYNAnswerIDComboBox.SelectedValue,
            USPropertyPurchaseMonth:=.USPropertyPurchaseMonthComboBox.SelectedValue,
            USPropertyPurchaseYear:=.USPropertyPurchaseYearComboBox.SelectedValue,
            USPropertyYNAnswerID:=.USPropertyYNAnswerIDComboBox.SelectedValue
          )
        If ProcResult.Success Then
          .TaxReturnID = ProcResult.ReturnValue
          IsDirty = False

        ElseIf ProcResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(ProcResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USProperty\TaxReturn_USProperty.Editor\DataBinder.vb", "Main_Save")
          MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
        Else
          MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
        End If

        ' Copied on every outcome, so the configuration reflects the latest save attempt, failed
        ' or not.
        _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

        Return ProcResult.Success

      End With

    End Function


  End Class


End Namespace
