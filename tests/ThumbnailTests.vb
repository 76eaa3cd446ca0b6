Public Class ThumbnailTests
    Implements IDisposable

    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly config As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PDFThumbnail.exe.config")
    Private ReadOnly settings As String = File.ReadAllText(config)

    ' Writes a one-page PDF of that size in points, its page filled black.
    Private Sub WritePdf(name As String, width As Integer, height As Integer)
        Dim content = String.Format("0 g 0 0 {0} {1} re f", width, height)
        File.WriteAllText(Path.Combine(folder, name), "%PDF-1.4" & vbLf &
            "1 0 obj<</Type/Catalog/Pages 2 0 R>>endobj 2 0 obj<</Type/Pages/Kids[3 0 R]/Count 1>>endobj" & vbLf &
            String.Format("3 0 obj<</Type/Page/Parent 2 0 R/MediaBox[0 0 {0} {1}]/Contents 4 0 R>>endobj", width, height) & vbLf &
            String.Format("4 0 obj<</Length {0}>>stream", content.Length) & vbLf & content & vbLf & "endstream endobj" & vbLf &
            "trailer<</Size 5/Root 1 0 R>>" & vbLf & "%%EOF")
    End Sub

    ' Runs the built program with mono in the folder, as a user does, and returns what it printed.
    Private Function Run() As String
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PDFThumbnail.exe") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = folder}
        Using program = Process.Start(start)
            Dim output = program.StandardOutput.ReadToEnd()
            program.WaitForExit()
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
        File.WriteAllText(config, settings)
    End Sub

    <Fact>
    Public Sub FramesAThumbnailOfEachFirstPageInThePngOutputPath()
        ' The settings name the folder the program starts in for the PDFs, and a folder in it for the PNGs.
        Directory.CreateDirectory(Path.Combine(folder, "thumbnails"))
        File.WriteAllText(config, settings.Replace("""pngOutputPath"" value="".""", """pngOutputPath"" value=""thumbnails"""))
        WritePdf("portrait.pdf", 200, 300)
        WritePdf("landscape.pdf", 300, 200)
        WritePdf("square.pdf", 250, 250)

        Dim output = Run()

        AssertFramedThumbnail(output, "portrait", New Size(45, 59))
        AssertFramedThumbnail(output, "landscape", New Size(59, 45))
        AssertFramedThumbnail(output, "square", New Size(59, 45))
    End Sub

    ' The PNG in the output folder is announced, has the frame's size, and shows the page inside the frame.
    Private Sub AssertFramedThumbnail(output As String, name As String, size As Size)
        Dim png = Path.Combine("thumbnails", name & ".png")
        Assert.Contains("Generated thumbnail... " & png, output)
        Using thumbnail As New Bitmap(Path.Combine(folder, png))
            Assert.Equal(size, thumbnail.Size)
            Assert.Equal(Color.Black.ToArgb(), thumbnail.GetPixel(20, 20).ToArgb())
            Assert.Equal(0, thumbnail.GetPixel(0, 0).A)
        End Using
    End Sub

    <Fact>
    Public Sub AFileThatDoesNotOpenEndsTheRunWithTheExceptionPrinted()
        File.WriteAllText(Path.Combine(folder, "broken.pdf"), "not a PDF")

        Assert.Contains("System.IO.FileNotFoundException", Run())
        Assert.Empty(Directory.GetFiles(folder, "*.png"))
    End Sub
End Class
