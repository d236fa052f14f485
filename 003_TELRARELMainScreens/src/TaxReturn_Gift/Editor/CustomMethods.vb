Imports TELRAREL.Common.Structures

Namespace TaxReturn_Gift.Editor
  ''' <summary>
  ''' No screen-specific hooks; Initialise comes from the base class.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

  End Class
End Namespace
