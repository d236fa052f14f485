' Cache entry for KPIReportStatus data. The stored procedure takes no parameters, so SQLParameters
' and LinqParameters return new empty lists on every read, and API.Get passes these when building
' the command.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.KPIReportStatus

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Constructors "

        Public Sub New()

            ' required for deserialization

        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get

                Dim parameterList As New List(Of SqlParameter)

                Return parameterList

            End Get
        End Property

        ''' <summary>
        ''' Mirrors SQLParameters, so it is empty as well.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get

                Dim parameterList As New List(Of SqlParameter)

                parameterList.AddRange(SQLParameters)

                Return parameterList

            End Get
        End Property

#End Region

    End Class

End Namespace
