' Connects the list screen's controls to BusinessLogic handlers once, when Configuration
' constructs it. The Fields and BusinessLogic instances must already exist, because each handler
' is bound to them at this point.
Namespace TeamLeaveBlackout.List
    Public Class Controller

#Region "New"
        Public Sub New(ByVal config As Configuration)
            With config

                AddHandler .Fields.AddTeamLeaveBlackoutButton.Click, AddressOf .BusinessLogic.ADDTEAMLEAVEBLACKOUTBUTTON_Click

                'Grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                'Filter
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.FilterLeaveYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterLeaveYearFilterComboBox_SelectedValueChanged

                ' Pressing Enter in the leave-year filter runs the same handler as the Filter
                ' button.
                AddHandler .Fields.FilterLeaveYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub
#End Region

    End Class
End Namespace
