' Creates and holds the controls for an editor screen that shows one caption record. The screen
' has header labels, action buttons, and a label plus an input control for each field. The
' constructor builds every control at once and sets its caption, name and height. It attaches most
' controls to the same security group string, and the input controls also get a design permission
' of Edit or View. The nullable ID properties start as Nothing and hold the record's keys. All
' control properties are public and settable, so other code can place, fill or replace them after
' construction.
Imports System.Runtime.CompilerServices
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security

Namespace TaxReturnTypeCaption.Editor

   ''' <summary>
   ''' Only the three header label properties satisfy IFields. Every other member is reachable only
   ''' through the concrete Fields type.
   ''' </summary>
   Public Class Fields : Implements IFields

      ''' <summary>
      ''' Holds the configuration passed to the constructor. No member shown here reads it.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

#Region "Shared methods"

      Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
      Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
      ''' <summary>
      ''' The constructor never assigns this label, so it stays Nothing until some other code sets
      ''' it.
      ''' </summary>
      Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

      ''' <summary>
      ''' A nullable value that every instance starts with at this fixed number. Callers can
      ''' overwrite it or set it to Nothing.
      ''' </summary>
      Public Property AppScreenID As Integer? = 4369

#End Region

      Public Property MainSaveButton As Buttons.Button
      Public Property MainCancelButton As Buttons.Button
      Public Property MainDeleteButton As Buttons.Button
      Public Property Main_AddDBCaptionKeywordButton As Buttons.Button

      Public Sub New(ByVal configuration As Configuration)
         _cfg = configuration

         ' The title gets a fixed caption, but the subtitle is left without one and shows nothing
         ' until a caption is assigned.
         HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Web Caption"}
         HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

         ' The Close button has no security group and no IsDataAction flag, unlike Save and
         ' Delete. It is therefore not tied to the permission group set on the other buttons.
         MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
         ' Save and Delete are marked as data actions and share the group used by the field
         ' controls.
         MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
         MainSaveButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         MainDeleteButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
         MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         ' This button is 23 high, matching the input controls rather than the 29 of the main
         ' buttons. It leaves DefaultTabStop at its default, whereas the other buttons set it to
         ' False.
         Main_AddDBCaptionKeywordButton = New Buttons.Button With {.Caption = "Keywor&ds >>", .Name = "AddDBCaptionKeyword", .Height = 23, .IsDataAction = True}
         Main_AddDBCaptionKeywordButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         ' Caption and InternalNotes are the only controls given a MaxLength of 250000. Both are
         ' multiline but start at a height of 23.
         CaptionTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CaptionTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
         CaptionTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         CaptionTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         ' Labels only get the security group. None of them is given a DesignPermissionType.
         CaptionTextBox_Label = New Labels.Label With {.Caption = "Caption:"}
         CaptionTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         ' The three combo boxes get no items or data source here, so they start empty until other
         ' code fills them.
         CCHExportQuestionInfoStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "CCHExportQuestionInfoStatusIDComboBox", .Height = 23}
         CCHExportQuestionInfoStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         CCHExportQuestionInfoStatusIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         CCHExportQuestionInfoStatusIDComboBox_Label = New Labels.Label With {.Caption = "Include in CCH Export?:"}
         CCHExportQuestionInfoStatusIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         CCHImportQuestionInfoStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "CCHImportQuestionInfoStatusIDComboBox", .Height = 23}
         CCHImportQuestionInfoStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         CCHImportQuestionInfoStatusIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         CCHImportQuestionInfoStatusIDComboBox_Label = New Labels.Label With {.Caption = "Include in CCH Import?:"}
         CCHImportQuestionInfoStatusIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         ' ColumnName, MasterCaption, ScreenFullCaption and TaxReturnTypeFullName get View, which
         ' marks them as display-only. Caption, InternalNotes and the three combo boxes get Edit.
         ColumnNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ColumnNameTextBox", .Height = 23}
         ColumnNameTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         ColumnNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
         ColumnNameTextBox_Label = New Labels.Label With {.Caption = "Field Name:"}
         ColumnNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         CopyQuestionInfoStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "CopyQuestionInfoStatusIDComboBox", .Height = 23}
         CopyQuestionInfoStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         CopyQuestionInfoStatusIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         CopyQuestionInfoStatusIDComboBox_Label = New Labels.Label With {.Caption = "Include in Copy?:"}
         CopyQuestionInfoStatusIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         InternalNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "InternalNotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
         InternalNotesTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         InternalNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
         InternalNotesTextBox_Label = New Labels.Label With {.Caption = "Internal Notes:"}
         InternalNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         ' MasterCaption is multiline like Caption but sets no MaxLength, so it keeps the
         ' control's default limit.
         MasterCaptionTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "MasterCaptionTextBox", .IsMultiLine = True, .Height = 23}
         MasterCaptionTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         MasterCaptionTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
         MasterCaptionTextBox_Label = New Labels.Label With {.Caption = "Master Caption:"}
         MasterCaptionTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         ScreenFullCaptionTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ScreenFullCaptionTextBox", .Height = 23}
         ScreenFullCaptionTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         ScreenFullCaptionTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
         ScreenFullCaptionTextBox_Label = New Labels.Label With {.Caption = "Screen:"}
         ScreenFullCaptionTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"

         TaxReturnTypeFullNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxReturnTypeFullNameTextBox", .Height = 23}
         TaxReturnTypeFullNameTextBox.ControlPermissions.SecurityGroup = "TDO Version and Captions"
         TaxReturnTypeFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
         TaxReturnTypeFullNameTextBox_Label = New Labels.Label With {.Caption = "TDO Version:"}
         TaxReturnTypeFullNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Version and Captions"
      End Sub

      ''' <summary>
      ''' These keys default to Nothing, meaning no record is loaded. Code that saves or deletes
      ''' should check HasValue before using them.
      ''' </summary>
      Public Property CaptionID As Integer? = Nothing
      Public Property TaxReturnTypeCaptionID As Integer? = Nothing
      Public Property TaxReturnTypeID As Integer? = Nothing
      Public Property TrafficLightID As Integer? = Nothing

      ''' <summary>
      ''' These auto-properties are declared after the constructor but are assigned inside it.
      ''' Declaration order does not matter, and each one is non-Nothing once New returns.
      ''' </summary>
      Public Property CaptionTextBox As TextBoxes.NonMaskedTextBox
      Public Property CaptionTextBox_Label As Labels.Label
      Public Property CCHExportQuestionInfoStatusIDComboBox As ComboBoxes.ComboBox
      Public Property CCHExportQuestionInfoStatusIDComboBox_Label As Labels.Label
      Public Property CCHImportQuestionInfoStatusIDComboBox As ComboBoxes.ComboBox
      Public Property CCHImportQuestionInfoStatusIDComboBox_Label As Labels.Label
      Public Property ColumnNameTextBox As TextBoxes.NonMaskedTextBox
      Public Property ColumnNameTextBox_Label As Labels.Label
      Public Property CopyQuestionInfoStatusIDComboBox As ComboBoxes.ComboBox
      Public Property CopyQuestionInfoStatusIDComboBox_Label As Labels.Label
      Public Property InternalNotesTextBox As TextBoxes.NonMaskedTextBox
      Public Property InternalNotesTextBox_Label As Labels.Label
      Public Property MasterCaptionTextBox As TextBoxes.NonMaskedTextBox
      Public Property MasterCaptionTextBox_Label As Labels.Label
      Public Property ScreenFullCaptionTextBox As TextBoxes.NonMaskedTextBox
      Public Property ScreenFullCaptionTextBox_Label As Labels.Label
      Public Property TaxReturnTypeFullNameTextBox As TextBoxes.NonMaskedTextBox
      Public Property TaxReturnTypeFullNameTextBox_Label As Labels.Label

   End Class

End Namespace
