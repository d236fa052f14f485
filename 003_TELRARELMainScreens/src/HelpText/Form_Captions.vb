Namespace HelpText

''' <summary>
''' Captions shared by the help text screens: the list's title and the security group that guards it
''' (the same group as the menu option and HelpText.Editor).
''' </summary>
Module Form_Captions
    Public Const SCREEN_TITLE As String = "Help Text"
    Public Const SCREEN_POINT_NAME As String = "TDO Version and Captions"
End Module
End Namespace
