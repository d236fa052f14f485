' Extends the framework CacheItem with the parameter lists used when this list's stored procedure
' runs.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.CCHTaxReturnExportLog_EmailNotificationList
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Builds a new, empty list on every read, so the procedure gets no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As System.Collections.Generic.List(Of SqlParameter)
        Get
            Dim params = New List(Of SqlParameter)

            Return params
        End Get
    End Property
    ''' <summary>
    ''' Copies SQLParameters into a separate list, so it is empty too.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim params = New List(Of SqlParameter)

            params.AddRange(SQLParameters)

            Return params
        End Get
    End Property
End Class
End Namespace
