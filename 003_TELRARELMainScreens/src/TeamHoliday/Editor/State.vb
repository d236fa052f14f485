Namespace TeamHoliday.Editor

  ''' <summary>
  ''' State for TeamHoliday Editor.
  ''' </summary>
  Public Structure State

#Region " Model State "

    ''' <summary>
    ''' These are two independent flags. A default State has both False.
    ''' </summary>
    ReadOnly Property Add As Boolean
    ReadOnly Property Edit As Boolean

#End Region

#Region " Construction "

    ''' <summary>
    ''' New State for TeamHoliday Editor.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub

#End Region

  End Structure


End Namespace
