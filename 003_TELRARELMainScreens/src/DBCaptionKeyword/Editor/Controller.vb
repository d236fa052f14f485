Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Enums

Namespace DBCaptionKeyword.Editor

  Public Class Controller

    ''' <summary>
    ''' Constructor: Wire up the <see cref="Controller"/> instance to the <see cref="configuration"/> object.
    ''' </summary>
    ''' <param name="config"></param>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByVal config As Configuration)

      ' Only the cancel button is wired here. Fields and BusinessLogic must already exist on
      ' config, because both are read in this constructor.
      With config

        ' ----------------------------------------------
        '   Button
        ' ----------------------------------------------
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub

  End Class

End Namespace
