' A read-only contract for an API call's outcome: error, critical error and warning flags plus a
' message.
Option Strict On

Namespace Helpers.CCHAxcess.Models
Public Interface IAPIResult
  ReadOnly Property IsError As Boolean
  ReadOnly Property IsCriticalError As Boolean
  ReadOnly Property IsWarning As Boolean
  ReadOnly Property ErrorMessage As String
End Interface
End Namespace
