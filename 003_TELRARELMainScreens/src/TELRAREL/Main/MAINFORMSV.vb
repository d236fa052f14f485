Namespace Global.TELRAREL.Main
    ''' <summary>
    ''' Main form system variables: the colours the screens' header panels are drawn in.
    ''' </summary>
    Public Module MAINFORMSV
        ''' <summary>Back colour of every screen's header panel.</summary>
        Public ReadOnly Property ApplicationColor As Color = Color.FromArgb(0, 84, 147)
        ''' <summary>Text colour on the header panel.</summary>
        Public ReadOnly Property ForeColor As Color = Color.White
    End Module
End Namespace
