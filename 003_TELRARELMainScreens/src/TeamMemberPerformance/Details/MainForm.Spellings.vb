Imports System.Runtime.CompilerServices

Namespace TeamMemberPerformance.Details

  ''' <summary>
  ''' The screen reports a critical error with the argument name screen:= (Configuration's
  ''' Initialise and Refresh); MainForm.ScreenCriticalError names it configuration. This hands the
  ''' call on unchanged.
  ''' </summary>
  Friend Module MainFormSpellings

    <Extension>
    Friend Sub ScreenCriticalError(form As TELRAREL.Main.MainForm, screen As RalnoRo.WinForms.Base.Configuration)
      TELRAREL.Main.MainForm.ScreenCriticalError(screen)
    End Sub

  End Module

End Namespace
