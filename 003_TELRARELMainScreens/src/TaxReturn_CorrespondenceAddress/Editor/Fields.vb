' Builds the controls for an editor screen headed "IRS Correspondence Address", keeps the cached
' lookup data that screen depends on, and carries the values passed in when the screen is opened.
' The Fields constructor creates the header labels, the Close and Save buttons, three combo boxes
' and five text boxes, each input with its own caption label. Every control except the two header
' labels and the Close button is put in the "TDO Submissions" security group. The SCREENDATA
' module holds cache items shared across the process, and IsValid checks them in a fixed order
' against the data layer and their expiry times. SpawnParameters records a TaxReturnID and raises
' HasSpawnCallValue once a real value arrives.
Option Explicit On
Option Infer Off
Option Strict On
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_CorrespondenceAddress.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once in the constructor and read-only for the life of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(configuration As Configuration)

            _cfg = configuration

            ' Title label uses size 14 on white with a fixed caption; the subtitle below uses size
            ' 12 on yellow and gets no caption here. HeaderPanelUserInfoLabel is not assigned by
            ' this constructor, so it stays Nothing after construction.
            HeaderPanelTitleLabel =
                New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "IRS Correspondence Address"
                    }

            HeaderPanelSubTitleLabel =
                New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
                    }

            ' Close button: height 29 to match Save, and DefaultTabStop is False on both buttons.
            ' Unlike the other controls, it gets no security group.
            MainCancelButton =
                New RalnoRo.WinForms.Controls.Buttons.Button With {
                    .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' Only the Save button is flagged IsDataAction.
            MainSaveButton =
                New RalnoRo.WinForms.Controls.Buttons.Button With {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False
                }
            ' Save gets the security group but, unlike the input controls, no
            ' DesignPermissionType.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Combo boxes and text boxes all use height 23, so the inputs line up in one row
            ' height.
            CorrespondenceAddressYNAnswerIDComboBox _
                 = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                     .Name = "CorrespondenceAddressYNAnswerIDComboBox",
                     .Height = 23
                 }
            CorrespondenceAddressYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Each input control gets ReadWrite as its design permission. The caption labels only
            ' receive the security group.
            CorrespondenceAddressYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceAddressYNAnswerIDComboBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "IRS Correspondence Address?:"
                }
            CorrespondenceAddressYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength caps typed input per field: 6 for apartment, 17 county, 10 post code, 58
            ' street and 40 town. Raising one here lets the screen accept longer text than before.
            CorrespondenceApartmentNoTextBox _
                = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                    .Name = "CorrespondenceApartmentNoTextBox",
                    .MaxLength = 6,
                    .Height = 23
                }
            CorrespondenceApartmentNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondenceApartmentNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceApartmentNoTextBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "Apartment No (optional):"
                }
            CorrespondenceApartmentNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Country, US state and the yes/no answer are combo boxes; each has a matching cache
            ' item in SCREENDATA that IsValid checks.
            CorrespondenceCountryIDComboBox _
                = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                     .Name = "CorrespondenceCountryIDComboBox",
                     .Height = 23
                }
            CorrespondenceCountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondenceCountryIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceCountryIDComboBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "Country:"
                }
            CorrespondenceCountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CorrespondenceCountyTextBox _
                = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                    .Name = "CorrespondenceCountyTextBox",
                    .MaxLength = 17,
                    .Height = 23
                }
            CorrespondenceCountyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondenceCountyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceCountyTextBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "County:"
                }
            CorrespondenceCountyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CorrespondencePostCodeTextBox _
                = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                    .Name = "CorrespondencePostCodeTextBox",
                    .MaxLength = 10,
                    .Height = 23
                }
            CorrespondencePostCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondencePostCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondencePostCodeTextBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "Post / Zip Code:"
                }
            CorrespondencePostCodeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CorrespondenceStreetAddressTextBox _
                = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                    .Name = "CorrespondenceStreetAddressTextBox",
                    .MaxLength = 58,
                    .Height = 23
                }
            CorrespondenceStreetAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondenceStreetAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceStreetAddressTextBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "Street Address:"
                }
            CorrespondenceStreetAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CorrespondenceTownTextBox _
                = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                    .Name = "CorrespondenceTownTextBox",
                    .MaxLength = 40,
                    .Height = 23
                }
            CorrespondenceTownTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondenceTownTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceTownTextBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "Town / City:"
                }
            CorrespondenceTownTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CorrespondenceUSStateIDComboBox _
                = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                    .Name = "CorrespondenceUSStateIDComboBox",
                    .Height = 23
                }
            CorrespondenceUSStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CorrespondenceUSStateIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite


            CorrespondenceUSStateIDComboBox_Label _
                = New RalnoRo.WinForms.Controls.Labels.Label With {
                    .Caption = "US State:"
                }
            CorrespondenceUSStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

