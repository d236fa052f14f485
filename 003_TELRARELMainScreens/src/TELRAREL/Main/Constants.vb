Namespace Global.TELRAREL.Main.Constants.UserInteractionType
    ''' <summary>
    ''' The main program's spelling TELRAREL.Main.Constants.UserInteractionType.X of
    ''' RalnoRo.WinForms.Constants.UserInteractionType.X. A namespace rather than a type, so that the
    ''' screens importing both TELRAREL.Main.Constants and RalnoRo.WinForms.Constants still find the
    ''' one UserInteractionType.
    ''' </summary>
    Public Module UserInteractionTypes
        Public Const Refresh As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Refresh
    End Module
End Namespace
