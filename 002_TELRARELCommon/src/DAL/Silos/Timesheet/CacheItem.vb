' Cache entry for one timesheet query, extending the framework CacheItem with the TimesheetID
' filter and the single SqlParameter that usp_GetTimesheet receives.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Timesheet

  Public Class CacheItem : Inherits Framework.CacheItem
    Public Property TimesheetID As Integer?
    ''' <summary>
    ''' Builds a new list and a new parameter on each read, so every command gets its own
    ''' SqlParameter instance.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("TimesheetID", SqlDbType.Int, ParameterDirection.Input, TimesheetID)}
      End Get
    End Property
    ''' <summary>
    ''' A fresh copy of SQLParameters; adding to it leaves the query's parameters unchanged.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim strList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        strList.AddRange(SQLParameters)
        Return strList
      End Get
    End Property
    Sub New(ByVal TimesheetID As Integer?)
      Me.TimesheetID = TimesheetID
    End Sub
    ''' <summary>
    ''' Leaves TimesheetID as Nothing.
    ''' </summary>
    Sub New()
    End Sub
  End Class

End Namespace
