' Part of the stand-in for WebSupergoo.ABCpdf9: the fonts PDFsharp draws with. Every family
' name (Verdana and the like) is drawn with DejaVu Sans from Debian's fonts-dejavu-core; names
' with "mono"/"courier" take DejaVu Sans Mono and "serif"/"times" DejaVu Serif.
Imports System.IO
Imports PdfSharp.Fonts

Friend Class DejaVuFontResolver
    Implements IFontResolver

    Friend Const FontFolder As String = "/usr/share/fonts/truetype/dejavu"

    Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Dim name As String = familyName.ToLowerInvariant
        Dim face As String = "DejaVuSans"
        If name.Contains("mono") OrElse name.Contains("courier") Then
            face = "DejaVuSansMono"
        ElseIf name.Contains("serif") AndAlso Not name.Contains("sans") OrElse name.Contains("times") Then
            face = "DejaVuSerif"
        End If
        If isBold Then face &= "-Bold"
        Return New FontResolverInfo(face)
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        Return File.ReadAllBytes(Path.Combine(FontFolder, faceName & ".ttf"))
    End Function
End Class
