' Stand-in for Acrobat's automation objects, which can't be had here: the PDF work is handed to
' Debian's poppler-utils, pdfinfo for the page count and sizes and pdftoppm for the page image.
Namespace Acrobat
    <ProgId("AcroExch.PDDoc")>
    Public Class CAcroPDDoc
        Private fileName As String
        Private info As String

        ' Returns non-zero when pdfinfo can open the file as a PDF, 0 when it cannot. pdfinfo lists
        ' the size of every page, which the pages then read.
        Public Function Open(path As String) As Integer
            fileName = path
            Dim pdfinfo As Process = Poppler.Run("pdfinfo", String.Format("-f 1 -l {0} ""{1}""", Integer.MaxValue, path))
            info = pdfinfo.StandardOutput.ReadToEnd()
            pdfinfo.WaitForExit()
            Return If(pdfinfo.ExitCode = 0, 1, 0)
        End Function

        Public Function GetNumPages() As Integer
            Return CInt(Regex.Match(info, "Pages:\s+(\d+)").Groups(1).Value)
        End Function

        ' Pages are counted from 0.
        Public Function AcquirePage(pageIndex As Integer) As CAcroPDPage
            Return New CAcroPDPage(fileName, pageIndex + 1, info)
        End Function

        Public Sub Close()
            fileName = Nothing
            info = Nothing
        End Sub
    End Class

    Public Class CAcroPDPage
        Private ReadOnly fileName As String
        Private ReadOnly pageNumber As Integer
        Private ReadOnly info As String

        Friend Sub New(fileName As String, pageNumber As Integer, info As String)
            Me.fileName = fileName
            Me.pageNumber = pageNumber
            Me.info = info
        End Sub

        ' The page's width (X) and height (Y) in points.
        Public Function GetSize() As Object
            Dim size As Match = Regex.Match(info, "Page\s+" & pageNumber & " size:\s+([\d.]+) x ([\d.]+)")
            Return New Point(CInt(Val(size.Groups(1).Value)), CInt(Val(size.Groups(2).Value)))
        End Function

        ' Renders the part of the page that rect bounds, shifted by the origin, at zoom percent, and
        ' puts the bitmap on the clipboard.
        Public Sub CopyToClipboard(rect As CAcroRect, xOrigin As Integer, yOrigin As Integer, zoom As Integer)
            Dim pdftoppm As Process = Poppler.Run("pdftoppm", String.Format("-f {0} -l {0} -r {1} -x {2} -y {3} -W {4} -H {5} -png ""{6}""",
                pageNumber, 72 * zoom \ 100, (rect.Left + xOrigin) * zoom \ 100, (rect.Top + yOrigin) * zoom \ 100,
                (rect.Right - rect.Left) * zoom \ 100, (rect.Bottom - rect.Top) * zoom \ 100, fileName))
            Dim image As New MemoryStream()
            pdftoppm.StandardOutput.BaseStream.CopyTo(image)
            pdftoppm.WaitForExit()
            Clipboard.SetDataObject(New DataObject(DataFormats.Bitmap, New Bitmap(image)))
        End Sub
    End Class

    <ProgId("AcroExch.Rect")>
    Public Class CAcroRect
        Public Left, Right, Top, Bottom As Integer
    End Class

    Friend Module Poppler
        ' Starts a poppler-utils tool with its standard output to be read by the caller.
        Function Run(tool As String, arguments As String) As Process
            Return Process.Start(New ProcessStartInfo(tool, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        End Function
    End Module
End Namespace
