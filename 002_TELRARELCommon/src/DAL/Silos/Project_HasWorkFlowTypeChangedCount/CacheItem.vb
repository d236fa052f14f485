' Holds the two optional integer filters for the workflow-type-changed count query and turns them
' into stored procedure input parameters. The API class in this namespace builds one of these for
' each request and compares cached ones against it by these two values. Fields names the three
' columns the result set returns.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_HasWorkFlowTypeChangedCount
''' <summary>
''' Result column names, looked up by exact name.
''' </summary>
Public Module Fields

    Public WORKFLOWTYPECHANGEDCOUNT As String = "WORKFLOWTYPECHANGEDCOUNT"
    Public CLIENTID As String = "CLIENTID"
    Public NEWOFFICEID As String = "NEWOFFICEID"

End Module


Public Class CacheItem
    Inherits Framework.CacheItem

    '=== COLUMNS ==============================================================================================================================================================================================

    Public Property ClientID As Integer?
    ''' <summary>
    ''' Together with ClientID, this is the key that cached items are matched on.
    ''' </summary>
    Public Property NewOfficeID As Integer?

    '=== PARAMETERS ===========================================================================================================================================================================================

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Rebuilt on every read. The API stores one list in Parameters and adds a second list
            ' to the command, so no SqlParameter ends up in two collections.
            Return New List(Of SqlParameter) From
            {
            ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
            ParameterHelper.CreateParameter("NewOfficeID", SqlDbType.Int, ParameterDirection.Input, NewOfficeID)
            }
        End Get
    End Property

    '=== COLUMN PARAMETERS FOR LINQ QUERIES ON THE CACHE DATA =================================================================================================================================================

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    '==========================================================================================================================================================================================================
    Public Sub New()
    End Sub

    ''' <summary>
    ''' API.Get calls this constructor with its optional arguments.
    ''' </summary>
    Public Sub New(ClientID As Integer?, NewOfficeID As Integer?)
        Me.ClientID = ClientID
        Me.NewOfficeID = NewOfficeID
    End Sub

End Class
End Namespace
