' Holds the eleven fields that identify one tax return. The constructor sets them all at once, and
' ToString prints them one per line as "Name = value". TaxReturnImportData keeps one of these as
' its header and puts its ToString output first in its own summary.
Imports System.Text

Namespace Helpers.CCHAxcess.Models.TaxReturnImport

  ''' <summary>
  ''' Represents the key fields that uniquely define a Tax Return within CCH Axcess.
  ''' </summary>
  Public Class ReturnHeader

    Public Property ClientID As String

    Public Property TaxYear As Integer

    Public Property ReturnType As String

    Public Property ReturnGroupName As String

    Public Property Country As String

    Public Property OfficeName As String

    Public Property BusinessUnitName As String

    Public Property ConfigurationSet As String

    ''' <summary>
    ''' An Integer, so it prints as a plain number, for example "ReturnVersion = 1".
    ''' </summary>
    Public Property ReturnVersion As Integer

    Public Property EINorSSN As String

    Public Property ControlNumber As Long

    ''' <summary>
    ''' The parameters follow the order in which the properties are declared. No argument is
    ''' checked, so Nothing strings and zero numbers are stored as given.
    ''' </summary>
    Public Sub New(clientID As String, taxYear As Integer, returnType As String, returnGroupName As String,
                   country As String, officeName As String, businessUnitName As String, configurationSet As String,
                   returnVersion As Integer, eINorSSN As String, controlNumber As Long)
      Me.ClientID = clientID
      Me.TaxYear = taxYear
      Me.ReturnType = returnType
      Me.ReturnGroupName = returnGroupName
      Me.Country = country
      Me.OfficeName = officeName
      Me.BusinessUnitName = businessUnitName
      Me.ConfigurationSet = configurationSet
      Me.ReturnVersion = returnVersion
      Me.EINorSSN = eINorSSN
      Me.ControlNumber = controlNumber
    End Sub

    ''' <summary>
    ''' Each field is written with AppendLine. A string field that is Nothing interpolates as empty
    ''' text, giving a line such as "Country = ".
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim sb As New StringBuilder
      sb.AppendLine($"ClientID = {Me.ClientID}")
      sb.AppendLine($"TaxYear = {Me.TaxYear}")
      sb.AppendLine($"ReturnType = {Me.ReturnType}")
      sb.AppendLine($"ReturnGroupName = {Me.ReturnGroupName}")
      sb.AppendLine($"Country = {Me.Country}")
      sb.AppendLine($"OfficeName = {Me.OfficeName}")
      sb.AppendLine($"BusinessUnitName = {Me.BusinessUnitName}")
      sb.AppendLine($"ConfigurationSet = {Me.ConfigurationSet}")
      sb.AppendLine($"ReturnVersion = {Me.ReturnVersion}")
      sb.AppendLine($"EINorSSN = {Me.EINorSSN}")
      sb.AppendLine($"ControlNumber = {Me.ControlNumber}")
      ' The result ends with a line break. TaxReturnImportData then adds AppendLine and another
      ' blank AppendLine, so its summary shows two blank lines between the header and the values.
      Return sb.ToString

    End Function

  End Class

End Namespace
