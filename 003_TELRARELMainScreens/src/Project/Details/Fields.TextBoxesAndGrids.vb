' Declares the controls of a project details screen as settable properties, implementing IFields.
' Nearly every data control is paired with a Label through a Name/Name_Label naming convention,
' and several Grid properties follow. The class holds no logic: each member is a plain
' auto-property, so nothing is created here and every reference stays Nothing until assigned.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Namespace Project.Details

    Partial Public Class Fields
        Implements IFields


#Region "Properties"

        ''' <summary>
        ''' Nullable integer with no paired control or label; Nothing means no value is held.
        ''' </summary>
        Public Property TrafficLightID As Integer?

        Public Property AssignedToTeamRoleNameTextBox_Label As Label
        Public Property AssignedToTeamRoleNameTextBox As NonMaskedTextBox

        Public Property AssignedToWorkflowStatusNameTextBox_Label As Label
        Public Property AssignedToWorkflowStatusNameTextBox As NonMaskedTextBox

        Public Property CCHFormIDTextBox_Label As Label
        ''' <summary>
        ''' Numeric masked boxes are typed by the value they carry, so this form ID is held as a
        ''' whole Integer.
        ''' </summary>
        Public Property CCHFormIDTextBox As MaskedNumericTextBox(Of Integer)

        Public Property ClientNameTextBox_Label As Label
        Public Property ClientNameTextBox As NonMaskedTextBox

        Public Property ClientRefTextBox_Label As Label
        Public Property ClientRefTextBox As NonMaskedTextBox

        Public Property CompositeDueDateTextBox_Label As Label
        ''' <summary>
        ''' Date boxes are typed Date?, so the value type allows an absent date instead of forcing a
        ''' default one.
        ''' </summary>
        Public Property CompositeDueDateTextBox As MaskedDateTimeTextBox(Of Date?)

        Public Property CurrentCountryNameTextBox_Label As Label
        Public Property CurrentCountryNameTextBox As NonMaskedTextBox

        Public Property FilingMethodNameTextBox_Label As Label
        Public Property FilingMethodNameTextBox As NonMaskedTextBox

        Public Property FormQtyTextBox_Label As Label
        Public Property FormQtyTextBox As MaskedNumericTextBox(Of Integer)

        Public Property InHouseDaysTextBox_Label As Label
        ''' <summary>
        ''' Decimal here, unlike the Integer KPI day counts, so in-house days can hold a fraction
        ''' such as 2.5.
        ''' </summary>
        Public Property InHouseDaysTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property InHouseKPIDaysTextBox_Label As Label
        Public Property InHouseKPIDaysTextBox As MaskedNumericTextBox(Of Integer)

        Public Property InHouseKPIStatusNameTextBox_Label As Label
        Public Property InHouseKPIStatusNameTextBox As NonMaskedTextBox

        Public Property IsUrgentCheckBox_Label As Label
        ''' <summary>
        ''' Fully qualified because its namespace is not among the Imports, unlike the label, text
        ''' box and grid types.
        ''' </summary>
        Public Property IsUrgentCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property KPIDeliveryDateTextBox_Label As Label
        Public Property KPIDeliveryDateTextBox As MaskedDateTimeTextBox(Of Date?)

        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox

        Public Property OfficeNameTextBox_Label As Label
        Public Property OfficeNameTextBox As NonMaskedTextBox

        Public Property OriginalDueDateTextBox_Label As Label
        Public Property OriginalDueDateTextBox As MaskedDateTimeTextBox(Of Date?)

        Public Property ParentProjectShortNameTextBox_Label As Label
        Public Property ParentProjectShortNameTextBox As NonMaskedTextBox

        Public Property ProjectComplexityNameTextBox_Label As Label
        Public Property ProjectComplexityNameTextBox As NonMaskedTextBox

        Public Property ProjectComplexityNotesTextBox_Label As Label
        Public Property ProjectComplexityNotesTextBox As NonMaskedTextBox

        Public Property ProjectNameTextBox_Label As Label
        Public Property ProjectNameTextBox As NonMaskedTextBox

        Public Property ProjectStatusNameTextBox_Label As Label
        Public Property ProjectStatusNameTextBox As NonMaskedTextBox

        Public Property ProjectTypeFullNameTextBox_Label As Label
        Public Property ProjectTypeFullNameTextBox As NonMaskedTextBox

        Public Property RoleKPIDaysTextBox_Label As Label
        Public Property RoleKPIDaysTextBox As MaskedNumericTextBox(Of Integer)

        Public Property RoleKPIStatusNameTextBox_Label As Label
        Public Property RoleKPIStatusNameTextBox As NonMaskedTextBox

        Public Property TaxAuthorityNameTextBox_Label As Label
        Public Property TaxAuthorityNameTextBox As NonMaskedTextBox

        Public Property TaxYearTextTextBox_Label As Label
        Public Property TaxYearTextTextBox As NonMaskedTextBox

        Public Property TeamRoleDaysTextBox_Label As Label
        Public Property TeamRoleDaysTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property WorkflowTypeNameTextBox_Label As Label
        Public Property WorkflowTypeNameTextBox As NonMaskedTextBox


        ''' <summary>
        ''' The selector is a text box, a label and a separate Button instead of one control, so
        ''' code using it must handle all three properties.
        ''' </summary>
        Public Property AssignedToUIDSelector_Label As Label
        Public Property AssignedToUIDSelector As NonMaskedTextBox
        Public Property AssignedToUIDSelector_Button As Button

        ''' <summary>
        ''' The numeric identity behind the selector is kept apart from the text shown in
        ''' AssignedToUIDSelector. It is Nothing when none is held.
        ''' </summary>
        Public Property AssignedToUID As Integer?

#End Region
        ''' <summary>
        ''' Grids have no paired labels, unlike the fields above, and they sit outside the
        ''' Properties region.
        ''' </summary>
        Public Property ProjectActionGrid As Grid
        Public Property ClientExtensionTypeGrid As Grid
        Public Property Project_RelatedGrid As Grid
        Public Property Project_ChildGrid As Grid
        Public Property ProjectQualityGrid As Grid
        Public Property LegacyProjectGrid As Grid

    End Class

End Namespace
