' Holds the latest history entry recorded for one return, in a form that can be serialized. The
' only constructor takes every property as a parameter, so Json.NET builds instances by matching
' JSON names to those parameter names.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
  <Serializable, JsonObject>
  Public Class ReturnLatestHistory

    Public Property Activity As String
    Public Property ActivityCode As String
    Public Property Comment As String
    ''' <summary>
    ''' Nullable, so an entry can exist without a recorded time.
    ''' </summary>
    Public Property LastRecordedDateTime As Date?
    Public Property ReturnFound As Boolean
    Public Property ReturnId As String
    Public Property StaffName As String
    Public Property UserId As String

    ''' <summary>
    ''' Each parameter is copied to the property of the same name, in declaration order.
    ''' </summary>
    Public Sub New(ByVal activity As String, activityCode As String, comment As String, lastRecordedDateTime As Date?, returnFound As Boolean, returnId As String, staffName As String, userId As String)
      Me.Activity = activity
      Me.ActivityCode = activityCode
      Me.Comment = comment
      Me.LastRecordedDateTime = lastRecordedDateTime
      Me.ReturnFound = returnFound
      Me.ReturnId = returnId
      Me.StaffName = staffName
      Me.UserId = userId
    End Sub

  End Class
End Namespace
