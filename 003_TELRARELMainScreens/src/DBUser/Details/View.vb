' Builds the DBUser details screen as a tree of ViewSection, ViewColumn, ViewRow and ViewCell
' objects, whose controls (apart from one Separator and some empty cells) come from the Fields
' object of the Configuration passed to the constructor. CreateScreen lays out a fixed-height
' header and a content area, and it calls the three private panel builders as it goes. Each
' resulting panel is registered as a tab, and the tab dock is placed in the content area.
' Initialise then selects the Main tab by the same key string. Rows and cells are reached by list
' position, so every index depends on the order of the Add calls before it.
Imports TELRAREL.Main.Screens.DBUser.Details.Fields
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace DBUser.Details

    ''' <summary>
    ''' Keeps no layout state besides the configuration, so each CreateScreen call builds new
    ''' section lists around whatever controls _cfg.Fields supplies at that moment.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every field control, label, button, grid and the Tabs helper used below; all
        ''' three panel builders and Initialise read it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The config is stored as given with no check, so a Nothing value only fails later, with a
        ''' NullReferenceException, when a method reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            ' The "Main" key must stay identical to the key CreateScreen passes to
            ' AddTabToTabDock; renaming one without the other breaks the selection.
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Create the screen
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header section has a fixed 118-pixel height. Its three rows below total 32 + 32
            ' + 29 = 93 pixels, plus 10 pixels of top and bottom column padding gives 113, which
            ' fits inside 118.
            Dim viewSections As New List(Of ViewSection) From
                {
                    New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
                }
            ' A single header column takes its colours from MAINFORMSV, so the header follows
            ' whatever values that object holds when CreateScreen runs.
            viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Row index 0 of the header column; the ViewRows(0), (1) and (2) references below
            ' assume these AddViewRow calls stay in this order.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell is Percent 100, so it takes the width left after the fixed 300-pixel
            ' user info cell added next in the same row.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' User info sits in the same row as the title at a fixed 300 pixels, so long text here
            ' is bounded while the title stretches.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle gets a whole row of its own at Percent 100, since no other cell shares
            ' row 1.
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The delete button has a fixed 160-pixel cell with 10 pixels of right padding, which
            ' keeps it apart from the next cell.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' This cell holds no control; it fills out row 2 after the fixed-width delete button.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The content section is added with default sizing. It sits at index 1, which the next
            ' lines and the tab row below address directly.
            viewSections.Add(New ViewSection)
            ' This column starts with no rows; the only row it gets is the tab dock row added
            ' after the tabs are registered.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' GetMainPanel is written without AddressOf, so Visual Basic calls it here and passes
            ' the finished Panel. All three tab panels are therefore built eagerly, in this order,
            ' while CreateScreen runs.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("DBUserTeamRole", GetDBUserTeamRolePanel)
            _cfg.Fields.Tabs.AddTabToTabDock("TeamLeaveAllowance", GetTeamLeaveAllowancePanel)

            'Tabs
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                             New ViewCell With {
                                                                             .Control = _cfg.Fields.Tabs.TabDock
                                                                             }}
                                                                        })


            ' The returned panel wraps both sections: header at index 0 and content, holding the
            ' tab dock, at index 1.
            Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Main panel
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' The body section is Percent 100 so it takes whatever height the fixed 35-pixel
            ' button section added later leaves over.
            Dim viewSections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            'Column 1
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})

            'Staff details
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Every label cell in this column is 175 pixels wide with 6 pixels of bottom padding,
            ' and the paired input takes Percent 100, so inputs line up at the same x position.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserInitialsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserInitialsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserRoleIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserRoleIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EmailAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PhoneNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PhoneNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 6 is the only row in this column with four cells. The fixed parts are the
            ' 175-pixel start label and the 80-pixel end label (with 15 pixels of left padding),
            ' so the two Percent cells share the rest of the 550-pixel column.
            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 15-pixel left padding separates the end-date label from the start-date picker
            ' placed just before it in the same row.
            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 7 is built only from fixed widths: 175 + 40 + 100 + 40 = 355 pixels, plus 15
            ' pixels of padding before the two-factor label, so it does not stretch with the
            ' column.
            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 40, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HasTwoFactorCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(15, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HasTwoFactorCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 40, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' A new Separator is created on each call, unlike the other controls, which are read
            ' from _cfg.Fields. It fills its 29-pixel row at Percent 100.
            viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = New Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The rows after the separator start at index 9. Inserting or removing any row above
            ' means renumbering every ViewRows index from here to row 11.
            viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedProjectCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssignedProjectCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsWorkingTodayOrTomorrowCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsWorkingTodayOrTomorrowCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NextWorkingDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NextWorkingDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            'Column 2
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            'Company details
            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Column 2 restarts row indexes at 0 within ViewColumns(1). It holds 13 rows, one more
            ' than column 1, which makes it the tallest column.
            viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReportNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReportNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobTitleIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.JobTitleIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserGroupIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserGroupIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkPatternIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkPatternIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkingHoursTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkingHoursTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Rows 6 to 9 of this column repeat the 175-pixel label plus Percent 100 input
            ' pattern; only the control references differ.
            viewSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LeaveApproverUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LeaveApproverUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsLeaveApproverCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsLeaveApproverCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AlternativeLeaveApproverUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AlternativeLeaveApproverUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CoachUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CoachUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CPANoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CPANoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PTINNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PTINNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This last row of column 2 sets the panel's content height. There are 13 rows of 29
            ' pixels (377), plus 20 pixels of column padding, giving 397 pixels before the button
            ' section.
            viewSections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CAFNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CAFNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Column 3
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            ' Column 3 is Percent 100 like column 2, so the two share the width beyond column 1's
            ' fixed 550 pixels.
            viewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' This single cell holds no control and spans the column's full height, leaving column
            ' 3 as empty space next to column 2.
            viewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The button section is fixed at 35 pixels and holds one 30-pixel row, so the body
            ' section above gets all remaining height.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            viewSections(1).AddViewColumn(New ViewColumn)
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' This empty cell comes ahead of the two fixed 100-pixel buttons in the row's cell
            ' list and takes the space before them.
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' Cancel is added before Save, so Cancel sits to the left of Save in the row. Each
            ' button has 10 pixels of right padding.
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The minimum scroll height of 447 covers the tallest column (397) plus the 35-pixel
            ' button section (432), with 15 pixels to spare. The 1150 width gives room for column
            ' 1's fixed 550 pixels plus the two Percent columns.
            Dim screenPanel = New Panel(viewSections) With {
                .AutoScrollMinSize = New Size(1150, 447),
                .AutoScroll = True
            }

            ' The panel is handed back to CreateScreen, which registers it under the "Main" key.
            Return screenPanel


        End Function

        ''' <summary>
        ''' Team role panel
        ''' </summary>
        Private Function GetDBUserTeamRolePanel() As Panel

            ' Same two-section layout as the main tab: a Percent 100 body followed by a fixed
            ' 35-pixel button section.
            Dim viewSections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid is the only control in the body and fills its single Percent 100 row and
            ' cell, so it takes all the height the button section leaves.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DBUserTeamRoleGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This button section repeats the main tab's dimensions, so the cancel and save
            ' buttons sit at the same height on every tab.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            viewSections(1).AddViewColumn(New ViewColumn)
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' As on the main tab, this empty cell comes first in the row, before the two fixed
            ' 100-pixel buttons.
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DBUserTeamRoleCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DBUserTeamRoleSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' With only a grid and a button row, the minimum scroll height is lower than the main
            ' tab's: 240 instead of 447. The 1150 width is kept the same.
            Dim screenPanel = New Panel(viewSections) With {
                .AutoScrollMinSize = New Size(1150, 240),
                .AutoScroll = True
            }

            Return screenPanel

        End Function

        ''' <summary>
        ''' Team leave allowance panel
        ''' </summary>
        Private Function GetTeamLeaveAllowancePanel() As Panel

            ' Mirrors the team role panel, with the leave allowance grid and its own cancel and
            ' save buttons in place of the team role ones.
            Dim viewSections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid fills the whole body cell at Percent 100, with 6 pixels of bottom padding
            ' above the button section.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamLeaveAllowanceGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The fixed 35-pixel section with a 30-pixel row matches the other two tabs.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            viewSections(1).AddViewColumn(New ViewColumn)
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamLeaveAllowanceCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            ' Save is added last, after Cancel, which keeps the same button order as the other
            ' tabs.
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TeamLeaveAllowanceSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Uses the same 1150 by 240 minimum scroll size as the team role panel, because both
            ' tabs share the same grid-plus-buttons layout.
            Dim screenPanel = New Panel(viewSections) With {
                .AutoScrollMinSize = New Size(1150, 240),
                .AutoScroll = True
            }

            ' CreateScreen registers this panel under the "TeamLeaveAllowance" key, the last of
            ' the three tabs it adds.
            Return screenPanel

        End Function


    End Class

End Namespace
