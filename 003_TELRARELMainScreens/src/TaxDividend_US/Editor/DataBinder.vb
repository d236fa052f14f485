' Moves data between the data layer and the editor's fields. RefreshControls loads the saved
' dividend when an ID is known, fills the inputs from it, loads the TSJ type list and, when
' adding, takes the return's spouse flag, final status and version from TaxReturn_Simple.
' Main_PreSave checks minimum values, Main_Save writes the row and keeps the returned ID, and
' Delete removes the row. IsDirty is cleared after each refresh and successful save, and
' Configuration.Refresh reads it to decide whether to reload.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports TELRAREL.Main.Screens.TaxDividend_US.Editor
Imports System.Collections.Generic

Namespace TaxDividend_US.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

        _cfg = configuration
        _IsDirty = False

    End Sub

    ''' <summary>
    ''' With an ID the record must load and hold exactly one row, or a ScreenDataException is
    ''' thrown, with different flags for a failed load and a row-count mismatch; without an ID the
    ''' cached record is cleared.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields


            If .TaxDividendID IsNot Nothing Then
                Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxDividend.Get(.TaxDividendID, Nothing)
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed while controls are filled and are restored both at the end
            ' and on the early abort exit.
            WFSV.IsSuppressEvents = True

            ' Only on the first load is every field cleared and the ID taken from SpawnParameters;
            ' later refreshes keep the current ID, such as one stored by Main_Save.
            If Not _cfg.IsInitialised Then

                .ClientID = Nothing
                .HasProformaData = False
                .TaxDividendID = Nothing
                .TaxReturnID = Nothing

                .DividendAmtTextBox.Value = Nothing
                .PayerNameTextBox.Value = Nothing
                .TaxAmtTextBox.Value = Nothing
                .TSJTypeIDComboBox.SelectedValue = Nothing
                .InclSpouse_IsNo = False
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing

                .TaxDividendID = _cfg.SpawnParameters.TaxDividendID

            End If


            Me.LoadScreenData()
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            ' Each value is read from the cached record only when editing an existing dividend; in
            ' add mode the inputs keep their cleared values.
            If .TaxDividendID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxDividend.Fields.CLIENTID)
            If .TaxDividendID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxDividend.Fields.HASPROFORMADATA)
            If .TaxDividendID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxDividend.Fields.TAXRETURNID)

            ' A new dividend gets its tax return from SpawnParameters, and only on the first load.
            If .TaxDividendID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            If .TaxDividendID IsNot Nothing Then .DividendAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxDividend.Fields.DIVIDENDAMT)
            If .TaxDividendID IsNot Nothing Then .PayerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxDividend.Fields.PAYERNAME)
            If .TaxDividendID IsNot Nothing Then .TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxDividend.Fields.TAXAMT)

            ' The type list is fetched again on every refresh and bound before SelectedValue is
            ' set, so the saved type is in the list when it is selected.
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get()
            If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
            .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)

            If .TaxDividendID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxDividend.Fields.TSJTYPEID)
            If .TaxDividendID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxDividend.Fields.INCLSPOUSE_ISNO)

            ' When adding to a known return, the spouse flag, final status and VersionNo come from
            ' TaxReturn_Simple, with a separate Get call for each of the three values.
            If .TaxDividendID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                    .InclSpouse_IsNo = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID), CacheItem).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)
            End If

            If .TaxDividendID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxDividend.Fields.TAXRETURNSTATUSID_ISFINAL)

            If .TaxDividendID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID), CacheItem).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
            End If

            If .TaxDividendID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxDividend.Fields.VERSIONNO)

            If .TaxDividendID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                    .VersionNo = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID), CacheItem).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO)
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#Region "... Main               ..."

    ''' <summary>
    ''' Collects every failing check and shows them together in one box, joined by newlines; an
    ''' empty amount passes. Example: a dividend of -5 with MinValue 0 adds one message and returns
    ''' False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With Me._cfg.Fields

            Dim errmsg As New List(Of String)

                If .DividendAmtTextBox.Value IsNot Nothing AndAlso .DividendAmtTextBox.Value < .DividendAmtTextBox.MinValue Then
                    errmsg.Add($"* Dividend Amt (USD) is less than the minimum value ({.DividendAmtTextBox.MinValue})")
                End If

                If .TaxAmtTextBox.Value IsNot Nothing AndAlso .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then
                    errmsg.Add($"* Tax Withheld (optional) is less than the minimum value ({.TaxAmtTextBox.MinValue})")
                End If


            If errmsg.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errmsg), False)
                Return False
            Else
                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' TaxDividendID is Nothing for a new row; on success the ReturnValue becomes the ID, so a
    ''' later save or delete targets that row.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With Me._cfg.Fields

                Dim procResult = RENNONOR.DataLayer.TaxDividend_US.Save(.TaxDividendID, _
                                            .TaxReturnID, _
                                            .PayerNameTextBox.Value, _
                                            .TSJTypeIDComboBox.SelectedValue, _
                                            .DividendAmtTextBox.Value, _
                                            .TaxAmtTextBox.Value)

            If procResult.Success Then

                .TaxDividendID = procResult.ReturnValue
                IsDirty = False

            Else

                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(), False)

            End If

            ' Recorded whether or not the save succeeded.
            Me._cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success

        End With

    End Function

    ''' <summary>
    ''' The result is returned through the function name; on failure the user message is shown and
    ''' only results where IsNotValidation holds are logged.
    ''' </summary>
    Public Function Delete() As Boolean

        With _cfg.Fields

            Dim procResult = RENNONOR.DataLayer.TaxDividend.Delete(.TaxDividendID)
            If procResult.Success Then
                Delete = True
            Else
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage, False)
                Delete = False
            End If

        End With

    End Function

#End Region

End Class
End Namespace
