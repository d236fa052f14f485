' Loads and saves the US student loan interest screen. RefreshControls resets the fields on first
' use, has LoadScreenData put the tax return row into the shared SCREENDATA module, copies its
' values into Fields and fills the yes/no combo from a separate lookup fetch. Event suppression is
' on while controls are filled, and IsDirty is cleared afterwards. Main_PreSave is meant to run
' before Main_Save, which writes the returned ID back so a new record becomes an existing one.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_USStudentLoan.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared configuration that supplies the Fields, spawn parameters and the abort,
        ''' initialised and row-version flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared on construction, after each refresh and after a successful save.
        ''' </summary>
        Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        Private Sub LoadScreenData()

            Dim f As Fields = _cfg.Fields

            ' With no TaxReturnID nothing is fetched and the cache is set to Nothing, which is why
            ' every later read of CacheItem checks the same ID first.
            If f.TaxReturnID IsNot Nothing Then
                Dim oSCREENDATA As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_USStudentLoan.Get(f.TaxReturnID, Nothing)
                ' A failed fetch and a fetch that did not return exactly one row raise the same
                ' exception type, told apart by the second argument.
                If Not oSCREENDATA.Success Then
                    Throw New ScreenDataException(oSCREENDATA, False, False)
                ElseIf Not oSCREENDATA.IsSingleRow Then
                    Throw New ScreenDataException(oSCREENDATA, True, False) ' No row returned
                End If
                SCREENDATA.CacheItem = oSCREENDATA
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End Sub

        Sub RefreshControls()

            Dim f As Fields = _cfg.Fields

            WFSV.IsSuppressEvents = True

            ' Only before the configuration is initialised are the values reset and the ID taken
            ' from the spawn parameters; later refreshes keep the current TaxReturnID, such as one
            ' set by Main_Save.
            If Not _cfg.IsInitialised Then
                f.ClientID = Nothing
                f.IsNotValidNationality = False
                f.TaxReturnID = Nothing
                f.TaxReturnStatusID_IsFinal = False
                f.USStudentLoanYNAnswerIDComboBox.SelectedValue = Nothing
                f.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            ' This early exit must also lift event suppression, as the end of the method does.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' ClientID is read as nullable Integer, while the two flags are read as Boolean.
            If f.TaxReturnID IsNot Nothing Then f.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USStudentLoan.Fields.CLIENTID, True)
            If f.TaxReturnID IsNot Nothing Then f.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USStudentLoan.Fields.ISNOTVALIDNATIONALITY, True)
            If f.TaxReturnID IsNot Nothing Then f.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USStudentLoan.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            ' The lookup is fetched on every refresh, whether or not there is a TaxReturnID, so
            ' the combo has items for a new record too.
            SCREENDATA.USStudentLoanYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.USStudentLoanYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.USStudentLoanYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            f.USStudentLoanYNAnswerIDComboBox.Initialize(SCREENDATA.USStudentLoanYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            ' Must follow Initialize, since the stored answer ID is selected from the items loaded
            ' there.
            If f.TaxReturnID IsNot Nothing Then f.USStudentLoanYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USStudentLoan.Fields.USSTUDENTLOANYNANSWERID, True)


            WFSV.IsSuppressEvents = False
            IsDirty = False

        End Sub

        Sub SetControlInitialValues()
        End Sub

        Function Main_PreSave() As Boolean
            Dim f As Fields = _cfg.Fields
            ' Issue messages are joined with CRLF into one message box, and the save goes ahead
            ' only when the list is empty.
            Dim cIssue As New List(Of String)()
            If cIssue.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, cIssue), False)
            End If
            Return cIssue.Count = 0
        End Function

        Function Main_Save() As Boolean
            Dim f As Fields = _cfg.Fields
            ' Passes the current TaxReturnID, which is Nothing for a new record, along with the
            ' selected answer.
            Dim oProcResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_USStudentLoan.Save(f.TaxReturnID, f.USStudentLoanYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
            If oProcResult.Success Then
                f.TaxReturnID = oProcResult.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, but every failure
                ' shows its user message.
                If oProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(oProcResult)
                MessageBoxHelper.ShowOK(oProcResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = oProcResult.HasRowVersionValidation
            Return oProcResult.Success
        End Function

    End Class

End Namespace
