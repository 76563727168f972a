''' <summary>
''' Gives PDFsharp the bytes of a font file. PDFsharp reads fonts through Windows' GDI, which Mono
''' lacks; there the file is the installed font that fontconfig (fc-match) names for the face.
''' </summary>
Public Class clsFontResolver
    Implements PdfSharp.Fonts.IFontResolver

    Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
        Return New PdfSharp.Fonts.FontResolverInfo(familyName & If(isBold, ":bold", "") & If(isItalic, ":italic", ""))
    End Function

    Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
        Dim psiMatch As New ProcessStartInfo("fc-match", "-f %{file} """ & faceName & """")
        psiMatch.UseShellExecute = False
        psiMatch.RedirectStandardOutput = True
        Using prcMatch As Process = Process.Start(psiMatch)
            Dim strFile As String = prcMatch.StandardOutput.ReadToEnd()
            prcMatch.WaitForExit()
            Return IO.File.ReadAllBytes(strFile)
        End Using
    End Function
End Class
