' Loads one health tax-return row and the yes/no answer list into the SCREENDATA caches, binds
' them to the screen's fields, and saves the chosen answer back. RefreshControls clears the fields
' on the first pass and takes TaxReturnID from the spawn parameters. It then calls LoadScreenData
' and copies the cached row's values into Fields. Event suppression is on for the whole refresh
' and is turned off on every exit: the early abort, a rethrown error and the normal end. Main_Save
' writes through the data layer and keeps the returned ID, so later saves use that row.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_Health.Editor
Public Class DataBinder
    ''' <summary>
    ''' Shared screen configuration, which supplies Fields, SpawnParameters and the IsInitialised
    ''' and IsAbortAndClose flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

#Region "Constructor and Destructors"
    Public Sub New(configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub
#End Region

#Region "Load and Refresh options"
    ''' <summary>
    ''' Load in all the cacheitems in one bulk 
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TaxReturnID IsNot Nothing Then
                ' A missing row, or more than one row, is treated as an error: the second
                ' ScreenDataException flag is False for a failed load and True for a result that
                ' is not a single row.
                Dim loadedItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_Health.Get(.TaxReturnID, Nothing)
                If Not loadedItem.Success Then Throw New ScreenDataException(loadedItem, False, False)
                If Not loadedItem.IsSingleRow Then Throw New ScreenDataException(loadedItem, True, False)
                SCREENDATA.CacheItem = loadedItem
            Else
                ' Without an ID the cache is cleared, so values from an earlier record can't be
                ' bound to a new one.
                SCREENDATA.CacheItem = Nothing
            End If


        End With

    End Sub

    Public Sub RefreshControls()


        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try



            'If this is the first time through the load.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .HealthYNAnswerIDComboBox.SelectedValue = Nothing
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If  'IsInitialised


            LoadScreenData()

            ' IsDirty is left untouched on this path.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            ' With TaxReturnID Nothing, these three fields keep their first-pass values (Nothing,
            ' False, False).
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Health.Fields.CLIENTID, True)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Health.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Health.Fields.TAXRETURNSTATUSID_ISFINAL, True)


            ' The answer list is fetched again on every refresh.
            SCREENDATA.HealthYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.HealthYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.HealthYNAnswerIDComboBox_CACHEITEM, False, False)
            .HealthYNAnswerIDComboBox.Initialize(SCREENDATA.HealthYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

            ' The answer is set after Initialize, so the stored ID is matched against the freshly
            ' loaded list.
            If .TaxReturnID IsNot Nothing Then .HealthYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Health.Fields.HEALTHYNANSWERID, True)
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try


            WFSV.IsSuppressEvents = False
            ' Loaded values count as unchanged.
            Me.IsDirty = False
        End With


    End Sub
    Public Sub SetControlInitialValues()

        'Use this sub to set control values to a static condition before they would get loaded in the Load_This routine
        'This code will run before RefreshControls

    End Sub
#End Region

#Region "Main Save and Delete"
    ''' <summary>
    ''' Returns True when the error list is empty; any errors are joined with CRLF and shown in one
    ''' message box.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim ErrorList As New List(Of String)

            'Start the error list and return false if any errors were found

            If ErrorList.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorList), False)
            End If

            Return ErrorList.Count = 0
        End With

    End Function

    ''' <summary>
    ''' A TaxReturnID of Nothing is passed through as is. On success the ReturnValue becomes
    ''' TaxReturnID, so a second save targets the same row.
    ''' </summary>
    Public Function Main_Save() As Boolean

        Dim ProcReturn As Common.DAL.Framework.ProcResult

        With _cfg.Fields

            ProcReturn = RENNONOR.DataLayer.TaxReturn_Health.Save(.TaxReturnID, .HealthYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
            If ProcReturn.Success Then
                .TaxReturnID = ProcReturn.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but every failure is shown to the user.
                If ProcReturn.IsNotValidation Then LogScreenProcResultError(ProcReturn)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ProcReturn.UserErrorMessage(Nothing, Nothing), False)
            End If


            ' The row-version flag is copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = ProcReturn.HasRowVersionValidation
            Return ProcReturn.Success
        End With

    End Function
#End Region

End Class
End Namespace
