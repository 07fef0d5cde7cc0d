' Turns Portrait.jpg into ASCII art in test.txt: the image is scaled to 150x150, its pixels flow
' lazily through gray conversion and character mapping, and Chunk cuts them into lines.
Imports System.Drawing
Imports System.IO
Module Module1

    Function GetPixels(bmp As Bitmap) As IEnumerable(Of Color)
        ' Yields pixels row by row with x varying fastest, so each run of width pixels forms one
        ' line.
        Return From y In Enumerable.Range(0, bmp.Width)
               From x In Enumerable.Range(0, bmp.Height)
               Select bmp.GetPixel(x, y)
    End Function

    Function GrayScalePixels(pixels As IEnumerable(Of Color)) As IEnumerable(Of Color)
        ' Weighted luminance: (100,150,200) gives 140.5, which CInt rounds to 140 on all three
        ' channels.
        Return pixels.Select(Function(p) New With {p, .g = 0.3 * p.R + 0.59 * p.G + 0.11 * p.B}).
            Select(Function(x) Color.FromArgb(CInt(x.g), CInt(x.g), CInt(x.g)))
    End Function

    Function GetChars(pixels As IEnumerable(Of Color)) As IEnumerable(Of Char)
        ' Reading R suffices because the gray channels match; 140 falls in the 130 band, giving
        ' "o".
        Return From p In pixels
               Select If(p.R >= 230, " "c,
                      If(p.R >= 200, "."c,
                         If(p.R >= 180, "*"c,
                            If(p.R >= 160, ":"c,
                                If(p.R >= 130, "o"c,
                                   If(p.R >= 100, "&"c,
                                      If(p.R >= 70, "8"c,
                                          If(p.R >= 50, "#"c, "@"c))))))))


    End Function
    Sub Main()
        Dim picture As Image = Image.FromFile("Portrait.jpg")
        Dim bmp As New Bitmap(picture, 150, 150)
        picture.Dispose()
        Dim lines = From part In Chunk(GetChars(GrayScalePixels(GetPixels(bmp))), bmp.Width)
                  Select String.Join("", part)

        ' Joining enumerates the lazy query, which reads bmp, so it must come before Dispose.
        Dim all = String.Join(vbCrLf, lines)
        bmp.Dispose()
        File.WriteAllText("test.txt", all)

    End Sub

    <System.Diagnostics.DebuggerStepThrough>
    Iterator Function Chunk(Of T)(source As IEnumerable(Of T), chunksize As Integer) As IEnumerable(Of IEnumerable(Of T))

        While source.Any()
            ' Skips stack up, so each later chunk re-enumerates the source from its start.
            Yield source.Take(chunksize)
            source = source.Skip(chunksize)
        End While

    End Function

End Module
