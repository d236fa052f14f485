' Builds and holds the controls for a quality assessment editor screen: header labels, Save and
' Close buttons, and label/input pairs for three quality ratings, their descriptions, notes and
' read-only project and assessor details. The constructor creates the controls and sets their
' names, captions, fonts and heights. It puts most of them in the "QA" security group, and each
' input also gets a design-time Editable or ReadOnly permission. The nullable state properties
' start as Nothing and are only held here for other code to fill and read. An instance must be
' built with New before any control property is read, because the controls are assigned only
' there.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ProjectQuality.Editor
    ''' <summary>
    ''' The three header labels are reachable through IFields; every other control and state
    ''' property is available only through this concrete class.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds the Configuration passed to New; being ReadOnly, it can be assigned only in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        'Page Header fields
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' A nullable screen identifier preset to a fixed value instead of Nothing, so it already
        ''' has a value right after construction; callers may still replace it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5035

        ''' <summary>
        ''' Created in the constructor, but only the Save button is given a security group there.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' These four values are Nothing until other code sets them, so Nothing means "not yet
        ''' known", as distinct from False or an empty string.
        ''' </summary>
        Public Property CanNotEditProjectQuality As Boolean? = Nothing
        Public Property IsProjectComplete As Boolean? = Nothing
        Public Property ProjectFullName As String = Nothing
        Public Property ProjectQualityID As Integer? = Nothing

        ''' <summary>
        ''' Controls come in pairs, an input plus a "_Label" caption. The three quality description
        ''' boxes are the exception, since none of them has a label.
        ''' </summary>
        Public Property AssessmentNotesTextBox_Label As Label
        Public Property AssessmentNotesTextBox As NonMaskedTextBox
        Public Property CommsQualityDescTextBox As NonMaskedTextBox
        Public Property CommsQualityRatingIDComboBox_Label As Label
        Public Property CommsQualityRatingIDComboBox As ComboBox
        Public Property CompletedDateTimeTextBox_Label As Label
        ''' <summary>
        ''' The type argument Date? lets the box hold no date at all, which fits an assessment not
        ''' yet completed.
        ''' </summary>
        Public Property CompletedDateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
        Public Property CompletedUserDisplayNameTextBox_Label As Label
        Public Property CompletedUserDisplayNameTextBox As NonMaskedTextBox
        Public Property PaperQualityDescTextBox As NonMaskedTextBox
        Public Property PaperQualityRatingIDComboBox_Label As Label
        Public Property PaperQualityRatingIDComboBox As ComboBox
        Public Property ProjectComplexityNameTextBox_Label As Label
        Public Property ProjectComplexityNameTextBox As NonMaskedTextBox
        Public Property QualityTeamRoleNameTextBox_Label As Label
        Public Property QualityTeamRoleNameTextBox As NonMaskedTextBox
        Public Property TeamMemberUserDisplayNameTextBox_Label As Label
        Public Property TeamMemberUserDisplayNameTextBox As NonMaskedTextBox
        Public Property TeamRoleNameTextBox_Label As Label
        Public Property TeamRoleNameTextBox As NonMaskedTextBox
        Public Property WorkQualityDescTextBox As NonMaskedTextBox
        Public Property WorkQualityRatingIDComboBox_Label As Label
        Public Property WorkQualityRatingIDComboBox As ComboBox

        Public Sub New(configuration As Configuration)

            ' Stored before any control is created, although the control setup below does not read
            ' it.
            _cfg = configuration

            'Instantiation of Page Header fields
            HeaderPanelTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(14.0F, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Quality Assessment"
                    }

            ' Smaller than the 14-point title and given no caption here, so its text must be
            ' assigned later by other code.
            HeaderPanelSubTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(12.0F, False, False),
                    .ForeColor = Color.Yellow
                    }

            'Instantiation of Header Permission Fields
            MainCancelButton = New Button With
                {
                    .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' Marked as a data action, unlike the Close button; together with its "QA" group this
            ' ties saving to data permissions.
            MainSaveButton = New Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False
                    }

            ' The Close button gets no group, so only saving is placed under "QA" control.
            MainSaveButton.ControlPermissions.SecurityGroup = "QA"


            ' The only field with an explicit MaxLength, large enough for long free-form notes;
            ' although it is multi-line, its starting height matches the single-line controls.
            AssessmentNotesTextBox = New NonMaskedTextBox With {
                                            .Name = "AssessmentNotesTextBox",
                                            .MaxLength = 250000,
                                            .IsMultiLine = True,
                                            .Height = 23
                                        }
            ' Each input joins the "QA" group first; the design permission on the next line then
            ' sets whether it starts editable or read-only.
            AssessmentNotesTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Notes are one of only four editable inputs, along with the three rating combo boxes.
            AssessmentNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            AssessmentNotesTextBox_Label = New Label With {
                                            .Caption = "Assessment Notes:"
                                        }
            ' Labels are given only the security group and no DesignPermissionType, because they
            ' carry no data.
            AssessmentNotesTextBox_Label.ControlPermissions.SecurityGroup = "QA"

            CommsQualityDescTextBox = New NonMaskedTextBox With {
                                            .Name = "CommsQualityDescTextBox",
                                            .IsMultiLine = True,
                                            .Height = 23
                                        }
            CommsQualityDescTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Each rating description is read-only, so it can only be shown next to its rating
            ' combo box and never typed into.
            CommsQualityDescTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            CommsQualityRatingIDComboBox = New ComboBox With {
                                            .Name = "CommsQualityRatingIDComboBox",
                                            .Height = 23
                                        }
            CommsQualityRatingIDComboBox.ControlPermissions.SecurityGroup = "QA"
            ' Ratings are chosen from the combo box rather than typed, which keeps the stored
            ' value a rating ID.
            CommsQualityRatingIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            CommsQualityRatingIDComboBox_Label = New Label With {
                                            .Caption = "Comms & Critical Thinking:"
                                        }
            CommsQualityRatingIDComboBox_Label.ControlPermissions.SecurityGroup = "QA"

            CompletedDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {
                                            .Name = "CompletedDateTimeTextBox",
                                            .FormatString = "dd MMM yyyy HH:mm",
                                            .Height = 23
                                        }
            CompletedDateTimeTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Completion details are display-only, so the screen never edits when or by whom an
            ' assessment was completed.
            CompletedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompletedDateTimeTextBox_Label = New Label With {
                                            .Caption = "Assessment Date/Time:"
                                        }
            CompletedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "QA"
            CompletedUserDisplayNameTextBox = New NonMaskedTextBox With {
                                            .Name = "CompletedUserDisplayNameTextBox",
                                            .Height = 23
                                        }
            CompletedUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "QA"
            ' The assessor's name is shown as text for display, not picked from a list, and cannot
            ' be changed here.
            CompletedUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompletedUserDisplayNameTextBox_Label = New Label With {
                                            .Caption = "Assessor:"
                                        }
            CompletedUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "QA"

            PaperQualityDescTextBox = New NonMaskedTextBox With {
                                            .Name = "PaperQualityDescTextBox",
                                            .IsMultiLine = True,
                                            .Height = 23
                                        }
            PaperQualityDescTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Same read-only rule as the other description boxes: the text is only shown beside
            ' its rating.
            PaperQualityDescTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            PaperQualityRatingIDComboBox = New ComboBox With {
                                            .Name = "PaperQualityRatingIDComboBox",
                                            .Height = 23
                                        }
            PaperQualityRatingIDComboBox.ControlPermissions.SecurityGroup = "QA"
            ' The second of the three editable ratings; the same pattern of Editable combo,
            ' ReadOnly description and "QA" label repeats for each.
            PaperQualityRatingIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            PaperQualityRatingIDComboBox_Label = New Label With {
                                            .Caption = "Quality of Working Papers:"
                                        }
            PaperQualityRatingIDComboBox_Label.ControlPermissions.SecurityGroup = "QA"

            ProjectComplexityNameTextBox = New NonMaskedTextBox With {
                                            .Name = "ProjectComplexityNameTextBox",
                                            .Height = 23
                                        }
            ProjectComplexityNameTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Project context fields such as complexity and roles are shown for reference and are
            ' always set ReadOnly at design time.
            ProjectComplexityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ProjectComplexityNameTextBox_Label = New Label With {
                                            .Caption = "Complexity:"
                                        }
            ProjectComplexityNameTextBox_Label.ControlPermissions.SecurityGroup = "QA"

            QualityTeamRoleNameTextBox = New NonMaskedTextBox With {
                                            .Name = "QualityTeamRoleNameTextBox",
                                            .Height = 23
                                        }
            QualityTeamRoleNameTextBox.ControlPermissions.SecurityGroup = "QA"
            ' The role under which the assessment is made, shown separately from the team member's
            ' own role below.
            QualityTeamRoleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            QualityTeamRoleNameTextBox_Label = New Label With {
                                            .Caption = "Assessment Role:"
                                        }
            QualityTeamRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "QA"

            TeamMemberUserDisplayNameTextBox = New NonMaskedTextBox With {
                                            .Name = "TeamMemberUserDisplayNameTextBox",
                                            .Height = 23
                                        }
            TeamMemberUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Identifies whose work is being assessed; like the assessor, it is display text only.
            TeamMemberUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TeamMemberUserDisplayNameTextBox_Label = New Label With {
                                            .Caption = "Team Member:"
                                        }
            TeamMemberUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "QA"

            TeamRoleNameTextBox = New NonMaskedTextBox With {
                                            .Name = "TeamRoleNameTextBox",
                                            .Height = 23
                                        }
            TeamRoleNameTextBox.ControlPermissions.SecurityGroup = "QA"
            ' The team member's role on the project; it is read-only like the other context
            ' fields.
            TeamRoleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TeamRoleNameTextBox_Label = New Label With {
                                            .Caption = "Team Role:"
                                        }
            TeamRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "QA"

            WorkQualityDescTextBox = New NonMaskedTextBox With {
                                            .Name = "WorkQualityDescTextBox",
                                            .IsMultiLine = True,
                                            .Height = 23
                                        }
            WorkQualityDescTextBox.ControlPermissions.SecurityGroup = "QA"
            ' Follows the read-only description rule, so any change to it must come from code, not
            ' the user.
            WorkQualityDescTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            WorkQualityRatingIDComboBox = New ComboBox With {
                                            .Name = "WorkQualityRatingIDComboBox",
                                            .Height = 23
                                        }
            WorkQualityRatingIDComboBox.ControlPermissions.SecurityGroup = "QA"
            ' The last editable rating; its label below completes the set of "QA" controls built
            ' in this constructor.
            WorkQualityRatingIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            WorkQualityRatingIDComboBox_Label = New Label With {
                                            .Caption = "Quality of Work:"
                                        }
            WorkQualityRatingIDComboBox_Label.ControlPermissions.SecurityGroup = "QA"

        End Sub

    End Class

End Namespace
