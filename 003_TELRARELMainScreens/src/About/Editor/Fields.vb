Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces

Namespace About.Editor

''' <summary>
''' Builds every header and screen control for the About box and exposes them through IFields. Each
''' value label has a caption label beside it; Configuration fills the values.
''' </summary>
Public Class Fields
    Implements IFields


    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Builds each control once. View places these same instances in every layout it creates, and
    ''' Configuration fills the blank value labels in ShowScreen.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "About"}
        'HeaderPanelSubTitleLabel ----------------------------------------------------------------------------------------
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'HeaderPanelUserInfoLabel ----------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class


        'Screen
        'Buttons
        'MainCancelButton -----------------------------------------------------------------------------------------------
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        'AppNameLabel ---------------------------------------------------------------------------------------------------
        AppNameLabel = New Label With {.Name = "AppNameLabel"}
        ' Caption labels carry fixed text. The named value label beside each one stays blank until
        ' ShowScreen fills it.
        AppNameLabel_Label = New Label With {.Caption = "Program:"}
        'VersionLabel ---------------------------------------------------------------------------------------------------
        VersionLabel = New Label With {.Name = "VersionLabel"}
        VersionLabel_Label = New Label With {.Caption = "Version:"}
        'DatabaseLabel --------------------------------------------------------------------------------------------------
        DatabaseLabel = New Label With {.Name = "DatabaseLabel"}
        DatabaseLabel_Label = New Label With {.Caption = "Database:"}
        'UserLabel ------------------------------------------------------------------------------------------------------
        UserLabel = New Label With {.Name = "UserLabel"}
        UserLabel_Label = New Label With {.Caption = "User:"}

    End Sub

#Region " Header "

    ''' <summary>
    ''' View places the title and subtitle labels in the two header rows. Configuration.Refresh
    ''' rewrites the subtitle each time it runs.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' Controller attaches the close handler to this button, and ShowScreen makes it the dialog's
    ''' AcceptButton. Its Name is CancelButton while its caption reads Close.
    ''' </summary>
    Public Property MainCancelButton As Button

#Region " Screen "

    ''' <summary>
    ''' The properties come in pairs: each X_Label holds the caption and X holds the value. View
    ''' puts each pair side by side in one row, caption first.
    ''' </summary>
    Public Property AppNameLabel_Label As Label
    Public Property AppNameLabel As Label
    Public Property VersionLabel_Label As Label
    ''' <summary>
    ''' Filled from the three nullable version columns joined by dots, or left blank when the
    ''' version silo has no rows.
    ''' </summary>
    Public Property VersionLabel As Label
    Public Property DatabaseLabel_Label As Label
    ''' <summary>
    ''' Shows the database name taken from the program's connection credentials.
    ''' </summary>
    Public Property DatabaseLabel As Label
    Public Property UserLabel_Label As Label
    ''' <summary>
    ''' Shows the current user's display name and role, joined by a dash.
    ''' </summary>
    Public Property UserLabel As Label
#End Region

End Class

End Namespace
