Namespace EventLog.Editor
''' <summary>
''' Holds the editor's header, close button and the event log's fields; every text box and its label
''' carry the same security group literal.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Assigned once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Title and subtitle labels are both built in the constructor, but HeaderPanelUserInfoLabel is
    ''' never assigned here, so it stays Nothing unless other code sets it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The editor Controller attaches the cancel handler to this button, so it has to exist before
    ''' the Controller is built; the constructor creates it.
    ''' </summary>
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' DataBinder.RefreshControls fills this from the record, and GetScreenSubTitle returns it, so
    ''' it is Nothing whenever no record has been loaded.
    ''' </summary>
    Public Property EventName As String = Nothing
    ''' <summary>
    ''' RefreshControls copies this from the spawn parameters on the first load, and LoadScreenData
    ''' queries the database only when it has a value.
    ''' </summary>
    Public Property EventLogID As Integer? = Nothing
    ''' <summary>
    ''' Loaded from the record by RefreshControls, but no control in the View is bound to it.
    ''' </summary>
    Public Property TrafficLightID As Integer? = Nothing
    Public Property EventStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The text boxes hold display strings, not typed values; RefreshControls formats each record
    ''' value into text before assigning it.
    ''' </summary>
    Public Property EventStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StartLocalDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' RefreshControls formats the date as "dd MMM yyyy HH:mm:ss", so a start of 14:05:09 on 3
    ''' March 2021 shows as "03 Mar 2021 14:05:09"; a null date formats to an empty string.
    ''' </summary>
    Public Property StartLocalDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property EndLocalDateTimeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property EndLocalDateTimeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property EventSecondsTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Uses the "n0" format, so 12345 seconds shows as "12,345" under an English culture and a null
    ''' value shows as empty text.
    ''' </summary>
    Public Property EventSecondsTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ParameterTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ParameterTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' All controls are built in this constructor, before any caller can read the properties.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        ' This caption stays fixed; the View puts this label in the first 32-high row of the
        ' header section.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Event Log"
            }
        ' No caption is set here; the label starts empty, unlike the title.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
            }
        ' Height 29 fits the footer's 40-high button row after the cell's 10 top padding: 10 + 29
        ' = 39.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
            }

            ' Height 23 plus the 6 bottom padding each cell gets in the View gives 23 + 6 = 29,
            ' which is exactly the row height used for the first four fields.
            EventStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "EventStatusNameTextBox",
                .Height = 23
            }
            ' "System" is the same group literal that the List screen checks before it builds
            ' anything; each text box and its label here use it.
            EventStatusNameTextBox.ControlPermissions.SecurityGroup = "System"
            ' Every text box sets this design permission type, but the labels set only the
            ' security group.
            EventStatusNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            EventStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Event Status:"
            }
            EventStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

            StartLocalDateTimeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "StartLocalDateTimeTextBox",
                .Height = 23
            }
            StartLocalDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
            StartLocalDateTimeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            StartLocalDateTimeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Start Date/Time:"
            }
            StartLocalDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

            EndLocalDateTimeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "EndLocalDateTimeTextBox",
                .Height = 23
            }
            EndLocalDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
            EndLocalDateTimeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            EndLocalDateTimeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "End Date/Time:"
            }
            EndLocalDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

            EventSecondsTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "EventSecondsTextBox",
                .Height = 23
            }
            EventSecondsTextBox.ControlPermissions.SecurityGroup = "System"
            EventSecondsTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            EventSecondsTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Duration (secs):"
            }
            EventSecondsTextBox_Label.ControlPermissions.SecurityGroup = "System"

            ' This is multi-line, unlike the four boxes above, and the View gives its row 100
            ' pixels instead of 29.
            ParameterTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ParameterTextTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            ParameterTextTextBox.ControlPermissions.SecurityGroup = "System"
            ParameterTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            ParameterTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Parameters:"
            }
            ParameterTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

            ' This is multi-line too, and its row in the View is 200 high, the tallest one on the
            ' screen.
            NotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            NotesTextBox.ControlPermissions.SecurityGroup = "System"
            NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            NotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub

End Class
End Namespace
