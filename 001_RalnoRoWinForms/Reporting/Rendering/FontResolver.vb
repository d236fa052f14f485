Imports PdfSharp.Fonts

Namespace Rendering

  ''' <summary>
  ''' Gives PDFsharp the machine's own font files: the system fonts folder on Windows, the usual
  ''' font folders elsewhere. Arial is taken where it is installed, else a metric-compatible or
  ''' common sans face (Liberation Sans, DejaVu Sans).
  ''' </summary>
  Friend Class FontResolver
    Implements IFontResolver

    ''' <summary>
    ''' Each row is one family's files in the order regular, bold, italic, bold italic, matching the
    ''' index ResolveTypeface computes; rows are tried top to bottom.
    ''' </summary>
    Private Shared ReadOnly _candidates As String()() = {
      New String() {"arial.ttf", "arialbd.ttf", "ariali.ttf", "arialbi.ttf"},
      New String() {"LiberationSans-Regular.ttf", "LiberationSans-Bold.ttf", "LiberationSans-Italic.ttf", "LiberationSans-BoldItalic.ttf"},
      New String() {"DejaVuSans.ttf", "DejaVuSans-Bold.ttf", "DejaVuSans-Oblique.ttf", "DejaVuSans-BoldOblique.ttf"}}

    ''' <summary>
    ''' Maps a font file name to its full path; the comparison ignores case so a differently cased
    ''' file name still matches, and the first file found wins when two folders hold the same name.
    ''' </summary>
    Private Shared ReadOnly _files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly _lock As New Object

    ''' <summary>
    ''' Installs the resolver unless one is set already.
    ''' </summary>
    Public Shared Sub Register()
      SyncLock _lock
        ' The setting is global to PDFsharp and RenderPdf calls this each time; the lock keeps two
        ' threads from both installing a resolver.
        If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New FontResolver()
      End SyncLock
    End Sub

    Private Shared Function FindFile(name As String) As String
      SyncLock _lock
        ' The folders are scanned once, on the first lookup, including all subfolders; if no .ttf
        ' file is found the count stays zero and the scan runs again on the next lookup.
        If _files.Count = 0 Then
          Dim folders As New List(Of String) From {
            Environment.GetFolderPath(Environment.SpecialFolder.Fonts),
            "/usr/share/fonts", "/usr/local/share/fonts", "/Library/Fonts", "/System/Library/Fonts",
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")}
          For Each folder In folders
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Continue For
            For Each file In Directory.EnumerateFiles(folder, "*.ttf", SearchOption.AllDirectories)
              Dim key = Path.GetFileName(file)
              If Not _files.ContainsKey(key) Then _files(key) = file
            Next
          Next
        End If
        Dim found As String = Nothing
        _files.TryGetValue(name, found)
        Return found
      End SyncLock
    End Function

    Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
      ' Bold adds 1 and italic 2, so bold italic gives 3, the fourth file of a row.
      Dim index = If(bold, 1, 0) + If(italic, 2, 0)
      For Each family In _candidates
        Dim file = FindFile(family(index))
        If file IsNot Nothing Then Return New FontResolverInfo(file)
        file = FindFile(family(0))
        ' When only the regular file exists, the bold and italic flags ask PDFsharp to simulate
        ' the style from it.
        If file IsNot Nothing Then Return New FontResolverInfo(file, bold, italic)
      Next
      ' Reached only when no candidate family has either the styled or the regular file.
      Throw New FileNotFoundException("No font for PDF output was found (install fonts-liberation or fonts-dejavu).")
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
      ' faceName is the full path placed in FontResolverInfo above, so the file is read directly.
      Return File.ReadAllBytes(faceName)
    End Function

  End Class

End Namespace
