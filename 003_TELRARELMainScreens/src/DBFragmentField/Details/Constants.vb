' Supplies keys for a details screen with four tabs, each paired with a grid, plus one button per
' grid and a local role enum whose member takes its value from the shared user-role enum.
Namespace DBFragmentField.Details

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_FRAGMENT As String = "Fragment"
    Public Const TAB_DBFRAGMENTFIELD As String = "DBFragmentField"
    Public Const TAB_CCHTAXRETURNWORKSHEETSECTION As String = "CCHTaxReturnWorksheetSection"
    Public Const TAB_CCHTAXRETURNFIELD As String = "CCHTaxReturnField"
    ''' <summary>
    ''' Each grid key is the matching tab value with Grid appended, so Fragment becomes
    ''' FragmentGrid.
    ''' </summary>
    Public Const FRAGMENTGRID As String = "FragmentGrid"
    Public Const DBFRAGMENTFIELDGRID As String = "DBFragmentFieldGrid"
    Public Const CCHTAXRETURNWORKSHEETSECTIONGRID As String = "CCHTaxReturnWorksheetSectionGrid"
    Public Const CCHTAXRETURNFIELDGRID As String = "CCHTaxReturnFieldGrid"

    Public Const FRAGMENTGRID_EDITFRAGMENTBUTTON As String = "FRAGMENTGRID_EDITFRAGMENTBUTTON"
    Public Const DBFRAGMENTFIELDGRID_EDITDBFRAGMENTFIELDBUTTON As String = "DBFRAGMENTFIELDGRID_EDITDBFRAGMENTFIELDBUTTON"
    Public Const CCHTAXRETURNWORKSHEETSECTIONGRID_DELETEBUTTON As String = "CCHTAXRETURNWORKSHEETSECTIONGRID_DELETEBUTTON"
    Public Const CCHTAXRETURNFIELDGRID_DELETEBUTTON As String = "CCHTAXRETURNFIELDGRID_DELETEBUTTON"

    ''' <summary>
    ''' The user roles the screen tests: dev is the System role (the developers' role, the one
    ''' DBUser.Details gives system-only buttons to).
    ''' </summary>
    Public Enum EUserRole
        ''' <summary>
        ''' The member takes its number from the shared enum, so the two stay numerically equal and
        ''' converting between the two enums keeps the same role; a Const enum value is fixed at
        ''' compile time, so a change in the shared value needs a rebuild here.
        ''' </summary>
        dev = TELRAREL.Common.DAL.Constants.Enums.DBUserRole.System
    End Enum
End Module
End Namespace
