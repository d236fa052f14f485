Option Strict On

Namespace Structures
''' <summary>
''' Generic method result
''' Contains information about the success/failure of an operation
''' Example: Save of time entry
''' </summary>
Public Interface ICustomMethodResult
  ReadOnly Property Message As String
  ReadOnly Property UserMessage As String
  ReadOnly Property Success As Boolean
  ''' <summary>
  ''' Success and HasError are separate properties; nothing here makes one the negation of the
  ''' other.
  ''' </summary>
  ReadOnly Property HasError As Boolean
  ReadOnly Property HasMessage As Boolean
  ReadOnly Property IsSingleRowDataError As Boolean
  ReadOnly Property IsEmptyDataError As Boolean
  ReadOnly Property IsScreenDataException As Boolean
  ReadOnly Property IsValidation As Boolean
End Interface
End Namespace
