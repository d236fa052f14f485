' Holds the ProjectID key for the project action list cache and builds its stored-procedure
' parameters. It also defines string constants for the list's fields.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectAction_List
    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Extends the framework CacheItem with a nullable ProjectID, the value API.Get matches cached
    ''' items against.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ProjectID As Integer?

        ''' <summary>
        ''' Builds a new one-element list on every read, holding one Int input named ProjectID.
        ''' API.Get reads it twice, once for the item's Parameters and once for the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                        TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectID)
                        }
            End Get
        End Property

        ''' <summary>
        ''' A separate list with the same parameters as one read of SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _return As New List(Of SqlParameter)
                _return.AddRange(Me.SQLParameters)
                Return _return
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ProjectID As Integer?)
            Me.ProjectID = ProjectID
        End Sub
    End Class

    ''' <summary>
    ''' Each constant's value is its own upper-case name.
    ''' </summary>
    Public Module Fields
        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public ASSIGNTOTEAMROLENAME As String = "ASSIGNTOTEAMROLENAME"
        Public ASSIGNTOUSERDISPLAYNAME As String = "ASSIGNTOUSERDISPLAYNAME"
        Public ASSIGNTOWORKFLOWSTATUSNAME As String = "ASSIGNTOWORKFLOWSTATUSNAME"
        Public DURATIONDAYS As String = "DURATIONDAYS"
        Public ISINHOUSE As String = "ISINHOUSE"
        Public PROJECTACTIONID As String = "PROJECTACTIONID"
        Public PROJECTID As String = "PROJECTID"
        Public WORKFLOWACTIONNAME As String = "WORKFLOWACTIONNAME"
        Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
        Public ASSIGNTOUID As String = "ASSIGNTOUID"
        Public INHOUSEDAYS As String = "INHOUSEDAYS"

    End Module
End Namespace
