' Connects the project details screen's controls to the methods that respond to them. The
' constructor takes a Configuration whose Fields supply the tab control, buttons, grids and user
' selector, and whose BusinessLogic supplies the handlers. A user action on a field goes straight
' to its BusinessLogic method, and the controller keeps no reference and no state of its own.
' Fields and BusinessLogic must both be set before the constructor runs, because every
' subscription reads them.
Namespace Project.Details
Public Class Controller
    ''' <summary>
    ''' Each call adds a new set of subscriptions, since AddHandler does not check for existing
    ''' ones. Two controllers built over the same Configuration would run every handler twice per
    ''' event, and nothing here removes the subscriptions.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config
            ' config.BusinessLogic names the same object as .BusinessLogic inside this With block,
            ' so this wiring matches the lines below.
            AddHandler .Fields.Tabs.TabChanged, AddressOf config.BusinessLogic.TabChanged
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.ProjectActionSaveButton.Click, AddressOf .BusinessLogic.ProjectActionSaveButton_Click
            ' Both cancel buttons, the main one and the project action one, share
            ' CancelButton_Click, so a change to that handler affects both panels.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ProjectActionCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.EditProjectButton.Click, AddressOf .BusinessLogic.EDITPROJECTBUTTON_Click

            AddHandler .Fields.AddProjectActionButton.Click, AddressOf .BusinessLogic.ADDPROJECTACTIONBUTTON_Click

            AddHandler .Fields.AddTimesheetButton.Click, AddressOf .BusinessLogic.ADDTIMESHEETBUTTON_Click

            AddHandler .Fields.AddProjectButton.Click, AddressOf .BusinessLogic.ADDPROJECTBUTTON_Click
            AddHandler .Fields.ViewTaxReturnButton.Click, AddressOf .BusinessLogic.VIEWTAXRETURNBUTTON_Click

            AddHandler .Fields.EditLegacyProjectButton.Click, AddressOf .BusinessLogic.EDITLEGACYPROJECTBUTTON_Click


            AddHandler .Fields.DeleteProjectButton.Click, AddressOf .BusinessLogic.DeleteProjectButton_Click


            AddHandler .Fields.Main_EditParentProjectButton.Click, AddressOf .BusinessLogic.MAIN_EDITPARENTPROJECTBUTTON_Click
            AddHandler .Fields.Main_EditClientButton.Click, AddressOf .BusinessLogic.MAIN_EDITCLIENTBUTTON_Click
            AddHandler .Fields.ClientExtensionType_AddClientExtensionTypeButton.Click, AddressOf .BusinessLogic.CLIENTEXTENSIONTYPE_ADDCLIENTEXTENSIONTYPEBUTTON_Click
            'GRIDS====================================================================================================

            AddHandler .Fields.ProjectActionGrid.ButtonClick, AddressOf .BusinessLogic.ProjectActionGrid_ButtonClick
            ' ProjectActionGrid is wired for five events, while each other grid gets only
            ' ButtonClick and RowDoubleClick.
            AddHandler .Fields.ProjectActionGrid.GridChanged, AddressOf .BusinessLogic.ProjectActionGrid_GridChanged
            AddHandler .Fields.ProjectActionGrid.Leave, AddressOf .BusinessLogic.ProjectActionGrid_Leave
            AddHandler .Fields.ProjectActionGrid.RowClick, AddressOf .BusinessLogic.ProjectActionGrid_RowClick
            AddHandler .Fields.ProjectActionGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectActionGrid_RowDoubleClick

            AddHandler .Fields.ClientExtensionTypeGrid.ButtonClick, AddressOf .BusinessLogic.ClientExtensionTypeGrid_ButtonClick
            AddHandler .Fields.ClientExtensionTypeGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientExtensionTypeGrid_RowDoubleClick

            AddHandler .Fields.Project_RelatedGrid.ButtonClick, AddressOf .BusinessLogic.Project_RelatedGrid_ButtonClick
            AddHandler .Fields.Project_RelatedGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_RelatedGrid_RowDoubleClick

            AddHandler .Fields.Project_ChildGrid.ButtonClick, AddressOf .BusinessLogic.Project_ChildGrid_ButtonClick
            AddHandler .Fields.Project_ChildGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_ChildGrid_RowDoubleClick

            AddHandler .Fields.ProjectQualityGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQualityGrid_ButtonClick
            AddHandler .Fields.ProjectQualityGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQualityGrid_RowDoubleClick

            AddHandler .Fields.LegacyProjectGrid.ButtonClick, AddressOf .BusinessLogic.LegacyProjectGrid_ButtonClick
            AddHandler .Fields.LegacyProjectGrid.RowDoubleClick, AddressOf .BusinessLogic.LegacyProjectGrid_RowDoubleClick

            ' TextChanged fires on every change to the selector's text, whether typed or set in
            ' code, and the button next to it has its own handler.
            AddHandler .Fields.AssignedToUIDSelector.TextChanged, AddressOf .BusinessLogic.AssignedToUIDSelector_TextChanged
            AddHandler .Fields.AssignedToUIDSelector_Button.Click, AddressOf .BusinessLogic.AssignedToUIDSelectorButton_Click
        End With

    End Sub

End Class
End Namespace
