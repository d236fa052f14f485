Imports System.IO
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Public Class PrintHelper
    ''' <summary>
    ''' Single-report wrapper over PrintReportList.
    ''' </summary>
    Public Shared Sub PrintReport(report As IReport, Optional printerSettings As Printing.PrinterSettings = Nothing)
        PrintReportList(New List(Of IReport) From {report}, printerSettings)
    End Sub
    Public Shared Sub PrintReportList(reportList As List(Of IReport), Optional printerSettings As Printing.PrinterSettings = Nothing)
        Dim dialog As PrintDialog

        ' Ensure we have the printerSettings to print across with.  The print dialog typically
        '   is not intended for this type of functionality and does not work well
        '   https://stackoverflow.com/questions/10044286/print-using-printdialog-print-dialog-and-printdocument 
        If printerSettings Is Nothing Then
            ' Without settings the user is asked; cancelling leaves the settings Nothing, and
            ' nothing is printed.
            dialog = New PrintDialog() With {.AllowSomePages = True, .AllowCurrentPage = False, .UseEXDialog = True}
            If dialog.ShowDialog() = DialogResult.OK Then
                printerSettings = dialog.PrinterSettings
            End If
            dialog.Dispose()
        End If

        ' Actually print the report
        If printerSettings IsNot Nothing Then

            ' Each report prints on its own; a failure is logged and shown, and the loop moves on
            ' to the next report.
            For Each report In reportList
                Try
                    Dim reportHelper As New ReportHelper(report)
                    ' Print directly when the screen uses the default DPI, otherwise print a PDF copy through GhostScript
                    If DPIHelper.IsDefaultDPI Then
                        reportHelper.Print(printerSettings)
                    Else
                        ' A GUID gives each report its own temp file, e.g. <temp
                        ' folder><guid>.pdf; GetTempPath already ends with a backslash.
                        Dim tempFilePath As String = String.Format("{0}{1}.pdf", Path.GetTempPath(), Guid.NewGuid())
                        Dim ghostScriptLib As String = GetGhostScriptLocation()
                        If ghostScriptLib Is Nothing Then
                            MessageBoxHelper.ShowOK("GhostScript must be installed to allow report printing. Please download from https://www.ghostscript.com/", False)
                            ' Returning here stops the whole remaining list, not only this report.
                            Return
                        End If

                        Try
                            ' Generate a PDF copy of the report so that we can push it to the printer
                            If reportHelper.SaveAsPDF(Nothing, tempFilePath, Nothing) Then

                                ' Since they are potentially different from what the printer defaults too
                                '   we should ensure the paper size for the report meets that paper required
                                Dim parameters As String = ""
                                If reportHelper.PageType.PrintWidth IsNot Nothing Then
                                    ' Sizes are in points; FIXEDMEDIA with PDFFitPage scales each PDF
                                    ' page to this size. These parameters go unquoted onto the
                                    ' Ghostscript command line, and the printer name has its quotes
                                    ' stripped so it stays inside its own quoted argument.
                                    parameters += String.Format("-dDEVICEWIDTHPOINTS={0} -dDEVICEHEIGHTPOINTS={1} -dFIXEDMEDIA -dPDFFitPage", reportHelper.PageType.PrintWidth, reportHelper.PageType.PrintHeight)
                                End If

                                ' Push the PDF to the printer through GhostScript
                                '    GhostScript is required to be installed and the
                                '    gswin64c.exe file in its folder is used below
                                Using p As Process = Process.Start(New ProcessStartInfo() With {
                                    .FileName = String.Format("{0}\gswin64c.exe", ghostScriptLib),
                                    .Arguments = String.Format("-sDEVICE=mswinpr2 -dBATCH -dNOPAUSE {0} -sOutputFile=""%printer%{1}"" ""{2}""", parameters, Replace(printerSettings.PrinterName, """", ""), tempFilePath),
                                    .UseShellExecute = False,
                                    .RedirectStandardInput = True,
                                    .RedirectStandardOutput = False,
                                    .CreateNoWindow = True
                                    })
                                    ' Waiting keeps the temp file from being deleted while Ghostscript
                                    ' is still reading it.
                                    p.WaitForExit()
                                End Using
                            End If

                        Finally
                            ' Delete temp file
                            If File.Exists(tempFilePath) Then
                                File.Delete(tempFilePath)
                            End If
                        End Try
                    End If
                Catch ex As Exception
                    Dim msg As String = String.Format("{0} printing '{1}'. Please try again.", "An error occurred while", report.DocumentFileName)
                    App.MainForm.LogHandledWindowsException("PrintHelper.PrintReportList", msg, Nothing, ex)
                    MessageBoxHelper.ShowOK(msg, False)
                End Try
            Next

        End If
    End Sub
    ''' <summary>
    ''' Takes the first version subkey under HKLM\Software\GPL Ghostscript as the registry lists it.
    ''' The first GS_LIB entry is used as the folder expected to hold gswin64c.exe. Returns Nothing
    ''' when the key or its subkeys are missing.
    ''' </summary>
    Private Shared Function GetGhostScriptLocation() As String
        Dim ghostScriptKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\GPL Ghostscript")
        If ghostScriptKey Is Nothing OrElse ghostScriptKey.GetSubKeyNames.Length = 0 Then
            Return Nothing
        Else
            Dim version = ghostScriptKey.GetSubKeyNames()(0)
            ghostScriptKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(String.Format("{0}\{1}", "Software\GPL Ghostscript", version))
            Return ghostScriptKey.GetValue("GS_LIB").ToString.Split(";"c)(0)
        End If
    End Function
End Class
