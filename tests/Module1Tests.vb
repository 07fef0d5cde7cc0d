''' <summary>
''' Checks Module1 both end to end and in parts. The end-to-end test draws nine gray stripes, each
''' 50 pixels tall, into a 150×450 Portrait.jpg in a fresh temporary folder, runs Main, and reads
''' the text back from test.txt. The other tests check the gray conversion, the character thresholds
''' and the chunking. The working directory is switched to the temporary folder around Main, because
''' both files are named by relative path.
''' </summary>
Public Class Module1Tests

    ' One gray level inside each range of GetChars, from the lightest to the darkest, with its character.
    Private Shared ReadOnly Bands As Integer() = {240, 215, 190, 170, 145, 115, 85, 60, 25}
    Private Const BandChars As String = " .*:o&8#@"

    <Fact>
    Public Sub MainWritesPortraitAsAsciiArt()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim previous = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = folder
            Using picture As New Bitmap(150, 450), g = Graphics.FromImage(picture)
                For i = 0 To Bands.Length - 1
                    Using brush As New SolidBrush(Color.FromArgb(Bands(i), Bands(i), Bands(i)))
                        g.FillRectangle(brush, 0, i * 50, 150, 50)
                    End Using
                Next
                picture.Save("Portrait.jpg", ImageFormat.Jpeg)
            End Using

            Module1.Main()

            Dim lines = File.ReadAllText("test.txt").Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal(150, lines.Length)
            ' Every row must be as long as there are rows, so the text output is square.
            Assert.All(lines, Sub(line) Assert.Equal(lines.Length, line.Length))
            For i = 0 To Bands.Length - 1
                ' The 450 pixel rows become 150 text rows, so each 50-pixel band spans about 16.7
                ' text rows; for band 0, CInt(0.5*150/9) gives 8, which falls inside rows 0 to 16.
                Dim middle = CInt((i + 0.5) * 150 / Bands.Length)
                Assert.Equal(New String(BandChars(i), lines.Length), lines(middle))
            Next
        Finally
            Environment.CurrentDirectory = previous
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub GrayLevelsMapToCharactersOnBothSidesOfEachThreshold()
        Dim grays = Module1.GrayScalePixels({Color.White, Color.Black, Color.FromArgb(10, 20, 30)}).ToArray()
        ' The colour (10,20,30) must come out as 18, not its plain mean of 20, so the gray level
        ' is not a simple average.
        Assert.Equal({255, 0, 18}, grays.Select(Function(p) CInt(p.R)))
        Assert.All(grays, Sub(p) Assert.True(p.R = p.G AndAlso p.G = p.B))

        ' Each pair straddles one boundary: 230 still maps to a space while 229 maps to '.', so
        ' every boundary value belongs to the lighter character.
        Dim levels = {230, 229, 200, 199, 180, 179, 160, 159, 130, 129, 100, 99, 70, 69, 50, 49}
        Dim chars = Module1.GetChars(levels.Select(Function(v) Color.FromArgb(v, v, v)))
        Assert.Equal(" ..**::oo&&88##@", New String(chars.ToArray()))
    End Sub

    <Fact>
    Public Sub ChunkCutsIntoPiecesWithAShorterLast()
        Dim chunks = Module1.Chunk({1, 2, 3, 4, 5}, 2).Select(Function(c) c.ToArray()).ToArray()
        Assert.Equal({New Integer() {1, 2}, New Integer() {3, 4}, New Integer() {5}}, chunks)
        ' An empty input must yield no chunks at all, not a single empty chunk.
        Assert.Empty(Module1.Chunk(New Integer() {}, 2))
    End Sub

End Class
