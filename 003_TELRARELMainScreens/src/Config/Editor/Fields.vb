' The Fields class builds the controls for a configuration editor screen in its constructor:
' header labels, Close and Save buttons, a date/time picker, six address text boxes and a
' website-offline check box, each input paired with a caption label. Every input control and its
' label is put in the "Admin" security group, and the inputs are additionally marked as Restricted
' for design permission. The SCREENDATA module keeps one shared cache item for the screen, and
' IsValid discards it once the data layer no longer has it or it has expired. SpawnParameters
' carries an optional ConfigID and raises HasSpawnCallValue when a value is supplied.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Imports TELRAREL.Common

Namespace Config.Editor

''' <summary>
''' Implements IFields, so the header label properties are reached through that interface, while the
''' screen controls and entity values below are plain public properties filled in the constructor or
''' left at their defaults.
''' </summary>
Public Class Fields
    Implements IFields


    ''' <summary>
    ''' Assigned once in the constructor from the caller's argument and read-only afterwards, so it
    ''' cannot be swapped for another Configuration during the instance's lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelPictureBox --------------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Total Tax Options"}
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
        ' Only the Save button gets a security group; the Close button is built with no
        ' ControlPermissions settings at all, and both buttons opt out of default tab stops.
        With MainSaveButton.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'CurrentDateTimeDateTimePicker --------------------------------------------------------------------------------------
        CurrentDateTimeDateTimePicker = New DateTimePicker With {.Name = "CurrentDateTimeDateTimePicker", .MinValue = "01/01/1900 00:00", .MaxValue = "01/01/2050 00:00", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
        ' The picker displays values with the pattern "dd MMM yyyy HH:mm", i.e. two-digit day,
        ' abbreviated month name, four-digit year and 24-hour time, within the string-given
        ' MinValue and MaxValue bounds.
        With CurrentDateTimeDateTimePicker.ControlPermissions
            .SecurityGroup = "Admin"
            ' Input controls set both SecurityGroup and DesignPermissionType Restricted, while
            ' their caption labels set only SecurityGroup; the same split is repeated for every
            ' field pair below.
            .DesignPermissionType = PermissionType.Restricted
        End With
        'CurrentDateTimeDateTimePicker_Label ----------------------------------------------------------------------------
        CurrentDateTimeDateTimePicker_Label = New Label With {.Caption = "Current Date/Time:"}
        With CurrentDateTimeDateTimePicker_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'EngagementLetterCCEmailAddressTextBox ------------------------------------------------------------------------------
        EngagementLetterCCEmailAddressTextBox = New NonMaskedTextBox With {.Name = "EngagementLetterCCEmailAddressTextBox", .MaxLength = 100, .Height = 23}
        ' All six address text boxes share MaxLength 100 and Height 23, so an address longer than
        ' 100 characters cannot be entered in any of them.
        With EngagementLetterCCEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'EngagementLetterCCEmailAddressTextBox_Label --------------------------------------------------------------------
        EngagementLetterCCEmailAddressTextBox_Label = New Label With {.Caption = "Engagement Letter cc Address:"}
        With EngagementLetterCCEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'ETOTaxReturnNotificationEmailAddressTextBox -------------------------------------------------------------------------
        ETOTaxReturnNotificationEmailAddressTextBox = New NonMaskedTextBox With {.Name = "ETOTaxReturnNotificationEmailAddressTextBox", .MaxLength = 100, .Height = 23}
        With ETOTaxReturnNotificationEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'ETOTaxReturnNotificationEmailAddressTextBox_Label ----------------------------------------------------------------
        ETOTaxReturnNotificationEmailAddressTextBox_Label = New Label With {.Caption = "ETO Notification Address:"}
        With ETOTaxReturnNotificationEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'EUSTTaxReturnNotificationEmailAddressTextBox ----------------------------------------------------------------------
        EUSTTaxReturnNotificationEmailAddressTextBox = New NonMaskedTextBox With {.Name = "EUSTTaxReturnNotificationEmailAddressTextBox", .MaxLength = 100, .Height = 23}
        With EUSTTaxReturnNotificationEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'EUSTTaxReturnNotificationEmailAddressTextBox_Label ----------------------------------------------------------------
        EUSTTaxReturnNotificationEmailAddressTextBox_Label = New Label With {.Caption = "EUST Notification Address:"}
        With EUSTTaxReturnNotificationEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'FFTaxReturnNotificationEmailAddressTextBox ----------------------------------------------------------------------------
        FFTaxReturnNotificationEmailAddressTextBox = New NonMaskedTextBox With {.Name = "FFTaxReturnNotificationEmailAddressTextBox", .MaxLength = 100, .Height = 23}
        With FFTaxReturnNotificationEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'FFTaxReturnNotificationEmailAddressTextBox_Label ----------------------------------------------------------------
        FFTaxReturnNotificationEmailAddressTextBox_Label = New Label With {.Caption = "FF Notification Address:"}
        With FFTaxReturnNotificationEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'IsWebsiteOfflineCheckBox -----------------------------------------------------------------------------------------
        IsWebsiteOfflineCheckBox = New CheckBox With {.Name = "IsWebsiteOfflineCheckBox", .Height = 23}
        ' The check box follows the same permission pattern as the text boxes; its Name matches
        ' the property name, as with every input control here.
        With IsWebsiteOfflineCheckBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'IsWebsiteOfflineCheckBox_Label --------------------------------------------------------------------------------
        IsWebsiteOfflineCheckBox_Label = New Label With {.Caption = "Website Offline?:"}
        With IsWebsiteOfflineCheckBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'TestEmailAddressTextBox ------------------------------------------------------------------------------
        TestEmailAddressTextBox = New NonMaskedTextBox With {.Name = "TestEmailAddressTextBox", .MaxLength = 100, .Height = 23}
        With TestEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'TestEmailAddressTextBox_Label --------------------------------------------------------------------------------
        TestEmailAddressTextBox_Label = New Label With {.Caption = "Test Email Address:"}
        With TestEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

        'TrainingTaxReturnNotificationEmailAddressTextBox -------------------------------------------------------------------------
        TrainingTaxReturnNotificationEmailAddressTextBox = New NonMaskedTextBox With {.Name = "TrainingTaxReturnNotificationEmailAddressTextBox", .MaxLength = 100, .Height = 23}
        With TrainingTaxReturnNotificationEmailAddressTextBox.ControlPermissions
            .SecurityGroup = "Admin"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'TrainingTaxReturnNotificationEmailAddressTextBox_Label ----------------------------------------------------------------
        TrainingTaxReturnNotificationEmailAddressTextBox_Label = New Label With {.Caption = "Training Notification Address:"}
        With TrainingTaxReturnNotificationEmailAddressTextBox_Label.ControlPermissions
            .SecurityGroup = "Admin"
        End With

    End Sub

#Region " Header "

    ''' <summary>
    ''' The constructor assigns only the title and subtitle labels, so HeaderPanelUserInfoLabel
    ''' remains Nothing on a freshly built Fields instance.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' Defaults to 4121 for every new instance; being a read/write property, a caller can replace
    ''' it after construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4121
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#Region " Screen - Entity Fields "

    ''' <summary>
    ''' Both entity values start as Nothing and nothing in this class assigns them, so callers must
    ''' set them before relying on HasValue.
    ''' </summary>
    Public Property ConfigID as integer? = Nothing
    Public Property PrevIsWebsiteOffline as boolean? = Nothing

#End Region

#Region " Screen "

    Public Property CurrentDateTimeDateTimePicker_Label As Label
    Public Property CurrentDateTimeDateTimePicker As DateTimePicker
    Public Property EngagementLetterCCEmailAddressTextBox_Label As Label
    Public Property EngagementLetterCCEmailAddressTextBox As NonMaskedTextBox
    Public Property ETOTaxReturnNotificationEmailAddressTextBox_Label As Label
    Public Property ETOTaxReturnNotificationEmailAddressTextBox As NonMaskedTextBox
    Public Property EUSTTaxReturnNotificationEmailAddressTextBox_Label As Label
    Public Property EUSTTaxReturnNotificationEmailAddressTextBox As NonMaskedTextBox
    Public Property FFTaxReturnNotificationEmailAddressTextBox_Label As Label
    Public Property FFTaxReturnNotificationEmailAddressTextBox As NonMaskedTextBox
    Public Property IsWebsiteOfflineCheckBox_Label As Label
    Public Property IsWebsiteOfflineCheckBox As CheckBox
    Public Property TestEmailAddressTextBox_Label As Label
    Public Property TestEmailAddressTextBox As NonMaskedTextBox
    Public Property TrainingTaxReturnNotificationEmailAddressTextBox_Label As Label
    Public Property TrainingTaxReturnNotificationEmailAddressTextBox As NonMaskedTextBox
#End Region

End Class



'Screen Entity CacheItem
Friend Module SCREENDATA
    ''' <summary>
    ''' Module-level property, so one CacheItem is shared by all code that uses SCREENDATA rather
    ''' than held per screen instance.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns False when no item is held; otherwise asks the data layer whether the item's
    ''' CacheItemID still exists and compares ExpiryDateTime with the current time, and returns True
    ''' only if both checks pass.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not Helpers.RENNONOR.DataLayer.Config.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Because the condition uses Or rather than OrElse, both the existence check and the
            ' expiry comparison run; an expiry exactly equal to Date.Now counts as expired, and
            ' clearing the item makes later calls return False from the first branch without
            ' querying the data layer.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function
End Module

''' <summary>
''' Carries values passed when the screen is spawned; only ConfigID is defined here, and its setter
''' drives the HasSpawnCallValue flag.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

#Region " ISpawnParameters "

    ''' <summary>
    ''' Both flags start False; HasSpawnCallValue becomes True only through the ConfigID setter, and
    ''' nothing in this class sets HasVisibleFilterSpawnCallValue.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region " Screen "

    ''' <summary>
    ''' Backing field for ConfigID, needed because the property setter has side effects that an
    ''' auto-property could not perform.
    ''' </summary>
    Private _ConfigID As Integer? = Nothing
    Public Property ConfigID() As Integer?
        Get
            Return Me._ConfigID
        End Get

        Set(ByVal value As Integer?)
            Me._ConfigID = value
            ' The flag is only ever raised, never cleared: setting ConfigID to 7 and then to
            ' Nothing leaves ConfigID empty while HasSpawnCallValue stays True.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

#End Region
End Class

End Namespace
