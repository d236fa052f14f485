Option Strict On

Namespace Helpers.CCHAxcess.Models
''' <summary>
''' A tax-software API result that also carries the value of a successful call (the default of T
''' for a warning or an error).
''' </summary>
Public Interface IAPIResult(Of T)
  Inherits IAPIResult
  ReadOnly Property Result As T
End Interface
End Namespace
