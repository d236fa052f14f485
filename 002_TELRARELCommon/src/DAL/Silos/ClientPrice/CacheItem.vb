' Holds the nullable ClientPriceID that identifies one cached client price lookup, and turns it
' into stored procedure parameters.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ClientPrice
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientPriceID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Builds a new list on every read, holding one Int input parameter named ClientPriceID
            ' taken from the property's current value.
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Copies the SQLParameters entries into a list of its own and adds nothing beyond
            ' them.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientPriceID As Integer?)
        Me.ClientPriceID = ClientPriceID
    End Sub

End Class
End Namespace
