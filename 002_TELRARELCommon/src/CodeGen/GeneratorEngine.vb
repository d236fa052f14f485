Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports TELRAREL.Common.DAL.Silos

Namespace CodeGen
    ''' <summary>
    ''' Writes a tax return's export file from an XML template and the generator data sources
    ''' (GeneratorDataLayer.ReadData).
    ''' The template is {Config GENERATORROOT}\{LIVE|TEST}\{templateID}.xml. An element with a
    ''' source="DATASOURCE" attribute is a section: it is written once per row of that source, read
    ''' with key="KeyColumn" (its value taken from the enclosing row) and filter="..." when given.
    ''' {COLUMN} in text or attribute values is replaced by the column of the nearest row that has
    ''' it. The first row of the data given to Execute is the top row; its OUTPUTFILEPATH and
    ''' OUTPUTFILENAME name the file written.
    ''' </summary>
    Public Class GeneratorEngine

        Public Enum TEMPLATE_VERSION
            LIVE = 1
            TEST = 2
        End Enum

        Private Const SOURCE_ATTRIBUTE As String = "source"
        Private Const KEY_ATTRIBUTE As String = "key"
        Private Const FILTER_ATTRIBUTE As String = "filter"

        Private ReadOnly _version As TEMPLATE_VERSION
        Private ReadOnly _errors As New List(Of String)

        Public Property HasCriticalError As Boolean

        ''' <summary>
        ''' Every error reported so far, one per line.
        ''' </summary>
        Public ReadOnly Property ErrorMsg As String
            Get
                Return String.Join(vbCrLf, _errors)
            End Get
        End Property

        Public Sub New(version As TEMPLATE_VERSION)
            _version = version
        End Sub

        Public Sub SetErrorMessage(message As String, section As TemplateSection, isCritical As Boolean)
            _errors.Add(If(section Is Nothing, message, $"{section.Name}: {message}"))
            If isCritical Then HasCriticalError = True
        End Sub

        ''' <summary>
        ''' Generates the file for the top row; False (with ErrorMsg) when anything failed.
        ''' </summary>
        Public Function Execute(parentSection As TemplateSection, templateID As Integer, data As DataTable) As Boolean
            Try
                Dim topRow As DataRow = Helpers.GeneralHelpers.SafeRows(data, 0)
                If topRow Is Nothing Then
                    SetErrorMessage("There is no data to generate from", parentSection, True)
                    Return False
                End If

                Dim configItem = Helpers.RENNONOR.DataLayer.Config.Get(Nothing)
                If Not configItem.Success OrElse Not configItem.IsSingleRow Then
                    SetErrorMessage(If(configItem.Success, configItem.SingleRowDataErrorMessage, configItem.ExtendedErrorMessage), parentSection, True)
                    Return False
                End If
                Dim templateFile As String = IO.Path.Combine(configItem.Data.Rows(0).Field(Of String)(Config.Fields.GENERATORROOT), _version.ToString, $"{templateID}.xml")
                If Not IO.File.Exists(templateFile) Then
                    SetErrorMessage($"The template '{templateFile}' could not be found", parentSection, True)
                    Return False
                End If

                Dim template As XDocument = XDocument.Load(templateFile)
                Dim root As New TemplateSection With {.Name = $"Template {templateID}", .Parent = parentSection}
                Dim output As New XDocument(template.Declaration, Expand(template.Root, root, New List(Of DataRow) From {topRow}))
                If HasCriticalError Then Return False

                Dim outputFile As String = IO.Path.Combine(topRow.Field(Of String)("OUTPUTFILEPATH"), topRow.Field(Of String)("OUTPUTFILENAME"))
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(outputFile))
                output.Save(outputFile)
                Return True
            Catch ex As Exception
                SetErrorMessage($"An error occurred while generating template {templateID}: {ex.Message}", parentSection, True)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The output for one template element in the context of rows (innermost last).
        ''' </summary>
        Private Function Expand(element As XElement, section As TemplateSection, rows As List(Of DataRow)) As XElement
            Dim result As New XElement(element.Name)
            For Each attribute In element.Attributes
                result.SetAttributeValue(attribute.Name, Substitute(attribute.Value, rows))
            Next
            For Each node In element.Nodes
                If TypeOf node Is XElement Then
                    Dim child = DirectCast(node, XElement)
                    Dim source As String = child.Attribute(SOURCE_ATTRIBUTE)?.Value
                    If source Is Nothing Then
                        result.Add(Expand(child, section, rows))
                    Else
                        Dim childSection As New TemplateSection With {
                            .Name = source, .Parent = section, .DataSourceName = source,
                            .KeyColumn = child.Attribute(KEY_ATTRIBUTE)?.Value,
                            .Filters = Substitute(If(child.Attribute(FILTER_ATTRIBUTE)?.Value, ""), rows)}
                        Dim keyId As Integer? = Nothing
                        If childSection.KeyColumn IsNot Nothing Then keyId = Value(childSection.KeyColumn, rows)
                        Dim sectionData = DAL.GeneratorDataLayer.ReadData(Me, childSection, source, Nothing, keyId, childSection.KeyColumn, childSection.Filters)
                        If sectionData Is Nothing Then Continue For
                        Dim pattern As New XElement(child)
                        pattern.Attributes.Where(Function(a) a.Name = SOURCE_ATTRIBUTE OrElse a.Name = KEY_ATTRIBUTE OrElse a.Name = FILTER_ATTRIBUTE).Remove()
                        For Each row As DataRow In sectionData.Rows
                            result.Add(Expand(pattern, childSection, New List(Of DataRow)(rows) From {row}))
                        Next
                    End If
                ElseIf TypeOf node Is XText Then
                    result.Add(New XText(Substitute(DirectCast(node, XText).Value, rows)))
                Else
                    result.Add(node)
                End If
            Next
            Return result
        End Function

        Private Shared Function Substitute(text As String, rows As List(Of DataRow)) As String
            Return Regex.Replace(text, "\{([A-Za-z0-9_]+)\}", Function(m) Convert.ToString(Value(m.Groups(1).Value, rows)))
        End Function

        ''' <summary>
        ''' The column of the innermost row that has it; Nothing when no row does.
        ''' </summary>
        Private Shared Function Value(columnName As String, rows As List(Of DataRow)) As Object
            For index = rows.Count - 1 To 0 Step -1
                If rows(index).Table.Columns.Contains(columnName) AndAlso Not rows(index).IsNull(columnName) Then
                    Return rows(index)(columnName)
                End If
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' One data section of a template: where it reads its rows from, and the section it sits in
    ''' (errors name the section).
    ''' </summary>
    Public Class TemplateSection
        Public Property Name As String
        Public Property Parent As TemplateSection
        Public Property DataSourceName As String
        Public Property KeyColumn As String
        Public Property Filters As String
    End Class
End Namespace
