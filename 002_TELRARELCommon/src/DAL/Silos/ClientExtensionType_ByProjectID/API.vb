' Holds the single filter for a project-scoped client-extension-type query and turns it into SQL
' parameters. A CacheItem carries FilterProjectID, SQLParameters wraps it as one Int input
' parameter named FilterProjectID, and LinqParameters hands back a copy of that list. The Fields
' module lists column names as strings so that code reading rows by name can share one spelling.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ClientExtensionType_ByProjectID
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Parameters"
        ''' <summary>
        ''' Nothing means no project filter, and it is passed to the parameter helper as it stands.
        ''' </summary>
        Public Property FilterProjectID As Integer?

        ''' <summary>
        ''' Builds a new one-item list on every read, so a command can take ownership of the
        ''' parameters without touching another command's list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("FilterProjectID", SqlDbType.Int, ParameterDirection.Input, FilterProjectID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameter objects that SQLParameters just
        ''' built.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim tmp As New List(Of SqlClient.SqlParameter)
                tmp.AddRange(SQLParameters)
                Return tmp
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal FilterProjectID As Integer?)
            Me.FilterProjectID = FilterProjectID
        End Sub

#End Region
    End Class

    Public Module Fields
        Public CLIENTEXTENSIONTYPEID As String = "CLIENTEXTENSIONTYPEID"
        Public EXTENSIONDATE As String = "EXTENSIONDATE"
        Public EXTENSIONSTATUSNAME As String = "EXTENSIONSTATUSNAME"
        Public EXTENSIONTYPENAME As String = "EXTENSIONTYPENAME"
        Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
        Public TAXYEAR As String = "TAXYEAR"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public FILTERPROJECTID As String = "FILTERPROJECTID"
        Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
        Public CLIENTNAME As String = "CLIENTNAME"
    End Module

End Namespace
