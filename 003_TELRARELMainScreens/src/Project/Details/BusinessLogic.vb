' Drives the project details screen. It handles the screen's buttons, grid buttons, keyboard
' shortcuts and field-change events, and it decides which controls are enabled. Everything goes
' through the Configuration passed to the constructor, which supplies the bound Fields, the
' DataBinder that loads and saves data, Refresh, and the abort-and-close state read by the error
' handlers. Navigation handlers open other screens or modal dialogs through App.MainForm and
' refresh this screen afterwards when the dialog result calls for it. Permissions come in two
' layers: RefreshState sets state-based permissions from a State snapshot of the record, while the
' two RefreshControlPermissions methods set modal permissions that lock the rest of the
' application while Main or ProjectAction edits are unsaved. Saves run through
' MainSaveButton_Click or ProjectActionSaveButton_Click, which recalculate project totals through
' data-layer procedures after writing.
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.Helpers
Imports Base = RalnoRo.WinForms.Controls.Base

Namespace Project.Details
''' <summary>
''' Holds only three pieces of state besides the configuration: the last State snapshot and two
''' dirty flags used to decide when the modal lock must be switched.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' Screen configuration shared by every handler. It is the source of Fields, DataBinder, Refresh
  ''' and the SetAbortAndClose/IsAbortAndClose error state, and it is ReadOnly, so it is set once in
  ''' the constructor and never replaced.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  
'________________________________________________________________________
'(Declared at module level so accessible as BusinessLogic.CurrentState.)
'-------------------------------------- - - - - - - - - - - - - - - - ->
  Private _currentState As State
  
  ''' <summary>
  ''' Returns the snapshot last built by RefreshState through GetState and does not recompute it, so
  ''' it reflects field values as they were at the last RefreshState call.
  ''' </summary>
  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

  Public Sub New(ByVal config As Configuration)
  
    _cfg = config
  End Sub
  
  ''' <summary>
  ''' Any tab switch reloads the whole screen through the configuration, not only the newly selected
  ''' tab.
  ''' </summary>
  Friend Sub TabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    _cfg.Refresh()
  End Sub
  
  Public Sub EDITPROJECTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Opens the project editor as a modal dialog for the current ProjectID and waits for it to
    ' close. The returned ScreenResult carries the dialog result and whether a row-version
    ' validation occurred.
    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Project.Editor.Configuration), New Project.Editor.SpawnParameters With {.ProjectID = _cfg.Fields.ProjectID})
  
    'Refresh this screen only if saved successfully.
    If Not _cfg.DataBinder.IsDirty Then
      ' Two conditions guard the refresh. A screen with unsaved edits is never reloaded, and
      ' otherwise a refresh follows either a non-cancel result or a row-version validation, so a
      ' cancelled dialog that hit a row-version check still reloads.
      If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
    End If
    
  End Sub
  
  Public Sub ADDPROJECTACTIONBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Adds a project action to the current project; the refresh rules match
    ' EDITPROJECTBUTTON_Click.
    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ProjectAction.Editor.Configuration), New ProjectAction.Editor.SpawnParameters With {.ProjectID = _cfg.Fields.ProjectID})
  
    'Refresh this screen only if saved successfully.
    If Not _cfg.DataBinder.IsDirty Then
      If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
    End If
    
  End Sub
  
  Public Sub ADDTIMESHEETBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Adds a timesheet for this client and project with TimesheetTypeID fixed at 1. The refresh
    ' afterwards follows the same dirty and result checks as the other dialog buttons.
    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Timesheet.Editor.Configuration), New Timesheet.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .ProjectID = _cfg.Fields.ProjectID, .TimesheetTypeID = 1})
  
    'Refresh this screen only if saved successfully.
    If Not _cfg.DataBinder.IsDirty Then
      If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
    End If
    
  End Sub
  
  Public Sub ADDPROJECTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Passing only ClientID, with no ProjectID, opens the project editor to create a new project
    ' under the current client.
    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Project.Editor.Configuration), New Project.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
    
    ' The editor's Fields are read for the ProjectID it ended with.
    Dim _fields As Project.Editor.Fields = CType(result.Fields, Project.Editor.Fields)
  
    'Open the new project only if saved successfully.
    If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
      
      ' Navigation needs a ProjectID with a value, so a non-cancelled dialog that produced no ID
      ' opens nothing.
      If _fields.ProjectID.HasValue Then
        ' Configuration and SpawnParameters resolve to this namespace's own types, so the new
        ' project opens in another details screen of this same kind.
        MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.ProjectID = _fields.ProjectID}, False)
      End If
    End If
    
  End Sub
  
  Public Sub VIEWTAXRETURNBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Opens the tax return list filtered to the project's client. Unlike the dialog buttons, this
    ' returns at once and does not refresh this screen.
    App.MainForm.OpenScreen(GetType(TaxReturn.List.Configuration), New TaxReturn.List.SpawnParameters With {.ClientID = _cfg.Fields.ClientID}, False)
      
  End Sub
  
  Public Sub EDITLEGACYPROJECTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Opens the legacy project's details screen, keyed by the LegacyProjectID bound on this
    ' screen.
    App.MainForm.OpenScreen(GetType(LegacyProject.Details.Configuration), New LegacyProject.Details.SpawnParameters With {.LegacyProjectID = _cfg.Fields.LegacyProjectID}, False)
      
  End Sub
  
  Public Sub MAIN_EDITPARENTPROJECTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Opens the parent project in a screen of this same kind. RefreshState disables this button
    ' when the state reports HasNoParentProject.
    App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.ProjectID = _cfg.Fields.ParentProjectID}, False)
      
  End Sub
  
  Public Sub MAIN_EDITCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' Opens the details screen of the client that owns this project.
    App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID}, False)
      
  End Sub
  
  Public Sub CLIENTEXTENSIONTYPE_ADDCLIENTEXTENSIONTYPEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' The new extension type is filtered by this project's ProjectTypeID, and its tax year comes
    ' from CompositeTaxYearTo. The refresh rules match the other dialog buttons.
    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ClientExtensionType.Editor.Configuration), New ClientExtensionType.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .FilterProjectTypeID = _cfg.Fields.ProjectTypeID, .TaxYear = _cfg.Fields.CompositeTaxYearTo})
  
    'Refresh this screen only if saved successfully.
    If Not _cfg.DataBinder.IsDirty Then
      If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
    End If
    
  End Sub
  
  Public Sub DeleteProjectButton_Click(ByVal sender As Object, ByVal e As EventArgs)
  
    Dim screenFields As Fields = _cfg.Fields
      
    ' Confirmation, deletion and closing the screen all happen inside DeleteProject; its Boolean
    ' result is ignored here.
    _cfg.BusinessLogic.DeleteProject()
    
  End Sub
  
  ''' <summary>
  ''' Keyboard shortcuts for the screen. Each handled branch exits at once, so a key press triggers
  ''' at most one shortcut, and keys matching no branch have no effect.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
  
    Try
  
      With _cfg
      
        If e.KeyCode = Keys.F7 Then           'Previous control.
      
          ' Passing False moves backward from the active control, and the F8 branch passes True to
          ' move forward.
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          
          Exit Sub
        ElseIf e.KeyCode = Keys.F8 Then       'Next control.
          
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          
          Exit Sub
        ElseIf e.KeyCode = Keys.F12 Then      'Save.
      
          ' F12 only selects the current tab's save button; it does not click it. Moving focus off
          ' the active editor raises that control's Leave and validation events before the user
          ' presses the button.
          If .Fields.Tabs.SelectedTab = "Main" Then CType(_cfg.Fields.MainSaveButton, System.Windows.Forms.Control).Select()
          If .Fields.Tabs.SelectedTab = "ProjectAction" Then CType(_cfg.Fields.ProjectActionSaveButton, System.Windows.Forms.Control).Select()
          
          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.S Then      'Save.
      
          ' Alt+S selects the save button and then calls the save handler directly. It does so
          ' only when that tab's save button is currently Enabled, so the shortcut cannot save
          ' when the button itself would refuse. The two tab blocks are independent, and
          ' SelectedTab holds one value, so at most one of them fires.
          If CType(.Fields.MainSaveButton, Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then 
            If .Fields.Tabs.SelectedTab = "Main" Then       
              CType(.Fields.MainSaveButton, System.Windows.Forms.Control).Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          End If
          If CType(.Fields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then 
            If .Fields.Tabs.SelectedTab = "ProjectAction" Then       
              CType(.Fields.ProjectActionSaveButton, System.Windows.Forms.Control).Select()
              .BusinessLogic.ProjectActionSaveButton_Click(Nothing, Nothing)
            End If
          End If
                
          Exit Sub
        ElseIf e.KeyCode = Keys.F11 Then      'Close.
        
          ' F11 mirrors F12, moving focus to the current tab's cancel button without clicking it.
          If .Fields.Tabs.SelectedTab = "Main" Then CType(_cfg.Fields.MainCancelButton, System.Windows.Forms.Control).Select()
          If .Fields.Tabs.SelectedTab = "ProjectAction" Then CType(_cfg.Fields.ProjectActionCancelButton, System.Windows.Forms.Control).Select()
          
          Exit Sub
        ElseIf e.Alt And e.KeyCode = Keys.C Then      'Cancel.
      
          ' Alt+C mirrors Alt+S. Both tabs route to the same CancelButton_Click, each gated by the
          ' permission of its own cancel button.
          If CType(.Fields.MainCancelButton, Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then 
            If .Fields.Tabs.SelectedTab = "Main" Then       
              CType(.Fields.MainCancelButton, System.Windows.Forms.Control).Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
          If CType(.Fields.ProjectActionCancelButton, Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then 
            If .Fields.Tabs.SelectedTab = "ProjectAction" Then       
              CType(.Fields.ProjectActionCancelButton, System.Windows.Forms.Control).Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
                
          Exit Sub
        End If
      End With
      
    Catch ex As ScreenDataException
    
      ' A ScreenDataException passes its parameter text and user-facing message into the abort so
      ' they can be reported; any other exception aborts with only the exception object.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    
    Catch ex As Exception
    
      _cfg.SetAbortAndClose(ex)
    
    Finally
    
      ' Finally runs on every exit, including the Exit Sub branches, so an abort flagged anywhere
      ' in the shortcut handling is raised as a critical screen error.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  
  End Sub
  
  ''' <summary>
  ''' Lazily prepares the Project Actions grid. The optional parameters let it be wired as an event
  ''' handler or called with no arguments.
  ''' </summary>
  Public Sub RefreshGrids_ProjectActionTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
  
    ' The grid is initialised at most once, guarded by its IsInitialised flag.
    If Not _cfg.Fields.ProjectActionGrid.IsInitialised Then _cfg.Fields.ProjectActionGrid.Initialise()
    ' Reloads the grid when the screen has not finished initialising, when the grid has unsaved
    ' changes, or when the grid's data object reports itself invalid; otherwise the rows already
    ' loaded are kept.
    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.ProjectActionGrid.IsDirty OrElse (Not ProjectActionGrid_DATA.IsValid()) Then 
      _cfg.DataBinder.Refresh_ProjectActionGrid()
      ' After a reload the grid's dependency permission is set to Enabled, which makes it usable.
      CType(_cfg.Fields.ProjectActionGrid, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
    
  End Sub
  
  ''' <summary>
  ''' Uses the same lazy initialise and conditional reload as RefreshGrids_ProjectActionTab, for the
  ''' Extensions grid.
  ''' </summary>
  Public Sub RefreshGrids_ClientExtensionTypeTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
  
    If Not _cfg.Fields.ClientExtensionTypeGrid.IsInitialised Then _cfg.Fields.ClientExtensionTypeGrid.Initialise()
    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.ClientExtensionTypeGrid.IsDirty OrElse (Not ClientExtensionTypeGrid_DATA.IsValid()) Then 
      _cfg.DataBinder.Refresh_ClientExtensionTypeGrid()
      CType(_cfg.Fields.ClientExtensionTypeGrid, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
    
  End Sub
  
  ''' <summary>
  ''' Uses the same initialise-and-reload pattern for the related projects grid.
  ''' </summary>
  Public Sub RefreshGrids_Project_RelatedTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
  
    If Not _cfg.Fields.Project_RelatedGrid.IsInitialised Then _cfg.Fields.Project_RelatedGrid.Initialise()
    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Project_RelatedGrid.IsDirty OrElse (Not Project_RelatedGrid_DATA.IsValid()) Then 
      _cfg.DataBinder.Refresh_Project_RelatedGrid()
      CType(_cfg.Fields.Project_RelatedGrid, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
    
  End Sub
  
  ''' <summary>
  ''' Uses the same initialise-and-reload pattern for the child projects grid.
  ''' </summary>
  Public Sub RefreshGrids_Project_ChildTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
  
    If Not _cfg.Fields.Project_ChildGrid.IsInitialised Then _cfg.Fields.Project_ChildGrid.Initialise()
    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Project_ChildGrid.IsDirty OrElse (Not Project_ChildGrid_DATA.IsValid()) Then 
      _cfg.DataBinder.Refresh_Project_ChildGrid()
      CType(_cfg.Fields.Project_ChildGrid, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
    
  End Sub
  
  ''' <summary>
  ''' Uses the same initialise-and-reload pattern for the quality assessments grid.
  ''' </summary>
  Public Sub RefreshGrids_ProjectQualityTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
  
    If Not _cfg.Fields.ProjectQualityGrid.IsInitialised Then _cfg.Fields.ProjectQualityGrid.Initialise()
    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.ProjectQualityGrid.IsDirty OrElse (Not ProjectQualityGrid_DATA.IsValid()) Then 
      _cfg.DataBinder.Refresh_ProjectQualityGrid()
      CType(_cfg.Fields.ProjectQualityGrid, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
    
  End Sub
  
  ''' <summary>
  ''' Uses the same initialise-and-reload pattern for the legacy projects grid.
  ''' </summary>
  Public Sub RefreshGrids_LegacyProjectTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
  
    If Not _cfg.Fields.LegacyProjectGrid.IsInitialised Then _cfg.Fields.LegacyProjectGrid.Initialise()
    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.LegacyProjectGrid.IsDirty OrElse (Not LegacyProjectGrid_DATA.IsValid()) Then 
      _cfg.DataBinder.Refresh_LegacyProjectGrid()
      CType(_cfg.Fields.LegacyProjectGrid, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
    
  End Sub
  
  ''' <summary>
  ''' Runs on grid changes and also directly after a delete toggle. It writes
  ''' ProjectActionGrid_RowIsValid into the row's ISVALID column, where ProjectActionGrid_IsValid
  ''' later scans for it, and then recomputes save and cancel availability for the Project Actions
  ''' tab.
  ''' </summary>
  Public Sub ProjectActionGrid_GridChanged(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    
    ' When the row is Nothing, for example when no row is current, the flag update is skipped but
    ' permissions are still refreshed.
    If row IsNot Nothing Then row.Value(Fields.ProjectActionGrid_Columns.COLUMN_ISVALID) = ProjectActionGrid_RowIsValid(row)
  
    ProjectAction_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridChanged, CType(_cfg.Fields.ProjectActionGrid, System.Windows.Forms.Control).Name)
    
  End Sub
  
  Public Sub ProjectActionGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    Select Case buttonName
    
      Case "PROJECTACTIONGRID_VIEWPROJECTEFFICIENCYBUTTON"
      
        ' A row without a ProjectActionID has not been saved yet, so the handler returns without
        ' opening anything.
        If row.Value(Fields.ProjectActionGrid_Columns.ProjectActionID) Is Nothing Then Exit Sub
        
        ' Client and project come from the screen, while the team member comes from the row's
        ' AssignToUID column.
        App.MainForm.OpenScreen(GetType(ProjectEfficiency.Details.Configuration), New ProjectEfficiency.Details.SpawnParameters With {.IsProjectEfficiencyTab = True, .ProjectEfficiency_ClientID = _cfg.Fields.ClientID, .ProjectEfficiency_ProjectID = _cfg.Fields.ProjectID, .TeamMemberUID = CType(row.Value(Fields.ProjectActionGrid_Columns.AssignToUID), Integer?)}, False)
        
      Case "PROJECTACTIONGRID_DELETEBUTTON"
      
        ' Acts on the grid's CurrentRow, not on the row argument. A row that was not added in this
        ' session and has no ID cannot be deleted, so the user is told and nothing changes.
        If Not screenFields.ProjectActionGrid.CurrentRow.IsAdded AndAlso screenFields.ProjectActionGrid.CurrentRow.Value(Fields.ProjectActionGrid_Columns.ProjectActionID) Is Nothing Then
        
          MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
          
          Exit Sub
        End If
      
        ' Unsaved rows, whose ID is Nothing or DBNull, are removed outright. Saved rows only have
        ' their ISDELETED flag flipped, so a second click restores them. For example, a saved row
        ' with ProjectActionID 42 goes from ISDELETED False to True, and clicking Delete again
        ' sets it back to False.
        If screenFields.ProjectActionGrid.CurrentRow.Value(Fields.ProjectActionGrid_Columns.ProjectActionID) Is Nothing OrElse screenFields.ProjectActionGrid.CurrentRow.Value(Fields.ProjectActionGrid_Columns.ProjectActionID) Is DBNull.Value Then
        
          screenFields.ProjectActionGrid.DeleteCurrentRow()
        Else
        
          screenFields.ProjectActionGrid.CurrentRow.Value(Fields.ProjectActionGrid_Columns.COLUMN_ISDELETED) = Not screenFields.ProjectActionGrid.CurrentRow.Value(Fields.ProjectActionGrid_Columns.COLUMN_ISDELETED)
        End If 
        
        'Update the Grids display to show the deleted flag as the grid does not currently support it.
        screenFields.ProjectActionGrid.RepaintCurrentRow()
        
        'Smooth method of getting the dirty flag to be set     
        screenFields.ProjectActionGrid.IsDirty = True
        
        ' Calling the grid-changed handler directly recomputes the row's validity and the tab's
        ' permissions, so the save button and the modal lock react to the toggled or removed row
        ' straight away.
        ProjectActionGrid_GridChanged(screenFields.ProjectActionGrid, screenFields.ProjectActionGrid.CurrentRow)
      
    End Select
  
  End Sub
  
  Public Sub ClientExtensionTypeGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    Select Case buttonName
    
      Case "CLIENTEXTENSIONTYPEGRID_EDITCLIENTEXTENSIONTYPEBUTTON"
      
        ' A row without a ClientExtensionTypeID has nothing to edit.
        If row.Value(Fields.ClientExtensionTypeGrid_Columns.ClientExtensionTypeID) Is Nothing Then Exit Sub
        
        ' Opens the extension type editor for the row's ID. Unlike the toolbar dialog buttons, the
        ' refresh afterwards does not check the screen's dirty flag first.
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ClientExtensionType.Editor.Configuration), New ClientExtensionType.Editor.SpawnParameters With {.ClientExtensionTypeID = CType(row.Value(Fields.ClientExtensionTypeGrid_Columns.ClientExtensionTypeID), Integer?)})
    
        'Refresh this screen only if saved successfully.
        If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
        
    End Select
  
  End Sub
  
  Public Sub Project_RelatedGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    Select Case buttonName
    
      Case "PROJECT_RELATEDGRID_EDITPROJECTBUTTON"
      
        ' A row without a ProjectID has nothing to open.
        If row.Value(Fields.Project_RelatedGrid_Columns.ProjectID) Is Nothing Then Exit Sub
        
        ' Opens the related project in a details screen of this same kind.
        App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.ProjectID = CType(row.Value(Fields.Project_RelatedGrid_Columns.ProjectID), Integer?)}, False)
        
    End Select
  
  End Sub
  
  Public Sub Project_ChildGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    Select Case buttonName
    
      Case "PROJECT_CHILDGRID_EDITPROJECTBUTTON"
      
        ' A row without a ProjectID has nothing to open.
        If row.Value(Fields.Project_ChildGrid_Columns.ProjectID) Is Nothing Then Exit Sub
        
        ' Opens the child project in a details screen of this same kind.
        App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.ProjectID = CType(row.Value(Fields.Project_ChildGrid_Columns.ProjectID), Integer?)}, False)
        
    End Select
  
  End Sub
  
  Public Sub ProjectQualityGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    Select Case buttonName
    
      Case "PROJECTQUALITYGRID_EDITPROJECTQUALITYBUTTON"
      
        ' A row without a ProjectQualityID has nothing to edit.
        If row.Value(Fields.ProjectQualityGrid_Columns.ProjectQualityID) Is Nothing Then Exit Sub
        
        ' Edits the assessment in a modal dialog and refreshes on a non-cancel result or a
        ' row-version validation.
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(ProjectQuality.Editor.Configuration), New ProjectQuality.Editor.SpawnParameters With {.ProjectQualityID = CType(row.Value(Fields.ProjectQualityGrid_Columns.ProjectQualityID), Integer?)})
    
        'Refresh this screen only if saved successfully.
        If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
        
      Case "PROJECTQUALITYGRID_VIEWPROJECTEFFICIENCYBUTTON"
      
        ' The guard checks ProjectQualityID, even though the screen opened below is keyed from
        ' other columns.
        If row.Value(Fields.ProjectQualityGrid_Columns.ProjectQualityID) Is Nothing Then Exit Sub
        
        ' Every key for the efficiency screen comes from the row: client, project, team role and
        ' team member.
        App.MainForm.OpenScreen(GetType(ProjectEfficiency.Details.Configuration), New ProjectEfficiency.Details.SpawnParameters With {.IsProjectEfficiencyTab = True, .ProjectEfficiency_ClientID = CType(row.Value(Fields.ProjectQualityGrid_Columns.ClientID), Integer?), .ProjectEfficiency_ProjectID = CType(row.Value(Fields.ProjectQualityGrid_Columns.ProjectID), Integer?), .ProjectEfficiency_TeamRoleID = CType(row.Value(Fields.ProjectQualityGrid_Columns.TeamRoleID), Integer?), .TeamMemberUID = CType(row.Value(Fields.ProjectQualityGrid_Columns.TeamMemberUID), Integer?)}, False)
        
      Case "PROJECTQUALITYGRID_PROJECTQUALITY_NOTREQUIREDBUTTON"
      
        ' ProjectQuality_NotRequired asks for confirmation and refreshes the screen itself.
        _cfg.BusinessLogic.ProjectQuality_NotRequired(row)
        
      Case "PROJECTQUALITYGRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON"
      
        ' Reverses the not-required flag, with no confirmation prompt.
        _cfg.BusinessLogic.UndoProjectQuality_NotRequired(row)
        
    End Select
  
  End Sub
  
  Public Sub LegacyProjectGrid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    Select Case buttonName
    
      Case "LEGACYPROJECTGRID_EDITPROJECTBUTTON"
      
        ' The guard checks LegacyProjectID, but the screen opened uses the row's ProjectID column.
        ' The double-click path also requires the row's HasProject value to be True.
        If row.Value(Fields.LegacyProjectGrid_Columns.LegacyProjectID) Is Nothing Then Exit Sub
        
        App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.ProjectID = CType(row.Value(Fields.LegacyProjectGrid_Columns.ProjectID), Integer?)}, False)
        
    End Select
  
  End Sub
  
  ''' <summary>
  ''' Clicking the error button column of a row whose error flag is set shows that row's saved error
  ''' text, or a fixed fallback message when the text is empty.
  ''' </summary>
  Friend Sub ProjectActionGrid_RowClick(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields
  
    ' AndAlso ensures the error flag is read only for clicks on the error button column.
    If column.Equals(Fields.ProjectActionGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ProjectActionGrid_Columns.COLUMN_ERRORFLAG) Then
    
      If row.Value(Fields.ProjectActionGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ProjectActionGrid_Columns.COLUMN_ERRORTEXT)), False)
      Else
        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
      End If
    End If
  
  End Sub
  
  ''' <summary>
  ''' Double-click runs the view-efficiency button action only when that button could itself be
  ''' clicked: it must be Enabled, or EnabledIfNoDataAction while the button is neither a data
  ''' action nor modal. The double-click handlers below repeat this rule for their own buttons.
  ''' </summary>
  Friend Sub ProjectActionGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields 
    If Fields.ProjectActionGrid_Columns.ViewProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.ProjectActionGrid_Columns.ViewProjectEfficiencyButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfNoDataAction AndAlso Not Fields.ProjectActionGrid_Columns.ViewProjectEfficiencyButton.IsDataAction AndAlso Not Fields.ProjectActionGrid_Columns.ViewProjectEfficiencyButton.ControlPermissions.IsModal) Then ProjectActionGrid_ButtonClick(sender, "PROJECTACTIONGRID_VIEWPROJECTEFFICIENCYBUTTON", row)
    
  End Sub
  
  ''' <summary>
  ''' Double-click opens the extension editor under the same permission rule as its grid button.
  ''' </summary>
  Friend Sub ClientExtensionTypeGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields 
    If Fields.ClientExtensionTypeGrid_Columns.EditClientExtensionTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.ClientExtensionTypeGrid_Columns.EditClientExtensionTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfNoDataAction AndAlso Not Fields.ClientExtensionTypeGrid_Columns.EditClientExtensionTypeButton.IsDataAction AndAlso Not Fields.ClientExtensionTypeGrid_Columns.EditClientExtensionTypeButton.ControlPermissions.IsModal) Then ClientExtensionTypeGrid_ButtonClick(sender, "CLIENTEXTENSIONTYPEGRID_EDITCLIENTEXTENSIONTYPEBUTTON", row)
    
  End Sub
  
  ''' <summary>
  ''' Double-click opens the related project under the same permission rule as its grid button.
  ''' </summary>
  Friend Sub Project_RelatedGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields 
    If Fields.Project_RelatedGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Project_RelatedGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfNoDataAction AndAlso Not Fields.Project_RelatedGrid_Columns.EditProjectButton.IsDataAction AndAlso Not Fields.Project_RelatedGrid_Columns.EditProjectButton.ControlPermissions.IsModal) Then Project_RelatedGrid_ButtonClick(sender, "PROJECT_RELATEDGRID_EDITPROJECTBUTTON", row)
    
  End Sub
  
  ''' <summary>
  ''' Double-click opens the child project under the same permission rule as its grid button.
  ''' </summary>
  Friend Sub Project_ChildGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields 
    If Fields.Project_ChildGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Project_ChildGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfNoDataAction AndAlso Not Fields.Project_ChildGrid_Columns.EditProjectButton.IsDataAction AndAlso Not Fields.Project_ChildGrid_Columns.EditProjectButton.ControlPermissions.IsModal) Then Project_ChildGrid_ButtonClick(sender, "PROJECT_CHILDGRID_EDITPROJECTBUTTON", row)
    
  End Sub
  
  ''' <summary>
  ''' Besides the button permission rule, the row's CanEditProjectQuality value must be True.
  ''' Because of AndAlso, CBool is evaluated only after the permission check passes.
  ''' </summary>
  Friend Sub ProjectQualityGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields 
    If (Fields.ProjectQualityGrid_Columns.EditProjectQualityButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.ProjectQualityGrid_Columns.EditProjectQualityButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfNoDataAction AndAlso Not Fields.ProjectQualityGrid_Columns.EditProjectQualityButton.IsDataAction AndAlso Not Fields.ProjectQualityGrid_Columns.EditProjectQualityButton.ControlPermissions.IsModal)) AndAlso CBool(row.Value(Fields.ProjectQualityGrid_Columns.CanEditProjectQuality)) Then ProjectQualityGrid_ButtonClick(sender, "PROJECTQUALITYGRID_EDITPROJECTQUALITYBUTTON", row)
    
  End Sub
  
  ''' <summary>
  ''' Besides the permission rule, the row's HasProject value must be True, since the edit action
  ''' opens the row's ProjectID.
  ''' </summary>
  Friend Sub LegacyProjectGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
  
    Dim screenFields As Fields = _cfg.Fields 
    If (Fields.LegacyProjectGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.LegacyProjectGrid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledIfNoDataAction AndAlso Not Fields.LegacyProjectGrid_Columns.EditProjectButton.IsDataAction AndAlso Not Fields.LegacyProjectGrid_Columns.EditProjectButton.ControlPermissions.IsModal)) AndAlso CBool(row.Value(Fields.LegacyProjectGrid_Columns.HasProject)) Then LegacyProjectGrid_ButtonClick(sender, "LEGACYPROJECTGRID_EDITPROJECTBUTTON", row)
    
  End Sub
  
  ''' <summary>
  ''' Lets the user pick the file holder from active users, limited by the screen's assigned team
  ''' role and project.
  ''' </summary>
  Public Sub AssignedToUIDSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    Dim screenFields As Fields = _cfg.Fields
    
    ' DBUserID is passed as Nothing, so the selector opens with no user preselected.
    Dim result As ScreenResult = MainForm.OpenDialog(GetType(DBUser.Selector.Configuration), New DBUser.Selector.SpawnParameters With {.DBUserID = Nothing, .Main_IsActive = True, .Main_TeamRoleID = _cfg.Fields.AssignedToTeamRoleID, .Main_ProjectID = _cfg.Fields.ProjectID})
  
    'Populate and select the returned value.
    If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
      
      ' The old ID is kept so the handler can decide afterwards whether the selection really
      ' changed.
      Dim oldValue As System.Nullable(Of Integer) = screenFields.AssignedToUID
      
      ' Events are suppressed while the ID and the display text are written, so change handlers do
      ' not run partway through with a mismatched ID and name.
      WFSV.IsSuppressEvents = True
      screenFields.AssignedToUID = CType(result.Fields, DBUser.Selector.Fields).DBUserID
      screenFields.AssignedToUIDSelector.Value = CType(result.Fields, DBUser.Selector.Fields).DisplayName
      WFSV.IsSuppressEvents = False
      
      ' Comparing two Integer? values with <> gives Nothing when either side is Nothing, and
      ' OrElse treats that as False, so the HasValue clauses cover those cases. For example, old
      ' Nothing and new 7 gives Nothing for the first test but True for the second, so the change
      ' handler runs; old 7 and new 7 runs nothing. The handler is called directly because events
      ' were suppressed during the write.
      If oldValue <> screenFields.AssignedToUID OrElse ((Not oldValue.HasValue AndAlso screenFields.AssignedToUID.HasValue) OrElse (oldValue.HasValue AndAlso Not screenFields.AssignedToUID.HasValue)) Then _cfg.BusinessLogic.AssignedToUIDSelector_TextChanged(sender, e)
    End If
    
  End Sub
  
  ''' <summary>
  ''' After load, a change of team role clears the chosen user, because the selector filters users
  ''' by role and the old choice may no longer fit. During load, while IsInitialised is False, the
  ''' loaded value is kept.
  ''' </summary>
  Public Sub AssignedToTeamRoleID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    
    Try
      Dim screenFields As Fields = _cfg.Fields
    
      If _cfg.IsInitialised Then
        screenFields.AssignedToUID = Nothing
        screenFields.AssignedToUIDSelector.Value = Nothing 
      End If
        
      ' The selector button is fully enabled only once both a team role and a project have values,
      ' since the selector filters by both; otherwise it falls back to EnabledIfNoDataAction.
      If screenFields.AssignedToTeamRoleID.HasValue And screenFields.ProjectID.HasValue Then
        CType(screenFields.AssignedToUIDSelector_Button, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
        CType(screenFields.AssignedToUIDSelector_Button, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.EnabledIfNoDataAction
      End If
      
    Catch ex As ScreenDataException
    
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    
    Catch ex As Exception
    
      _cfg.SetAbortAndClose(ex)
    
    Finally
    
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  
  ''' <summary>
  ''' Marks the file holder label as required with an asterisk when IsNotComplete is True. This
  ''' matches Main_IsValid, which requires an AssignedToUID in that case. Nothing and False both
  ''' give the plain caption.
  ''' </summary>
  Public Sub IsNotComplete_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    
    Try
      Dim screenFields As Fields = _cfg.Fields 
      If screenFields.IsNotComplete = True Then
        screenFields.AssignedToUIDSelector_Label.Caption = "File Holder: *"
      Else
        screenFields.AssignedToUIDSelector_Label.Caption = "File Holder: "
      End If
    Catch ex As ScreenDataException
    
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    
    Catch ex As Exception
    
      _cfg.SetAbortAndClose(ex)
    
    Finally
    
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  
  ''' <summary>
  ''' Applies the same clearing and button rule as AssignedToTeamRoleID_TextChanged, because the
  ''' selector also filters users by project.
  ''' </summary>
  Public Sub ProjectID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    
    Try
      Dim screenFields As Fields = _cfg.Fields
    
      If _cfg.IsInitialised Then
        screenFields.AssignedToUID = Nothing
        screenFields.AssignedToUIDSelector.Value = Nothing 
      End If
        
      If screenFields.AssignedToTeamRoleID.HasValue And screenFields.ProjectID.HasValue Then
        CType(screenFields.AssignedToUIDSelector_Button, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
        CType(screenFields.AssignedToUIDSelector_Button, Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.EnabledIfNoDataAction
      End If
      
    Catch ex As ScreenDataException
    
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    
    Catch ex As Exception
    
      _cfg.SetAbortAndClose(ex)
    
    Finally
    
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  
  ''' <summary>
  ''' Any change of file holder marks the screen dirty and recomputes Main permissions, which can
  ''' switch the application into its modal locked state.
  ''' </summary>
  Public Sub AssignedToUIDSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

    Try
    
      Dim screenFields As Fields = _cfg.Fields
        
      ' The dirty flag must be set before the refresh, because Main_RefreshControlPermissions
      ' reads DataBinder.IsDirty to decide whether to lock the application and enable Save.
      _cfg.DataBinder.IsDirty = True
      
      Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.General)
            
    Catch ex As ScreenDataException
    
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    
    Catch ex As Exception
    
      _cfg.SetAbortAndClose(ex)
    
    Finally
    
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  
  End Sub
  
  ''' <summary>
  ''' Holds the dirty state last applied to the Main tab's modal permissions. It starts False, so
  ''' the first change to dirty applies the lock, and it is kept separate from the Project Actions
  ''' flag.
  ''' </summary>
  Private IsMainModalScreen As Boolean
  
  ''' <summary>
  ''' Updates permissions in two parts. The modal lock is re-applied only when the dirty state
  ''' differs from the last value applied, while Save and Cancel are recomputed on every call.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    
    Dim normalPermissionType As PermissionType 
    Dim disabledPermissionType As PermissionType
    
    Dim screenFields As Fields = _cfg.Fields
    
    Dim tempIsDirty As Boolean = _cfg.DataBinder.IsDirty

    Dim tempIsValid As Boolean = True
    If Not Main_IsValid() Then
      
      tempIsValid = False
    End If
    
    ' On the first edit, IsDirty flips from False to True. The application becomes modal, other
    ' windows, the menus and every tab except Main become EnabledIfNoDataAction, and the
    ' navigation buttons below become Disabled. Once IsDirty returns to False, the next call
    ' resets all of them to Enabled.
    If tempIsDirty <> IsMainModalScreen Then
    
      IsMainModalScreen = tempIsDirty
      
      App.MainForm.IsModal = tempIsDirty
      
      If tempIsDirty Then
        normalPermissionType = PermissionType.EnabledIfNoDataAction
        disabledPermissionType = PermissionType.Disabled
      Else
        'Reset control permission states that were disabled when a modal screen was opened.
        normalPermissionType = PermissionType.Enabled
        disabledPermissionType = PermissionType.Enabled
        
      End If
      
      App.MainForm.SetNonActiveWindows(normalPermissionType)
      
      
      CType(App.MainForm.LeftMenu, Base.BaseControl).ControlPermissions.ModalPermissionType = normalPermissionType
      CType(App.MainForm.TopMenu, Base.BaseControl).ControlPermissions.ModalPermissionType = normalPermissionType
      
      ' The Main tab is excluded so the user can keep working on it.
      SetScreenTabModalPermissionType("Main", normalPermissionType)
            
      CType(screenFields.EditProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.AddProjectActionButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.AddTimesheetButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.AddProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.ViewTaxReturnButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.EditLegacyProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.DeleteProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.Main_EditParentProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.Main_EditClientButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
        
    End If
    
    ' Save is enabled only when there are unsaved changes that also pass Main_IsValid.
    If tempIsDirty AndAlso tempIsValid Then
      CType(screenFields.MainSaveButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
    Else
        CType(screenFields.MainSaveButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
    End If
    
    ' Cancel is enabled when there are changes to discard, or for a new record with no ProjectID,
    ' so the add screen can be closed.
    If tempIsDirty OrElse Not screenFields.ProjectID.HasValue Then
      CType(screenFields.MainCancelButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
    Else
        CType(screenFields.MainCancelButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
    End If
  End Sub
  
  ''' <summary>
  ''' Plays the same role as IsMainModalScreen, for the Project Actions tab.
  ''' </summary>
  Private IsProjectActionModalScreen As Boolean
  
  ''' <summary>
  ''' Uses the same two-part scheme as Main_RefreshControlPermissions for the Project Actions tab.
  ''' Pending grid edits also count as dirty, and validity comes from ProjectActionGrid_IsValid.
  ''' </summary>
  Public Sub ProjectAction_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    
    Dim normalPermissionType As PermissionType 
    Dim disabledPermissionType As PermissionType
    
    Dim screenFields As Fields = _cfg.Fields
    
    Dim tempIsDirty As Boolean = _cfg.DataBinder.IsDirty
    ' Grid edits are tracked on the grid rather than on the DataBinder, so both flags have to be
    ' checked.
    If _cfg.Fields.ProjectActionGrid.IsDirty Then tempIsDirty = True

    Dim tempIsValid As Boolean = True
    If Not ProjectActionGrid_IsValid() Then
      
      tempIsValid = False
    End If
    
    If tempIsDirty <> IsProjectActionModalScreen Then
    
      IsProjectActionModalScreen = tempIsDirty
      
      App.MainForm.IsModal = tempIsDirty
      
      If tempIsDirty Then
        normalPermissionType = PermissionType.EnabledIfNoDataAction
        disabledPermissionType = PermissionType.Disabled
      Else
        'Reset control permission states that were disabled when a modal screen was opened.
        normalPermissionType = PermissionType.Enabled
        disabledPermissionType = PermissionType.Enabled
        
      End If
      
      App.MainForm.SetNonActiveWindows(normalPermissionType)
      
      
      CType(App.MainForm.LeftMenu, Base.BaseControl).ControlPermissions.ModalPermissionType = normalPermissionType
      CType(App.MainForm.TopMenu, Base.BaseControl).ControlPermissions.ModalPermissionType = normalPermissionType
      
      SetScreenTabModalPermissionType("ProjectAction", normalPermissionType)
            
      CType(screenFields.EditProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.AddProjectActionButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.AddTimesheetButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.AddProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.ViewTaxReturnButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.EditLegacyProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      CType(screenFields.DeleteProjectButton, Base.BaseControl).ControlPermissions.ModalPermissionType = disabledPermissionType
      ' The grid's view-efficiency button column receives the normal permission type, not the
      ' disabled type given to the toolbar buttons.
      Fields.ProjectActionGrid_Columns.ViewProjectEfficiencyButton.ControlPermissions.ModalPermissionType = normalPermissionType
        
    End If
    
    If tempIsDirty AndAlso tempIsValid Then
      CType(screenFields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
    Else
        CType(screenFields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
    End If
    
    If tempIsDirty OrElse Not screenFields.ProjectID.HasValue Then
      CType(screenFields.ProjectActionCancelButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
    Else
        CType(screenFields.ProjectActionCancelButton, Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
    End If
    ' The grid applies its permissions after the column button's permission has been updated.
    screenFields.ProjectActionGrid.ApplyPermissionType()
    
  End Sub
  
  ''' <summary>
  ''' Sets the modal permission on every tab except the one named, so the tab in use stays
  ''' available. The names must match the tab names used elsewhere on the screen; a name that
  ''' matches none sets all seven tabs.
  ''' </summary>
  Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As RalnoRo.WinForms.Security.PermissionType)
  
    Dim screenFields As Fields = _cfg.Fields
  
    If excludeScreenTab <> "Main" Then
    
      screenFields.MainTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  
    If excludeScreenTab <> "ProjectAction" Then
    
      screenFields.ProjectActionTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  
    If excludeScreenTab <> "ClientExtensionType" Then
    
      screenFields.ClientExtensionTypeTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  
    If excludeScreenTab <> "Project_Related" Then
    
      screenFields.Project_RelatedTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  
    If excludeScreenTab <> "Project_Child" Then
    
      screenFields.Project_ChildTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  
    If excludeScreenTab <> "ProjectQuality" Then
    
      screenFields.ProjectQualityTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  
    If excludeScreenTab <> "LegacyProject" Then
    
      screenFields.LegacyProjectTab.ControlPermissions.ModalPermissionType = permissionType
      
    End If
  End Sub
  
  ''' <summary>
  ''' Checks the Main tab: ProjectTypeID is required, and AssignedToUID is required when
  ''' IsNotComplete is True. For example, IsNotComplete True with no AssignedToUID fails.
  ''' IsNotComplete Nothing passes, because the inner check also requires IsNotComplete.HasValue.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    
    Dim result As Boolean = True
    
    Dim screenFields As Fields = _cfg.Fields

    ' The double negative fails validation when ProjectTypeID is Nothing.
    If Not (screenFields.ProjectTypeID IsNot Nothing) Then
      result = False
      GoTo ExitFunction
      
    End If
    
    Dim tempIsNotComplete As Nullable(Of Boolean) = screenFields.IsNotComplete
    If (tempIsNotComplete = True) OrElse (tempIsNotComplete Is Nothing) Then
      If Not (screenFields.AssignedToUID IsNot Nothing) AndAlso tempIsNotComplete.HasValue Then
      
        result = False
        GoTo ExitFunction
        
      End If
    End If
    
' The GoTo statements jump here on the first failing rule, so later rules are skipped.
ExitFunction:

    Return result

  End Function
  
  ''' <summary>
  ''' Checks the whole grid. A disabled grid, or one with no data, counts as valid. Otherwise the
  ''' stored ISVALID column is scanned. If no row is flagged invalid, the grid is dirty and a
  ''' current row exists, the result comes from checking that row directly; otherwise the result is
  ''' True only when no row is flagged invalid.
  ''' </summary>
  Public Function ProjectActionGrid_IsValid() As Boolean
    
    Dim result As Boolean = True
    
    Dim screenFields As Fields = _cfg.Fields
    
    If CType(screenFields.ProjectActionGrid, Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse screenFields.ProjectActionGrid.Data Is Nothing Then
      
      result = True
    Else
      ' tempIsValid1 is True when at least one row has ISVALID False, which is why it is negated
      ' for the result.
      Dim tempIsValid1 As Boolean = screenFields.ProjectActionGrid.Data.AsEnumerable.Any(Function(row) CBool(Not row.Field(Of Boolean?)(Fields.ProjectActionGrid_Columns.COLUMN_ISVALID.ColumnName)))
      
      Dim currentRow As RalnoRo.WinForms.Controls.Grids.GridRow = screenFields.ProjectActionGrid.CurrentRow(True)
      
      If (Not tempIsValid1) AndAlso screenFields.ProjectActionGrid.IsDirty AndAlso currentRow IsNot Nothing Then
      
        result = ProjectActionGrid_RowIsValid(currentRow)
      Else
        
        result = Not tempIsValid1
      End If
    End If

    Return result

  End Function
  
  ''' <summary>
  ''' Returns False only for a null row; the result is True for any row that is not Nothing.
  ''' </summary>
  Public Function ProjectActionGrid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
    
    Dim result As Boolean = True
    
    Dim screenFields As Fields = _cfg.Fields

    If row Is Nothing Then
      result = False
      GoTo ExitFunction
    End If

    Dim tempIsValid1 As Boolean = CBool(row.ValidationValue(Fields.ProjectActionGrid_Columns.COLUMN_ISDELETED))

    
    Dim tempIsValid2 As Boolean = True
    
    result = tempIsValid2
    
ExitFunction:

    Return result

  End Function
  
  ''' <summary>
  ''' Builds a State snapshot from the bound fields. The constructor arguments are positional, so
  ''' their order must match State's constructor. A ProjectID of Nothing marks an add and a present
  ''' ProjectID marks an edit; the other flags come from GeneralHelpers.ExactMatch against a literal
  ''' True or False.
  ''' </summary>
  Protected Function GetState() As State
  
    Dim screenFields As Fields = _cfg.Fields
    
    Return New State(
        screenFields.ProjectID Is Nothing,
        screenFields.ProjectID IsNot Nothing,
        GeneralHelpers.ExactMatch(screenFields.HasChildProject, False),
        GeneralHelpers.ExactMatch(screenFields.HasLegacyProject, False),
        GeneralHelpers.ExactMatch(screenFields.HasParentProject, False),
        GeneralHelpers.ExactMatch(screenFields.HasRelatedLegacyProject, False),
        GeneralHelpers.ExactMatch(screenFields.HasRelatedProject, False),
        GeneralHelpers.ExactMatch(screenFields.HasTaxReturn, False),
        GeneralHelpers.ExactMatch(screenFields.HasParentProject, True),
        GeneralHelpers.ExactMatch(screenFields.IsComplete, True)
      )
      
  End Function
  
  ''' <summary>
  ''' Recomputes state-based permissions in three passes: reset every affected tab and button,
  ''' disable the ones the current State rules out, then apply. Resetting first stops a restriction
  ''' from an earlier state outliving it, for example after a new project is saved and Add becomes
  ''' False.
  ''' </summary>
  Public Sub RefreshState()
      
    Try
    
      Dim screenFields As Fields = _cfg.Fields
    
      _currentState = GetState()
      
      screenFields.MainTab.ControlPermissions.ResetState()
      screenFields.ProjectActionTab.ControlPermissions.ResetState()
      screenFields.ClientExtensionTypeTab.ControlPermissions.ResetState()
      screenFields.Project_RelatedTab.ControlPermissions.ResetState()
      screenFields.Project_ChildTab.ControlPermissions.ResetState()
      screenFields.ProjectQualityTab.ControlPermissions.ResetState()
      screenFields.LegacyProjectTab.ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.ProjectActionTab.Name Then screenFields.ProjectActionTab.ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.ProjectActionTab.Name Then CType(screenFields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.ClientExtensionTypeTab.Name Then screenFields.ClientExtensionTypeTab.ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.Project_RelatedTab.Name Then screenFields.Project_RelatedTab.ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.Project_ChildTab.Name Then screenFields.Project_ChildTab.ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.ProjectQualityTab.Name Then screenFields.ProjectQualityTab.ControlPermissions.ResetState()
      If screenFields.Tabs.SelectedTab = screenFields.LegacyProjectTab.Name Then screenFields.LegacyProjectTab.ControlPermissions.ResetState()
      
      CType(screenFields.EditProjectButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.AddProjectActionButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.AddTimesheetButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.AddProjectButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.ViewTaxReturnButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.EditLegacyProjectButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.DeleteProjectButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.Main_EditParentProjectButton, Base.BaseControl).ControlPermissions.ResetState()
      CType(screenFields.ClientExtensionType_AddClientExtensionTypeButton, Base.BaseControl).ControlPermissions.ResetState()
      
      ' For a new project every tab other than Main is disabled. If one of those tabs is selected,
      ' the tabs fall back to the default tab, so no disabled tab stays selected.
      If _currentState.Add Then
        screenFields.ProjectActionTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.ProjectActionTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
        If screenFields.Tabs.SelectedTab = screenFields.ProjectActionTab.Name Then CType(screenFields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        screenFields.ClientExtensionTypeTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.ClientExtensionTypeTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      If _currentState.Add Then
        screenFields.Project_RelatedTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.Project_RelatedTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      If _currentState.Add Then
        screenFields.Project_ChildTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.Project_ChildTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      If _currentState.Add Then
        screenFields.ProjectQualityTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.ProjectQualityTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      If _currentState.Add Then
        screenFields.LegacyProjectTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.LegacyProjectTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      ' Tabs with nothing to show are disabled even on saved projects.
      If _currentState.HasNoChildProject Then
        screenFields.Project_ChildTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.Project_ChildTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      If _currentState.HasNoRelatedLegacyProject Then
        screenFields.LegacyProjectTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.LegacyProjectTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      If _currentState.HasNoRelatedProject Then
        screenFields.Project_RelatedTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.Project_RelatedTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      ' The quality tab is disabled for projects that have a parent project.
      If _currentState.HasParentProject Then
        screenFields.ProjectQualityTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If screenFields.Tabs.SelectedTab = screenFields.ProjectQualityTab.Name Then screenFields.Tabs.SelectDefaultTab(False)
      End If
      
      ' Restrictions stack, so a button disabled by any one rule stays disabled. For example, on a
      ' saved but complete project, EditProjectButton has Add False but IsComplete True, so it is
      ' still disabled.
      If _currentState.Add Then
        CType(screenFields.EditProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      If _currentState.IsComplete Then
        CType(screenFields.EditProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        CType(screenFields.AddProjectActionButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      If _currentState.IsComplete Then
        CType(screenFields.AddProjectActionButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        CType(screenFields.AddTimesheetButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        CType(screenFields.AddProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        CType(screenFields.ViewTaxReturnButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      If _currentState.HasNoTaxReturn Then
        CType(screenFields.ViewTaxReturnButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        CType(screenFields.EditLegacyProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      If _currentState.HasNoLegacyProject Then
        CType(screenFields.EditLegacyProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.Add Then
        CType(screenFields.DeleteProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.HasNoParentProject Then
        CType(screenFields.Main_EditParentProjectButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      If _currentState.IsComplete Then
        CType(screenFields.ClientExtensionType_AddClientExtensionTypeButton, Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
      End If
      
      ' The controls reflect the new permissions only once ApplyPermissionType runs, so it comes
      ' after all state changes.
      CType(screenFields.EditProjectButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.AddProjectActionButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.AddTimesheetButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.AddProjectButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.ViewTaxReturnButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.EditLegacyProjectButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.DeleteProjectButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.Main_EditParentProjectButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      CType(screenFields.ClientExtensionType_AddClientExtensionTypeButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      screenFields.MainTab.ControlPermissions.ApplyPermissionType()
      screenFields.ProjectActionTab.ControlPermissions.ApplyPermissionType()
      screenFields.ClientExtensionTypeTab.ControlPermissions.ApplyPermissionType()
      screenFields.Project_RelatedTab.ControlPermissions.ApplyPermissionType()
      screenFields.Project_ChildTab.ControlPermissions.ApplyPermissionType()
      screenFields.ProjectQualityTab.ControlPermissions.ApplyPermissionType()
      screenFields.LegacyProjectTab.ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.ProjectActionTab.Name Then screenFields.ProjectActionTab.ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.ProjectActionTab.Name Then CType(screenFields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.ClientExtensionTypeTab.Name Then screenFields.ClientExtensionTypeTab.ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.Project_RelatedTab.Name Then screenFields.Project_RelatedTab.ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.Project_ChildTab.Name Then screenFields.Project_ChildTab.ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.ProjectQualityTab.Name Then screenFields.ProjectQualityTab.ControlPermissions.ApplyPermissionType()
      If screenFields.Tabs.SelectedTab = screenFields.LegacyProjectTab.Name Then screenFields.LegacyProjectTab.ControlPermissions.ApplyPermissionType()
      
    Catch ex As ScreenDataException
    
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    
    Catch ex As Exception
    
      _cfg.SetAbortAndClose(ex)
    
    Finally
    
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  
  ''' <summary>
  ''' Saves the Main tab. It checks permission first because the Alt+S shortcut calls it directly.
  ''' Then DataBinder.Main_PreSave validates and prepares, Main_Save writes, totals are recalculated
  ''' and the screen reloads.
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim close As Boolean = True
    
    Dim recalcTotals As Boolean = False
    
    'Get the latest security settings.
    If CType(_cfg.Fields.MainSaveButton, Base.BaseControl).ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
    
    'Validate required fields and prepare for save.
    If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

    'Save and process the data.
    Dim saved As Boolean = _cfg.DataBinder.Main_Save()
    ' A successful save triggers recalculation; a failed save skips both recalculation and the
    ' refresh.
    If saved Then recalcTotals = True

    'Calculate totals on the project if the data was saved.
    If recalcTotals Then _cfg.BusinessLogic.Project_CalcTotals()
    
    'Refresh the screen only if saved successfully.
    If saved And close Then _cfg.Refresh()
    
  End Sub
  
  ''' <summary>
  ''' Saves the Project Actions grid after a yes/no prompt. On failure it reloads the grid and shows
  ''' a summary of the rows that failed.
  ''' </summary>
  Public Sub ProjectActionSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim close As Boolean = True
    Dim save As Boolean = True
    Dim recalcTotals As Boolean = False
    
    'Get the latest security settings.
      
    Dim screenFields As Fields = _cfg.Fields
    If CType(screenFields.ProjectActionSaveButton, Base.BaseControl).ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
      
    'Ask the user to confirm before saving.
    If Not _cfg.BusinessLogic.DeleteProjectAction() Then Exit Sub
  
    If close Then
    
      'Save and process the data.
      If save Then save = _cfg.DataBinder.ProjectActionGrid_Save()
      
      'Recalculate the totals if any records were saved.
      If screenFields.ProjectActionGrid.IsPartialSuccess Then recalcTotals = True
      
      'Set the error message for the Save Information if there was a grid error. 
      If screenFields.ProjectActionGrid.HasError Then
        ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved...". The message
        ' is cleared when there are no errors, so an old one is not shown later.
        screenFields.ProjectActionGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", screenFields.ProjectActionGrid.ErrorCount)
      Else
        screenFields.ProjectActionGrid.SaveErrorMessage = Nothing
      End If
      
    End If

    ' Totals are recalculated when the grid reports IsPartialSuccess, before the screen is
    ' reloaded.
    If recalcTotals Then _cfg.BusinessLogic.Project_CalcTotals()
    
    'Refresh the screen if saved successfully, otherwise refresh the grid and show the errors.
    If close And save Then
    
      ' On success the whole screen reloads. Otherwise only the grid reloads and the stored error
      ' message is shown, so the failed rows can be corrected.
      _cfg.Refresh()
    Else
      If close Then
      
        _cfg.DataBinder.Refresh_ProjectActionGrid()
        If screenFields.ProjectActionGrid.HasError Then MessageBoxHelper.ShowOK(screenFields.ProjectActionGrid.SaveErrorMessage, False)
      End If
    End If
    
  End Sub
  
  ''' <summary>
  ''' Shared by both tabs' cancel buttons and by the Alt+C shortcut.
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    
    'Close without saving.
    
    Dim screenFields As Fields = _cfg.Fields
      
    ' With no ProjectID the screen is adding a new project, so cancelling closes it.
    If screenFields.ProjectID Is Nothing Then

      'If add screen then close without prompting.
      _cfg.DataBinder.IsDirty = False
      ' Clearing the dirty flag and refreshing Main permissions before closing releases the
      ' application-wide modal lock; without this step, App.MainForm.IsModal would keep the value
      ' set when editing began.
      Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Cancel)
      RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
      
    Else

      'Reset or refresh pertinent grid counter values to the original database value
      screenFields.ProjectActionGrid.ResetCounts()

      ' For an existing project, the grid counters are reset and the screen reloads.
      _cfg.Refresh()
      
    End If
  End Sub
  
  ''' <summary>
  ''' When focus leaves the Project Actions grid while it is invalid and the current row is the
  ''' grid's new-row entry, that row is removed, so a half-entered row does not keep the tab
  ''' invalid.
  ''' </summary>
  Friend Sub ProjectActionGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
  
    Dim screenFields As Fields = _cfg.Fields 
    If Not ProjectActionGrid_IsValid() AndAlso screenFields.ProjectActionGrid.CurrentRow IsNot Nothing AndAlso screenFields.ProjectActionGrid.CurrentRow.IsNewRow Then screenFields.ProjectActionGrid.DeleteCurrentRow()
    
  End Sub
  
  ''' <summary>
  ''' Colours the three status text boxes from their traffic light IDs. Each box is first reset to
  ''' the default foreground and to the background from TrafficLightBGColour(12), so a cleared ID
  ''' does not leave the previous colour behind.
  ''' </summary>
  Friend Sub ApplyTrafficLight()
    
    Dim screenFields As Fields = _cfg.Fields
  
    screenFields.InHouseKPIStatusNameTextBox.ForeColor = Nothing
    CType(screenFields.InHouseKPIStatusNameTextBox, Base.BaseControl).ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
    If screenFields.InHouseKPITrafficLightID.HasValue Then
      screenFields.InHouseKPIStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(screenFields.InHouseKPITrafficLightID.Value)
      CType(screenFields.InHouseKPIStatusNameTextBox, Base.BaseControl).ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(screenFields.InHouseKPITrafficLightID.Value)
    End If
    ' Permissions are applied again after the colours change.
    CType(screenFields.InHouseKPIStatusNameTextBox, Base.BaseControl).ControlPermissions.ApplyPermissionType()

    screenFields.ProjectStatusNameTextBox.ForeColor = Nothing
    CType(screenFields.ProjectStatusNameTextBox, Base.BaseControl).ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
    If screenFields.TrafficLightID.HasValue Then
      screenFields.ProjectStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(screenFields.TrafficLightID.Value)
      CType(screenFields.ProjectStatusNameTextBox, Base.BaseControl).ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(screenFields.TrafficLightID.Value)
    End If
    CType(screenFields.ProjectStatusNameTextBox, Base.BaseControl).ControlPermissions.ApplyPermissionType()

    screenFields.RoleKPIStatusNameTextBox.ForeColor = Nothing
    CType(screenFields.RoleKPIStatusNameTextBox, Base.BaseControl).ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
    If screenFields.RoleKPITrafficLightID.HasValue Then
      screenFields.RoleKPIStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(screenFields.RoleKPITrafficLightID.Value)
      CType(screenFields.RoleKPIStatusNameTextBox, Base.BaseControl).ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(screenFields.RoleKPITrafficLightID.Value)
    End If
    CType(screenFields.RoleKPIStatusNameTextBox, Base.BaseControl).ControlPermissions.ApplyPermissionType()
  
  End Sub
  
  ''' <summary>
  ''' Sets the tab captions. For a saved project each caption shows a count read from the cached
  ''' screen data, for example "Project Actions (3)" for a count of 3; a new project has no counts,
  ''' so plain captions are used.
  ''' </summary>
  Friend Sub ApplyTabCount()
    
    Dim screenFields As Fields = _cfg.Fields
  
  ' ###CUSTOM CODE EDIT--START###
    
    'Adjust the tab caption to include num of records in the grid
    If screenFields.ProjectID IsNot Nothing Then
      ' The first argument is the tab key, which must match the tab names used by
      ' SetScreenTabModalPermissionType and RefreshState.
      screenFields.Tabs.SetCaption("ProjectAction", "Project Actions (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTACTIONCOUNT, True) & ")")
      screenFields.Tabs.SetCaption("ClientExtensionType", "Extensions (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.CLIENTEXTENSIONTYPECOUNT, True) & ")")
      screenFields.Tabs.SetCaption("Project_Related", "Related Projects (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.RELATEDPROJECTCOUNT, True) & ")")
      screenFields.Tabs.SetCaption("Project_Child", "Child Projects (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.CHILDPROJECTCOUNT, True) & ")")
      screenFields.Tabs.SetCaption("ProjectQuality", "Quality Assessments (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTQUALITYCOUNT, True) & ")")
      screenFields.Tabs.SetCaption("LegacyProject", "Legacy Projects (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.RELATEDLEGACYPROJECTCOUNT, True) & ")")
    Else
      screenFields.Tabs.SetCaption("ProjectAction", "Project Actions")
      screenFields.Tabs.SetCaption("ClientExtensionType", "Extensions")
      screenFields.Tabs.SetCaption("Project_Related", "Related Projects")
      screenFields.Tabs.SetCaption("Project_Child", "Child Projects")
      screenFields.Tabs.SetCaption("ProjectQuality", "Quality Assessments")
      screenFields.Tabs.SetCaption("LegacyProject", "Legacy Projects")
    End If
    
  ' ###CUSTOM CODE EDIT--END###          
    
  End Sub
  
  ''' <summary>
  ''' Deletes the current project after a yes/no prompt and closes the screen on success. It returns
  ''' False when the user declines or the delete fails, and the screen then stays open.
  ''' </summary>
  Friend Function DeleteProject() As Boolean

    Dim screenFields As Fields = _cfg.Fields      
  
    Dim warningMessage As String = "Are you sure you want to delete this project?"
    If Not String.IsNullOrEmpty(warningMessage) Then
      If MessageBoxHelper.ShowYesNo(warningMessage, False) = System.Windows.Forms.DialogResult.No Then Return False
    End If
  
    Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult
    Dim saveSuccess As Boolean = True
  
    'Delete project and return whether it was successful.
    procResult = RENNONOR.DataLayer.Project.Delete(screenFields.ProjectID, Nothing)
    ' Failures that are not validation failures are logged before the user sees the procedure's
    ' message; validation failures are only shown.
    If Not procResult.Success Then
      saveSuccess = False
      If procResult.IsNotValidation Then _
      MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    
    ' The screen closes only after a successful delete.
    If saveSuccess Then _
    RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
    
    Return saveSuccess
    
  End Function
  
  ''' <summary>
  ''' Only shows a yes/no prompt and returns False on No. ProjectActionSaveButton_Click uses it to
  ''' confirm a grid save, which may include rows flagged for deletion.
  ''' </summary>
  Friend Function DeleteProjectAction() As Boolean

    Dim screenFields As Fields = _cfg.Fields
    
    Dim warningMessage As String = "Are you sure you want to delete this Project Action(s)?"
    If Not String.IsNullOrEmpty(warningMessage) Then
      If MessageBoxHelper.ShowYesNo(warningMessage, False) = System.Windows.Forms.DialogResult.No Then Return False
    End If
    
    Return True
  End Function
  
  ''' <summary>
  ''' Runs three data-layer procedures for the project in a fixed order: quality refresh, totals
  ''' calculation, then efficiency refresh. A failure in one is logged unless it is a validation
  ''' failure, is shown to the user, and does not stop the next procedure. The result is False if
  ''' any procedure failed.
  ''' </summary>
  Friend Function Project_CalcTotals() As Boolean
  
    Dim screenFields As Fields = _cfg.Fields
  
    Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult
    Dim saveSuccess As Boolean = True
    
    'Call all dependent sprocs.
    procResult = RENNONOR.DataLayer.ProjectQuality_Refresh.Execute(screenFields.ProjectID)
    If Not procResult.Success Then
      saveSuccess = False
            
      If procResult.IsNotValidation Then _
        MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    
    procResult = RENNONOR.DataLayer.Project_CalcTotals.Execute(screenFields.ProjectID, Nothing, False, False, Nothing)
    If Not procResult.Success Then
      saveSuccess = False
            
      If procResult.IsNotValidation Then _
        MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    
    procResult = RENNONOR.DataLayer.ProjectEfficiency_Refresh.Execute(False, screenFields.ProjectID, Nothing)
    If Not procResult.Success Then
      saveSuccess = False
            
      If procResult.IsNotValidation Then _
        MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    
    ' The refresh runs whether or not the procedures succeeded, so the screen shows whatever they
    ' wrote.
    _cfg.Refresh()  
    
    Return saveSuccess
  
  End Function
  
  ''' <summary>
  ''' Marks the row's quality assessment as not required after a yes/no prompt by calling the
  ''' procedure with False; the undo method below passes True.
  ''' </summary>
  Friend Function ProjectQuality_NotRequired(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

    Dim screenFields As Fields = _cfg.Fields

    Dim warningMessage As String = "Are you sure you want to mark this Quality Assessment as not required?"
    If Not String.IsNullOrEmpty(warningMessage) Then
      If MessageBoxHelper.ShowYesNo(warningMessage, False) = System.Windows.Forms.DialogResult.No Then Return False
    End If
  
    Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult
    Dim saveSuccess As Boolean = True
  
    'Call Not Required sproc.
    procResult = RENNONOR.DataLayer.ProjectQuality_NotRequired.Execute(CType(row.Value(Fields.ProjectQualityGrid_Columns.ProjectQualityID), Integer?), False)
    If Not procResult.Success Then
      saveSuccess = False
      If procResult.IsNotValidation Then _
      MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    
    ' The screen reloads even when the procedure failed.
    _cfg.Refresh()
    
    Return saveSuccess

  End Function
  
  ''' <summary>
  ''' Clears the not-required flag with no confirmation. Failure handling and the refresh match
  ''' ProjectQuality_NotRequired.
  ''' </summary>
  Friend Function UndoProjectQuality_NotRequired(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

    Dim screenFields As Fields = _cfg.Fields

    Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult
    Dim saveSuccess As Boolean = True
  
    'Call Not Required sproc to undo the flag.
    procResult = RENNONOR.DataLayer.ProjectQuality_NotRequired.Execute(CType(row.Value(Fields.ProjectQualityGrid_Columns.ProjectQualityID), Integer?), True)
    If Not procResult.Success Then
      saveSuccess = False
      If procResult.IsNotValidation Then _
      MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    
    _cfg.Refresh()
    
    Return saveSuccess

  End Function
End Class
End Namespace
