Namespace Structures

  ''' <summary>
  ''' A page size with its margins, in points (1/72 inch).
  ''' </summary>
  Public Class PageType

    Public ReadOnly Property Name As String
    Public ReadOnly Property Width As Double
    Public ReadOnly Property Height As Double
    Public ReadOnly Property Margin As Double = 30

    ''' <summary>
    ''' The paper size to print on (points); Nothing leaves the printer's own size.
    ''' </summary>
    Public ReadOnly Property PrintWidth As Double?
    Public ReadOnly Property PrintHeight As Double?

    Public ReadOnly Property IsLandscape As Boolean
      Get
        Return Width > Height
      End Get
    End Property

    Public ReadOnly Property ContentWidth As Double
      Get
        Return Width - 2 * Margin
      End Get
    End Property

    Public Sub New(name As String, width As Double, height As Double)
      Me.Name = name
      Me.Width = width
      Me.Height = height
      PrintWidth = width
      PrintHeight = height
    End Sub

    Public Overrides Function ToString() As String
      Return Name
    End Function

  End Class

End Namespace
