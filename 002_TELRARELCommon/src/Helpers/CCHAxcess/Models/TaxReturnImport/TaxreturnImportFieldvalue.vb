' Holds one value ready to import, together with its field location, the entity number, and
' optional page, item and row numbers. TaxReturnImportData.Add builds these and collects them, and
' its ToString prints each one with this class's ToString.
Namespace Helpers.CCHAxcess.Models.TaxReturnImport

  ''' <summary>
  ''' Represents the end value ready to be imported
  ''' </summary>
  Public Class TaxReturnImportFieldValue

    Public Property TaxReturnImportField As TaxReturnImportField

    Public Property EntityID As Integer

    Public Property PageNo As Integer?

    Public Property ItemNo As Integer?

    Public Property RowNo As Integer?

    Public Property Value As String

    ''' <summary>
    ''' This leaves TaxReturnImportField as Nothing. ToString needs it to be set, because it reads
    ''' its names without a null check.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The row number comes before the value here. TaxReturnImportData.Add takes the value first
    ''' and the row last, and reorders them when it calls this constructor.
    ''' </summary>
    Public Sub New(ByVal taxReturnImportField As TaxReturnImportField, entityID As Integer, ByVal pageNo As Integer?,
                   ByVal itemNo As Integer?, ByVal rownNo As Integer?, ByVal value As String)
      Me.TaxReturnImportField = taxReturnImportField
      Me.EntityID = entityID
      Me.PageNo = pageNo
      Me.ItemNo = itemNo
      Me.RowNo = rownNo
      Me.Value = value
    End Sub

    Public Overrides Function ToString() As String
      ' A missing page, item or row number prints as NULL. For example, page 2 with no item gives
      ' "PageNo = 2, ItemNo = NULL".
      Return $"EntityID = {EntityID}, " &
        $"Worksheet = {Me.TaxReturnImportField.WorksheetName}, " &
          $"PageNo = {If(PageNo.HasValue, PageNo.ToString(), "NULL")}, " &
            $"ItemNo = {If(ItemNo.HasValue, ItemNo.ToString(), "NULL")}, " &
              $"RowNo = {If(RowNo.HasValue, RowNo.ToString(), "NULL")}, " &
                $"WorksheetSection = {Me.TaxReturnImportField.WorksheetSectionName}, " &
                  $"Field = {Me.TaxReturnImportField.FieldName}, " &
                    $"Value = {Value}"
    End Function

  End Class


End Namespace
