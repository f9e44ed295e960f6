Imports PdfSharp.Fonts

''' <summary>
''' Fuori da Windows PDFsharp non trova da solo i caratteri: ogni famiglia richiesta (Arial) si
''' risolve in Liberation Sans, che ne ha le stesse metriche.
''' </summary>
Friend Class clsFontResolver
    Implements IFontResolver

    Private Const FONTDIR As String = "/usr/share/fonts/truetype/liberation/"

    Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Dim sStyle As String = If(bold, "Bold", "") & If(italic, "Italic", "")
        Return New FontResolverInfo("LiberationSans-" & If(sStyle = "", "Regular", sStyle))
    End Function

    Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
        Return IO.File.ReadAllBytes(FONTDIR & faceName & ".ttf")
    End Function

End Class
