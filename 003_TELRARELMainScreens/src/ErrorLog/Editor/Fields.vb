Namespace ErrorLog.Editor
''' <summary>
''' Holds the editor's header, close button and the error log's fields; every text box and its label
''' carry the same security group literal.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Configuration passed in by the constructor, held for the lifetime of this Fields instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The three header labels implement IFields, so code that sees only the interface can reach
    ''' them; the View places the title and subtitle in the header section.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The Controller adds a Click handler to this button when the Controller is created, so the
    ''' button must already exist by then; the View puts it in the footer row after an empty cell.
    ''' </summary>
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Not a control: DataBinder.RefreshControls fills it from the record's event name and
    ''' GetScreenSubTitle returns it, so it stays Nothing while no record is loaded.
    ''' </summary>
    Public Property EventName As String = Nothing
    ''' <summary>
    ''' Also not a control; it is taken from the spawn parameters on first load, and
    ''' DataBinder.LoadScreenData queries the database only while it has a value.
    ''' </summary>
    Public Property ErrorLogID As Integer? = Nothing
    ''' <summary>
    ''' Each value text box is paired with a _Label property; RefreshControls clears the boxes on
    ''' first load and then writes the record's columns into them.
    ''' </summary>
    Public Property ErrorTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ErrorTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property AddedDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Holds the added time as text in the dd MMM yyyy HH:mm:ss pattern, not as a Date.
    ''' </summary>
    Public Property AddedDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property UserNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property UserNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ScreenNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ScreenNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ErrorTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ErrorTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StackTraceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StackTraceTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' All controls are built in this constructor, before any caller can read the properties.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        ' Fixed caption in white, shown on the header column's application colour set by the View.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Error Log"
            }
        ' No caption is set here, so the subtitle starts empty.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
            }
        ' The Name "CancelButton" is what code can match against an active control's Name; the 29
        ' height fits the View's 40-high button row after that cell's 10 top padding (40 - 10 =
        ' 30).
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
            }

            ' Height 23 equals the View's 29-high field row less the cell's 6 bottom padding (29 -
            ' 6 = 23).
            ErrorTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ErrorTypeNameTextBox",
                .Height = 23
            }
            ErrorTypeNameTextBox.ControlPermissions.SecurityGroup = "System"
            ' Every text box gets Invisible as its design permission type, while its label gets
            ' only the security group.
            ErrorTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            ErrorTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Error Type:"
            }
            ErrorTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            AddedDateTimeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "AddedDateTimeTextBox",
                .Height = 23
            }
            AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
            AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            AddedDateTimeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Date/Time:"
            }
            AddedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

            UserNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "UserNameTextBox",
                .Height = 23
            }
            UserNameTextBox.ControlPermissions.SecurityGroup = "System"
            UserNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            UserNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "User:"
            }
            UserNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            ScreenNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ScreenNameTextBox",
                .Height = 23
            }
            ScreenNameTextBox.ControlPermissions.SecurityGroup = "System"
            ScreenNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            ScreenNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Screen:"
            }
            ScreenNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            ' Marked multi-line, unlike the four boxes above; the View gives this row 100 height
            ' and the stack trace row 200.
            ErrorTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ErrorTextTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            ErrorTextTextBox.ControlPermissions.SecurityGroup = "System"
            ErrorTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            ErrorTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Error:"
            }
            ErrorTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

            ' Multi-line as well, for the stack trace text that RefreshControls loads from the
            ' record.
            StackTraceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "StackTraceTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            StackTraceTextBox.ControlPermissions.SecurityGroup = "System"
            StackTraceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            StackTraceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Stack Trace:"
            }
            StackTraceTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub

End Class
End Namespace
