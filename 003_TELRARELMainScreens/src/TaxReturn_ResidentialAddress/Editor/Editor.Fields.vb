' Builds the controls and runtime state for a residential-address editor screen, keeps shared
' cache references that decide whether that screen's loaded data is still usable, and carries the
' parameters another screen can pass in when it opens this one. The `Fields` constructor creates
' the header labels, the toolbar buttons and each input with its caption label, then ties every
' input and label to one security group. `SCREENDATA` holds one main cache entry plus one entry
' per lookup combo box, and `IsValid` checks them in a fixed order, clearing the first stale one
' it finds. `SpawnParameters` records an incoming tax return id and flags that a spawn call was
' made.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons

Namespace TaxReturn_ResidentialAddress.Editor
    ''' <summary>
    ''' Every control property is publicly settable, so a caller can replace what the constructor
    ''' builds; the constructor fills all control properties except the user-info header label.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        ' Header Fields
        ' =================================================================
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor never assigns this label, so it stays Nothing until something outside
        ''' this class sets it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ' Screen State Fields
        ' =================================================================
        Public Property AppScreenID As Integer? = 4815

        ' Bottom Toolbar Fields
        ' =================================================================
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ' Security and runtime properties for special field states
        ' =================================================================
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' These nullable flags have three states: Nothing means not yet known, which is distinct
        ''' from False; nothing in this class sets them.
        ''' </summary>
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing

        ' Screen Field's
        ' =================================================================
        Public Property ResidenceTypeIDComboBox_Label As Label
        ''' <summary>
        ''' Each input has a matching _Label property, and the three combo boxes each have a cache
        ''' entry of the same base name in SCREENDATA.
        ''' </summary>
        Public Property ResidenceTypeIDComboBox As ComboBox
        Public Property ResidentialApartmentNoTextBox_Label As Label
        Public Property ResidentialApartmentNoTextBox As NonMaskedTextBox
        Public Property ResidentialCountryIDComboBox_Label As Label
        Public Property ResidentialCountryIDComboBox As ComboBox
        Public Property ResidentialCountyTextBox_Label As Label
        Public Property ResidentialCountyTextBox As NonMaskedTextBox
        Public Property ResidentialPostCodeTextBox_Label As Label
        Public Property ResidentialPostCodeTextBox As NonMaskedTextBox
        Public Property ResidentialStreetAddressTextBox_Label As Label
        Public Property ResidentialStreetAddressTextBox As NonMaskedTextBox
        Public Property ResidentialTownTextBox_Label As Label
        Public Property ResidentialTownTextBox As NonMaskedTextBox
        Public Property ResidentialUSStateIDComboBox_Label As Label
        Public Property ResidentialUSStateIDComboBox As ComboBox

        ''' <summary>
        ''' Each input is created first and then given the security group and a Dimmed design
        ''' permission; its caption label gets only the security group, so the Dimmed setting
        ''' applies to inputs and not to labels.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Residential Address"}
            ' The subtitle is styled here but gets no caption, unlike the title.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only the Save button is marked as a data action and placed in the security group;
            ' Close gets neither, so the group's permissions do not govern it.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Combo boxes get no MaxLength; every text box below gets its own limit, and each Name
            ' string matches its property name.
            ResidenceTypeIDComboBox = New ComboBox With {.Name = "ResidenceTypeIDComboBox", .Height = 23}
            ResidenceTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidenceTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidenceTypeIDComboBox_Label = New Label With {.Caption = "Type of Living Quarters?:"}
            ResidenceTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength caps the apartment number at six characters, so a seventh typed character
            ' is not accepted.
            ResidentialApartmentNoTextBox = New NonMaskedTextBox With {.Name = "ResidentialApartmentNoTextBox", .Height = 23, .MaxLength = 6}
            ResidentialApartmentNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialApartmentNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialApartmentNoTextBox_Label = New Label With {.Caption = "Apartment No (optional):"}
            ResidentialApartmentNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ResidentialCountryIDComboBox = New ComboBox With {.Name = "ResidentialCountryIDComboBox", .Height = 23}
            ResidentialCountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialCountryIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialCountryIDComboBox_Label = New Label With {.Caption = "Country:"}
            ResidentialCountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ResidentialCountyTextBox = New NonMaskedTextBox With {.Name = "ResidentialCountyTextBox", .Height = 23, .MaxLength = 17}
            ResidentialCountyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialCountyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialCountyTextBox_Label = New Label With {.Caption = "County:"}
            ResidentialCountyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ResidentialPostCodeTextBox = New NonMaskedTextBox With {.Name = "ResidentialPostCodeTextBox", .Height = 23, .MaxLength = 10}
            ResidentialPostCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialPostCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialPostCodeTextBox_Label = New Label With {.Caption = "Post / Zip Code:"}
            ResidentialPostCodeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ResidentialStreetAddressTextBox = New NonMaskedTextBox With {.Name = "ResidentialStreetAddressTextBox", .Height = 23, .MaxLength = 58}
            ResidentialStreetAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialStreetAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialStreetAddressTextBox_Label = New Label With {.Caption = "Street Address:"}
            ResidentialStreetAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ResidentialTownTextBox = New NonMaskedTextBox With {.Name = "ResidentialTownTextBox", .Height = 23, .MaxLength = 40}
            ResidentialTownTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialTownTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialTownTextBox_Label = New Label With {.Caption = "Town / City:"}
            ResidentialTownTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ResidentialUSStateIDComboBox = New ComboBox With {.Name = "ResidentialUSStateIDComboBox", .Height = 23}
            ResidentialUSStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ResidentialUSStateIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Dimmed
            ResidentialUSStateIDComboBox_Label = New Label With {.Caption = "US State:"}
            ResidentialUSStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

    End Class

    ''' <summary>
    ''' A Module's members are shared, so every editor instance sees the same cache references;
    ''' CacheItem covers the screen's own data and the other three cover the combo boxes' lookup
    ''' lists.
    ''' </summary>
    Module SCREENDATA
        Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

        Property ResidenceTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Property ResidentialCountryIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Property ResidentialUSStateIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The main entry is required: if it is Nothing the result is False. The lookup entries are
        ''' optional, and any that are Nothing are skipped. An entry is stale when its id no longer
        ''' exists in the data layer's cache or its expiry time is at or before now. The first stale
        ''' entry is set to Nothing and the function returns False without checking later entries.
        ''' For example, if the main entry is fresh and the country entry has expired, the country
        ''' entry is cleared and False is returned; on the next call the country entry is Nothing
        ''' and is skipped, so the result can be True.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both the existence check and the expiry comparison. The comparison uses
            ' local DateTime.Now, and an expiry exactly equal to now counts as expired.
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' The same staleness test is applied to each lookup entry, in this order: residence
            ' type, country, then US state.
            If ResidenceTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ResidenceType.CacheExists(ResidenceTypeIDComboBox_CACHEITEM.CacheItemID) Or ResidenceTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ResidenceTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If ResidentialCountryIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Country.CacheExists(ResidentialCountryIDComboBox_CACHEITEM.CacheItemID) Or ResidentialCountryIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ResidentialCountryIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If ResidentialUSStateIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.USState.CacheExists(ResidentialUSStateIDComboBox_CACHEITEM.CacheItemID) Or ResidentialUSStateIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ResidentialUSStateIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function
    End Module

    ''' <summary>
    ''' A caller fills this before opening the screen; HasSpawnCallValue tells the screen that at
    ''' least one parameter was supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ' Common properties that should exist in ALL Spawn-capable screens
        ''' <summary>
        ''' This is the attribute which is set to TRUE when a spawn-call has been declared by an external source
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' This is the attribute which is set to TRUE when a spawn-call for the visibility state of the filter panel has been declared
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ' All UI screen parameters must start here
        Private _TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' TaxReturnID is the only screen parameter here, and its setter is the only place that
        ''' raises HasSpawnCallValue.
        ''' </summary>
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Only a non-null value sets the flag, and assigning Nothing never clears it. For
                ' example, setting 12 and then Nothing leaves the id as Nothing but
                ' HasSpawnCallValue still True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class


End Namespace
