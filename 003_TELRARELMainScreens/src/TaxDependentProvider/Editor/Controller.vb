' Connects the editor's field controls to their BusinessLogic handlers when a Controller is
' constructed. It reads both Fields and BusinessLogic from the configuration, so they must exist
' first, which Initialise ensures by creating them earlier. Initialise builds a Controller only
' when none exists, so handlers are attached once for each configuration.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.CustomMethods
Imports TELRAREL.Common.Configuration
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Misc
Imports TELRAREL.Common.Models
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base.Layout
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Cells
Imports RalnoRo.WinForms.Layout.Containers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateControls
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.BarCodes
Imports RalnoRo.WinForms.Controls.Chart
Imports RalnoRo.WinForms.Controls.PictureBoxes
Imports RalnoRo.WinForms.Controls.PropertyGrids
Imports RalnoRo.WinForms.Controls.TreeViews
Imports RalnoRo.WinForms.Behaviours


Namespace TaxDependentProvider.Editor
Public Class Controller
   Public Sub New(config As Configuration)
      With config

         'Button Defaults
         AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
         ' Save and cancel are wired here, although the cancel button is left out of the initial
         ' permission pass in the configuration.
         AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
         AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


         ' The edit-address button is the only extra button wired here; the provider address text
         ' box gets no change handler.
         AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click


         'Used Controls
         AddHandler .Fields.ProviderNameTextBox.TextChanged, AddressOf .BusinessLogic.ProviderNameTextBox_TextChanged
         ' Text boxes report edits through TextChanged, and the two combo boxes report them
         ' through SelectedValueChanged, all routed to BusinessLogic.
         AddHandler .Fields.ProviderRefTextBox.TextChanged, AddressOf .BusinessLogic.ProviderRefTextBox_TextChanged
         AddHandler .Fields.ProviderTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProviderTypeIDComboBox_SelectedValueChanged
         AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged


      End With
   End Sub
End Class
End Namespace
