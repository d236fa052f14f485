' Describes where a value sits in a return: worksheet, section, optional subsection, optional
' grid, and field name. TaxReturnImportFieldValue holds one of these as its location and reads the
' worksheet, section and field names for its own output.
Namespace Helpers.CCHAxcess.Models.TaxReturnImport

  ''' <summary>
  ''' Represents the structure of the location at which the tax value can be found
  ''' </summary>
  Public Class TaxReturnImportField

    Public Property WorksheetName As String

    Public Property WorksheetSectionName As String

    Public Property WorksheetSubSectionName As String

    Public Property GridName As String

    Public Property FieldName As String

    ''' <summary>
    ''' The field name is the third positional argument. The subsection and grid names are optional
    ''' and default to Nothing.
    ''' </summary>
    Public Sub New(ByVal worksheetName As String, ByVal worksheetSectionName As String, ByVal fieldName As String,
                   Optional ByVal worksheetSubSectionName As String = Nothing, Optional ByVal GridName As String = Nothing)
      Me.WorksheetName = worksheetName
      Me.WorksheetSectionName = worksheetSectionName
      Me.WorksheetSubSectionName = worksheetSubSectionName
      Me.GridName = GridName
      Me.FieldName = fieldName
    End Sub

    Public Overrides Function ToString() As String
      ' Subsection and grid are left out. For example, worksheet A, section B and field C give
      ' "A\B.C".
      Return $"{WorksheetName}\{WorksheetSectionName}.{FieldName}"
    End Function

  End Class

End Namespace
