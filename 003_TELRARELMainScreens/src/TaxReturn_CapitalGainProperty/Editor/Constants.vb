' Defines this editor's TAB_MAIN, GRID and two button keys, plus a nested ModuleNames class. The
' module's members need no prefix inside the namespace, but the class's constant is reached only
' through the class name, as ModuleNames.TDOSubmissions.
Namespace TaxReturn_CapitalGainProperty.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXCAPITALGAINPROPERTYBUTTON As String = "MAIN_ADDTAXCAPITALGAINPROPERTYBUTTON"
    Public Const GRID_EDITTAXCAPITALGAINPROPERTYBUTTON As String = "GRID_EDITTAXCAPITALGAINPROPERTYBUTTON"

    ''' <summary>
    ''' Security group names the access check reads.
    ''' </summary>
    Public NotInheritable Class ModuleNames
        ''' <summary>
        ''' Unlike the button keys, this value has a space and mixed case, so a name compared
        ''' against it must match that exact text.
        ''' </summary>
        Public Const TDOSubmissions As String = "TDO Submissions"
    End Class
End Module
End Namespace
