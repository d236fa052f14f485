' Moves data between the cache, the data layer and the editor controls. RefreshControls fills the
' client selector and both tax year lists with events suppressed, Main_PreSave gathers validation
' messages, and Main_Save runs the copy and records the new project ID. It reads and writes the
' shared Fields and configuration flags, and uses the SCREENDATA module for cached rows.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Core
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo
Imports RalnoRo.Business
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Main.Helpers
Imports TELRAREL.Main.Helpers.Extensions.ControlExtensions

Namespace Project_Copy.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    Private Sub LoadScreenData()

    End Sub

    Public Sub RefreshControls()

        Dim fields = _cfg.Fields

        ' Event suppression stays on while the controls are filled; the Finally block switches it
        ' off again even when a ScreenDataException is thrown.
        WFSV.IsSuppressEvents = True
        Try

        If Not _cfg.IsInitialised Then
            fields.ProjectID = Nothing
            fields.ClientID = Nothing
            fields.CopyFromTaxYearComboBox.SelectedValue = Nothing
            fields.CopyToTaxYearComboBox.SelectedValue = Nothing
        End If

        LoadScreenData()
        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        ' With a project, the client comes from the cached project row; without one, only the
        ' first refresh takes the spawn parameter. For example, ProjectID Nothing and
        ' IsInitialised False gives SpawnParameters.ClientID, while IsInitialised True keeps the
        ' current ClientID.
        If fields.ProjectID IsNot Nothing Then
            fields.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Project.Fields.CLIENTID, True)
        End If
        If fields.ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
            fields.ClientID = _cfg.SpawnParameters.ClientID
        End If
        ClientIDSelector_SetDisplayValue()

        ' Each list loads calendar years into its own cache item so SCREENDATA.IsValid can check
        ' them separately; CALENDARYEAR serves as both display and value member.
        SCREENDATA.CopyFromTaxYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
        If Not SCREENDATA.CopyFromTaxYearComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CopyFromTaxYearComboBox_CACHEITEM, False, False)
        fields.CopyFromTaxYearComboBox.Initialize(SCREENDATA.CopyFromTaxYearComboBox_CACHEITEM.Data, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR)
        ' Only an existing project preselects its stored from-year.
        If fields.ProjectID IsNot Nothing Then fields.CopyFromTaxYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Project.Fields.TAXYEARFROM, True)

        SCREENDATA.CopyToTaxYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
        If Not SCREENDATA.CopyToTaxYearComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CopyToTaxYearComboBox_CACHEITEM, False, False)
        fields.CopyToTaxYearComboBox.Initialize(SCREENDATA.CopyToTaxYearComboBox_CACHEITEM.Data, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR)
        If fields.ProjectID IsNot Nothing Then fields.CopyToTaxYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Project.Fields.TAXYEARTO, True)

        WFSV.IsSuppressEvents = False
        ' The values above were set by code, so the screen starts clean.
        Me.IsDirty = False
        Finally
            WFSV.IsSuppressEvents = False
        End Try

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#Region " Setting Combobox Display Values "

    ''' <summary>
    ''' Turns ClientID into the client name shown in the selector; no ID or no matching row clears
    ''' the text, and a failed lookup throws.
    ''' </summary>
    Public Sub ClientIDSelector_SetDisplayValue()

        With _cfg.Fields

            If .ClientID IsNot Nothing Then
                Dim cr = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, False)
                If Not cr.Success Then Throw New Common.Structures.ScreenDataException(cr, False, False)
                If Not cr.IsEmpty Then
                    .ClientIDSelector.Value = cr.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME)
                Else
                    .ClientIDSelector.Value = Nothing
                End If
            Else
                .ClientIDSelector.Value = Nothing
            End If

        End With

    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when no messages were collected; otherwise they are shown together in one
    ''' box, one per line.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim fields = _cfg.Fields

        Dim err As New List(Of String)
        If err.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, err), False)

        Return err.Count = 0

    End Function

    Public Function Main_Save() As Boolean

        Dim fields = _cfg.Fields

        Dim ret = RENNONOR.DataLayer.Project_Copy.Execute(fields.ClientID, fields.CopyFromTaxYearComboBox.SelectedValue,
                                                      fields.CopyToTaxYearComboBox.SelectedValue)

        ' A returned project ID moves later refreshes onto the existing-project branch, which
        ' reads client and years from the cached row.
        If ret.Success Then
            fields.ProjectID = ret.ReturnValue
            Me.IsDirty = False
        Else
            ' Only non-validation failures are logged, but every failure shows the user message.
            If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)
            MessageBoxHelper.ShowOK(ret.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = ret.HasRowVersionValidation

        Return ret.Success

    End Function
End Class
End Namespace
