' Cache entry for team leave types, which takes no filters. SQLParameters is always empty, so the
' procedure runs without arguments, and LinqParameters returns a separate copy of that empty list.
' Fields names the columns of the returned rows.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TeamLeaveType
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Silo extensible framework"
#Region "Filter parameters"
#End Region

#Region "SQL and Linq parameters"
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parms = New List(Of SqlParameter)
                parms.AddRange(SQLParameters)
                Return parms
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

#End Region

#Region "Apply linq"
#End Region

#End Region

#Region "Silo custom functionality"
#End Region

    End Class

    ''' <summary>
    ''' Column names used to read leave type rows from MasterData.
    ''' </summary>
    Public Module Fields
        Public LEAVETYPEID As String = "LEAVETYPEID"
        Public LEAVETYPENAME As String = "LEAVETYPENAME"
        Public ISPUBLICHOLIDAY As String = "ISPUBLICHOLIDAY"
        'Put any filter fields appended
    End Module
End Namespace
