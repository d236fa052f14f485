' Stand-in for Telerik UI for WinForms, which no package registry serves: only the Telerik types and
' members that the project's code calls, each built on its System.Windows.Forms counterpart.
Namespace Telerik.WinControls
End Namespace
