Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxHomeHistory.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods
#Region "Private Members"
        ''' <summary>
        ''' Object containing all fields passed from the code generator.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region
#Region "New"

        ''' <summary>
        ''' Custom methods are only intialised from the Configuration itself. This prevents direct access to custom methods 
        ''' from other screens.
        ''' </summary>
        Friend Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region
#Region "Main - Methods"
        ''' <summary>
        ''' Only a new record (no TaxHomeHistoryID) gets a default filing type, so an existing
        ''' record keeps its stored one. When the return excludes the spouse, RefreshState disables
        ''' the filing-type combo. Main_IsValid requires it to have a value, so without this default
        ''' Save could never enable.
        ''' </summary>
        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields
                If Not .TaxHomeHistoryID.HasValue Then
                    If .InclSpouse_IsNo = True Then
                        .TSJTypeIDComboBox.SelectedValue = 1
                    End If
                End If

            End With

            Return New CustomMethodSuccess

        End Function
#End Region
    End Class

End Namespace
