' Extends the framework cache item with this silo's parameter lists. Both properties return a new
' empty list on every read, so the procedure is called without parameters.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.CCHClientExportLog_EmailNotificationList

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

    End Class

End Namespace
