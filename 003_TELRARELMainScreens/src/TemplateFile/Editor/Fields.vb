Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TemplateFile.Editor

''' <summary>
''' Builds every header and screen control for the template file editor and exposes them through
''' IFields. Each editable control and each label is tied to the System security group.
''' </summary>
Public Class Fields
    Implements IFields


    ''' <summary>
    ''' Configuration that created these controls; the constructor only stores it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Creates every control up front, because Controller attaches its Click and TextChanged
    ''' handlers to these instances and View places the same instances in its layout. A control
    ''' replaced after that would be neither wired nor placed.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Template File"}
        'HeaderPanelSubTitleLabel ----------------------------------------------------------------------------------------
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'HeaderPanelUserInfoLabel ----------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class


        'Screen
        'Buttons
        'MainCancelButton -----------------------------------------------------------------------------------------------
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        'MainSaveButton -------------------------------------------------------------------------------------------------
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The Save button carries only a security group, while the two editable text boxes also
        ' get a Restricted design permission.
        With MainSaveButton.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'TemplateNameTextBox ---------------------------------------------------------------------------------
        TemplateNameTextBox = New NonMaskedTextBox With {.Name = "TemplateNameTextBox", .MaxLength = 100, .Height = 23}
        ' MaxLength 100 caps the name the user can type before Main_Save sends it to the data
        ' layer. The description box below allows 255.
        With TemplateNameTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'TemplateNameTextBox_Label ---------------------------------------------------------------------------
        TemplateNameTextBox_Label = New Label With {.Caption = "Template Name:"}
        With TemplateNameTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'TemplateDescTextBox ---------------------------------------------------------------------------------
        TemplateDescTextBox = New NonMaskedTextBox With {.Name = "TemplateDescTextBox", .MaxLength = 255, .Height = 23}
        With TemplateDescTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'TemplateDescTextBox_Label ---------------------------------------------------------------------------
        TemplateDescTextBox_Label = New Label With {.Caption = "Description:"}
        With TemplateDescTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'FileRefFullNameTextBox ------------------------------------------------------------------------------
        FileRefFullNameTextBox = New NonMaskedTextBox With {.Name = "FileRefFullNameTextBox", .Height = 23}
        ' Marked NoInput, unlike the two Restricted boxes. RefreshControls fills it from the
        ' cached FILEREFFULLNAME value, and it is not among the values Main_Save passes to the
        ' data layer.
        With FileRefFullNameTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.NoInput
        End With
        'FileRefFullNameTextBox_Label ------------------------------------------------------------------------
        FileRefFullNameTextBox_Label = New Label With {.Caption = "File:"}
        With FileRefFullNameTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'Main_SelectFileButton -------------------------------------------------------------------------------
        Main_SelectFileButton = New Button With {.Caption = "Se&lect File", .Name = Constants.MAIN_SELECTFILEBUTTON, .Height = 23, .IsDataAction = False}
        ' IsDataAction is False here but True on Save. Its Name comes from
        ' Constants.MAIN_SELECTFILEBUTTON, and Controller routes its Click to
        ' BusinessLogic.Main_SelectFileButton_Click.
        With Main_SelectFileButton.ControlPermissions
            .SecurityGroup = "Admin"
        End With

    End Sub

#Region " Header "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' The constructor sets no caption on the subtitle label. DataBinder.GetScreenSubTitle produces
    ''' the template name for an existing record or "New Template File" for a new one.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Never assigned in this class; the constructor leaves it to the base class.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#Region " Screen - Entity Fields "

    ''' <summary>
    ''' Not a control: Nothing means a new record. RefreshControls copies it from SpawnParameters
    ''' only on the first load, and a successful Main_Save replaces it with the returned value, so a
    ''' second save updates rather than adds.
    ''' </summary>
    Public Property TemplateFileID As Integer? = Nothing
    ''' <summary>
    ''' Read from the cached row whenever TemplateFileID has a value and passed to Save as the file
    ''' reference. For a new template it stays Nothing after the first load.
    ''' </summary>
    Public Property FileRefID As Integer? = Nothing

#End Region

#Region " Screen "
    ''' <summary>
    ''' Each label is paired with the box that follows it. View puts the label in a fixed 130-wide
    ''' cell to the left of its box.
    ''' </summary>
    Public Property TemplateNameTextBox_Label As Label
    Public Property TemplateNameTextBox As NonMaskedTextBox
    Public Property TemplateDescTextBox_Label As Label
    Public Property TemplateDescTextBox As NonMaskedTextBox
    Public Property FileRefFullNameTextBox_Label As Label
    Public Property FileRefFullNameTextBox As NonMaskedTextBox
    Public Property Main_SelectFileButton As Button
#End Region

End Class

End Namespace
