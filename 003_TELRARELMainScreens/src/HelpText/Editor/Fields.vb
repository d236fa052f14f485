' Builds the controls for the help-text editor screen and holds the record values the screen works
' with. The constructor creates the header labels, the bottom-panel buttons, and a label and input
' control for each data field. It puts every control except the header labels and the Close button
' in the same security group, and gives the input controls a design permission type. Header labels
' reach callers through the IFields interface; the other controls and the nullable record values
' are plain public properties.
Option Strict On
Option Explicit On
Option Infer Off

Namespace HelpText.Editor
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Constructor "

    ''' <summary>
    ''' Each control is created by assigning the auto-property's backing field (the same name with a
    ''' leading underscore), and only then is its ControlPermissions reached through the property.
    ''' Reversing that order for any control would dereference Nothing. The configuration argument
    ''' is stored before any control is built.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

			' The title caption is fixed here. The subtitle gets font and colour but no caption,
			' so any subtitle text has to be set after construction.
			_HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Help Text"}

			_HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow}

      ' Close is the only bottom button with no security group and no IsDataAction flag. Save and
      ' Delete set IsDataAction and share the common security group.
      _MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
          .Name = "CancelButton",
          .Caption = "&Close",
          .Height = 29,
          .DefaultTabStop = False
      }

			' Save, Delete and Keywords are the buttons flagged IsDataAction. View File, Select
			' File and Clear set it to False, although all of them share the security group.
			_MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}

			_MainSaveButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			_MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False}

			_MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			' The button keeps its Name so that other code can find it by "AddDBCaptionKeyword".
			' Its height is 23, matching the field rows, while Save, Delete and Close are 29.
			_Main_AddDBCaptionKeywordButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Keywor&ds >>", .Name = "AddDBCaptionKeyword", .Height = 23, .IsDataAction = True}
			Main_AddDBCaptionKeywordButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			' The three file buttons (View File, Select File, Clear) are created the same way,
			' differing only in caption, access key and Name.
			_Main_ViewFileRefIDButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&View File", .Name = "ViewFileRefID", .Height = 23, .IsDataAction = False}
			Main_ViewFileRefIDButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			_Main_SelectFileButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Se&lect File", .Name = "SelectFile", .Height = 23, .IsDataAction = False}
			Main_SelectFileButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			_Main_ClearFileButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Cle&ar", .Name = "ClearFile", .Height = 23, .IsDataAction = False}
			Main_ClearFileButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

      _ColumnNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "ColumnNameTextBox", .Height = 23
      }

			' The field name and file name boxes get the NoInput design permission type. The help
			' text, active check box and video URL get Edit, so those are the fields meant for
			' input.
			ColumnNameTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
			ColumnNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoInput
      _ColumnNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Field Name:"}
			ColumnNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			' The help text is the only control marked IsRequired, and its label caption carries
			' the matching asterisk. It is multi-line and allows up to 250000 characters, compared
			' with 255 for the video URL.
			_HelpTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "HelpTextTextBox",
                .IsRequired = True,
                .MaxLength = 250000,
                .IsMultiLine = True,
                .Height = 23}

			HelpTextTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
			HelpTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
      _HelpTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Help Text: *"}
			HelpTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

      _IsActiveCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
          .Name = "IsActiveCheckBox", .Height = 23
      }

			IsActiveCheckBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
			IsActiveCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
      _IsActiveCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Active?:"}
			IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

      ' MaxLength 255 caps the typed URL length. Nothing in this class checks the URL's format.
      _VideoURLTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "VideoURLTextBox", .MaxLength = 255, .Height = 23
      }

			VideoURLTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
			VideoURLTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
			_VideoURLTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Vimeo URL:"}
			VideoURLTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			' The file name box sets no MaxLength, unlike the help text and video URL boxes.
			_FileRefFullNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "FileRefFullNameTextBox",
                .Height = 23
            }

      FileRefFullNameTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
			FileRefFullNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoInput
			_FileRefFullNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Image:"}
			FileRefFullNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

		End Sub
#End Region

		''' <summary>
		''' Held read-only for the lifetime of the instance, set once from the constructor argument.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region " Header Panel Controls "

		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' Unlike the title and subtitle, this label is not created in the constructor, so it stays
        ''' Nothing until it is assigned elsewhere.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Top Panel Controls "

		Public Property AppScreenID As Integer? = 5367

#End Region

#Region " Bottom Panel Controls "

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property Main_AddDBCaptionKeywordButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property Main_ViewFileRefIDButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property Main_SelectFileButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property Main_ClearFileButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#Region " Data Controls "

        ''' <summary>
        ''' These record values all start as Nothing, and nothing in this class sets them. Code that
        ''' uses them must treat Nothing as "not loaded" and check HasValue before reading.
        ''' </summary>
        Public Property CaptionID As Integer? = Nothing
        Public Property ColumnFullName As String = Nothing
        Public Property FileRefID As Integer? = Nothing
        Public Property HasFileRefID As Boolean? = Nothing
        Public Property HelpTextID As Integer? = Nothing

        Public Property ColumnNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ColumnNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property HelpTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HelpTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsActiveCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property VideoURLTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property VideoURLTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property FileRefFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FileRefFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

	End Class
End Namespace
