' Holds environment flags for the database service, three set by callers and one derived from the
' connected database's name.
Imports System.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DTO.Models

Namespace DAL
    Partial Public Class AppDBService
#If False Then ' repeat: DBConnection and APPNAMESPACE are declared in AppDBService.Construction.vb
        Public Property DBConnection As Connection
        Public Property APPNAMESPACE As String
#End If
        Public Property IsAzure As Boolean
        Public Property IsLiveDatabase As Boolean
        Public Property IsLiveServer As Boolean

        Public ReadOnly Property IsLiveBackupDatabase() As Boolean
            Get
                ' Upper-casing first makes the suffix check case-insensitive, so
                ' "Sales_live_backup" returns True. DBConnection and its credentials must already
                ' be set before this is read.
                Return DBConnection.AppDbCredentials.Database.ToUpper.EndsWith("_LIVE_BACKUP")
            End Get
        End Property

    End Class
End Namespace
