Imports System.Collections.Generic
Imports System.Text
Namespace Helpers.CCHAxcess.Models.TaxReturnImport

  ''' <summary>
  ''' Represents the data that is to be imported into CCH Axcess
  ''' </summary>
  Public Class TaxReturnImportData

    Public Property ReturnHeader As ReturnHeader

    ''' <summary>
    ''' The list itself cannot be replaced but its contents can change. Each instance gets its own
    ''' list, so it is never Nothing.
    ''' </summary>
    Public ReadOnly Property TaxReturnImportFieldValues As New List(Of TaxReturnImportFieldValue)

    ''' <summary>
    ''' This leaves ReturnHeader Nothing, and ToString then throws until a header is set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(returnHeader As ReturnHeader)
      Me.ReturnHeader = returnHeader
    End Sub

    ''' <summary>
    ''' Adds the tax data to the collection of data to import
    ''' </summary>

    ''' <param name="taxReturnImportField">A <see cref="TaxReturnImportField">TaxReturnImportField</see> object that represents the field from which the data values will be extracted</param>
    ''' <param name="entityID">The EntityID of the tax return entity that the data belongs to <see cref="TaxReturnImportFieldValue.EntityID">EntityID</see></param>
    ''' <param name="pageNo">The page number that the data lives on within the tax return entity</param>
    ''' <param name="itemNo">The item number</param>
    ''' <param name="value">The actual value to import</param>
    ''' <param name="rowNo">The row number</param>
    Public Sub Add(ByVal taxReturnImportField As TaxReturnImportField, entityID As Integer, ByVal pageNo As Integer?,
                   ByVal itemNo As Integer?, value As String, Optional ByVal rowNo As Integer? = Nothing)

      ' Add takes value before the optional rowNo, but the constructor takes rowNo before value.
      ' Keep the arguments mapped by name.
      Dim taxValueHolder As New TaxReturnImportFieldValue(taxReturnImportField, entityID, pageNo, itemNo, rowNo, value)
      Me.TaxReturnImportFieldValues.Add(taxValueHolder)
    End Sub

    Public Overrides Function ToString() As String
      Dim str As New StringBuilder()
      str.AppendLine(Me.ReturnHeader.ToString())
      ' The header text already ends in a line break, so two blank lines separate it from the
      ' values.
      str.AppendLine()

      ' Values are written in the order added, and duplicates are kept.
      For Each taxValueHolder In Me.TaxReturnImportFieldValues
        str.AppendLine(taxValueHolder.ToString)
      Next

      Return str.ToString
    End Function
  End Class

End Namespace