#Region "Framework Default Field Overrides: Never removed"
        ''' <summary>
        ''' The two header labels carry explicit Implements clauses onto the IFields interface.
        ''' HeaderPanelUserInfoLabel implements the interface too but is not created in the
        ''' constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' AppScreenID starts at 4816 for every new instance; the other nullable values start as
        ''' Nothing, so "not set" stays distinct from 0 or False.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4816
        ''' <summary>
        ''' The Save and Cancel buttons have no Implements clause, unlike the header labels above.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientID As Integer? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
#End Region

        ''' <summary>
        ''' Each caption label is kept as its own property next to the input it describes, so they
        ''' can be placed and secured separately.
        ''' </summary>
        Public Property CorrespondenceAddressYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceAddressYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property CorrespondenceApartmentNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceApartmentNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CorrespondenceCountryIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceCountryIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property CorrespondenceCountyTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceCountyTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CorrespondencePostCodeTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondencePostCodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CorrespondenceStreetAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceStreetAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CorrespondenceTownTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceTownTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CorrespondenceUSStateIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CorrespondenceUSStateIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    End Class

    ''' <summary>
    ''' Members of a VB Module are shared, so there is one set of these cache items per process,
    ''' visible to every instance of the screen.
    ''' </summary>
    Module SCREENDATA

        ''' <summary>
        ''' Required: IsValid returns False whenever this is Nothing. The three combo cache items
        ''' below are optional, and Nothing passes their checks.
        ''' </summary>
        Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property CorrespondenceCountryIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        Public Property CorrespondenceUSStateIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks in order: main item present, main item still known to its data layer, main item
        ''' not expired, then each combo item (YN answer, country, US state) for existence and
        ''' expiry. The first failure clears only that item and returns False, so later items are
        ''' not examined on that call. Example: main item valid, country item with ExpiryDateTime
        ''' one minute ago gives country cleared, result False, and US state unchecked.
        ''' </summary>
        Public Function IsValid() As Boolean

            ' No main cache item means nothing has been loaded, so the screen data cannot be
            ' valid.
            If CacheItem Is Nothing Then

                Return False

            ElseIf Not RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheExists(CacheItem.CacheItemID) Then

                ' Cleared so the next call fails at the first branch straight away, without asking
                ' the data layer again, until a new CacheItem is assigned.
                CacheItem = Nothing
                Return False

            ElseIf CacheItem.ExpiryDateTime <= DateTime.Now Then

                ' Expiry uses <= against local DateTime.Now, so an item whose expiry equals the
                ' current moment already counts as expired.
                CacheItem = Nothing
                Return False

            ElseIf CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso
                Not RENNONOR.DataLayer.YNAnswer.CacheExists(CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM.CacheItemID) Then

                ' Once cleared to Nothing, this item no longer blocks later calls, because each
                ' combo check is skipped when its item is Nothing.
                CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False

            ElseIf CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso
                    CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                ' Same expiry rule as the main item: equal to now counts as expired.
                CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False

            ElseIf CorrespondenceCountryIDComboBox_CACHEITEM IsNot Nothing AndAlso
                Not RENNONOR.DataLayer.Country.CacheExists(CorrespondenceCountryIDComboBox_CACHEITEM.CacheItemID) Then

                ' Existence is asked of the Country data layer, not the
                ' TaxReturn_CorrespondenceAddress one, so each item is checked against its own
                ' source.
                CorrespondenceCountryIDComboBox_CACHEITEM = Nothing
                Return False

            ElseIf CorrespondenceCountryIDComboBox_CACHEITEM IsNot Nothing AndAlso
                    CorrespondenceCountryIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                ' Cleared on expiry; a following call can then return True if everything else
                ' holds.
                CorrespondenceCountryIDComboBox_CACHEITEM = Nothing
                Return False

            ElseIf CorrespondenceUSStateIDComboBox_CACHEITEM IsNot Nothing AndAlso
                Not RENNONOR.DataLayer.USState.CacheExists(CorrespondenceUSStateIDComboBox_CACHEITEM.CacheItemID) Then

                ' The US state item is the last combo checked, so it is only examined after the
                ' earlier items have all passed.
                CorrespondenceUSStateIDComboBox_CACHEITEM = Nothing
                Return False

            ElseIf CorrespondenceUSStateIDComboBox_CACHEITEM IsNot Nothing AndAlso
                    CorrespondenceUSStateIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                ' Last possible failure; clearing it here means a repeat call reaches the Else
                ' branch if nothing else has changed.
                CorrespondenceUSStateIDComboBox_CACHEITEM = Nothing
                Return False

            Else
                ' True only when the main item exists, is known to its data layer and is
                ' unexpired, and each combo item is either Nothing or both known and unexpired.
                Return True
            End If

        End Function

    End Module

    ''' <summary>
    ''' Holds the values supplied when the screen is opened, plus flags that say whether any were
    ''' supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Spawn Call Parameters"
        ''' <summary>
        ''' Both flags start False; only the TaxReturnID setter below changes HasSpawnCallValue in
        ''' this class.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

        ''' <summary>
        ''' Backing field, so the setter can update the flag as a side effect of assignment.
        ''' </summary>
        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Assigning Nothing leaves the flag as it was: once a value has been set,
                ' HasSpawnCallValue stays True even if TaxReturnID is later cleared. Example: set
                ' 5, then Nothing gives TaxReturnID Nothing but HasSpawnCallValue True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
