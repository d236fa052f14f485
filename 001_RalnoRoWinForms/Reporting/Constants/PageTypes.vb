Namespace Constants

  ''' <summary>
  ''' The page types a report can be printed on. Sizes are in points (1/72 inch).
  ''' </summary>
  Public NotInheritable Class PageTypes

    Public Shared ReadOnly A4_Portrait As New PageType("A4 Portrait", 595, 842)
    Public Shared ReadOnly A4_Landscape As New PageType("A4 Landscape", 842, 595)

    Private Sub New()
    End Sub

  End Class

End Namespace
