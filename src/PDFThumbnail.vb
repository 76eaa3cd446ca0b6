Imports System.IO
Imports Acrobat
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Configuration

Module PDFThumbnail
    ''' <summary>
    ''' Windows Forms clipboard access requires a single-threaded apartment, so Main must keep this
    ''' attribute.
    ''' </summary>
    <STAThread()> _
    Sub Main()
        Dim reader As AppSettingsReader = New AppSettingsReader
        Dim pddoc As CAcroPDDoc
        Dim page As CAcroPDPage
        Dim rect As CAcroRect
        Dim obj As Object
        Dim pdfPath As String = CType(reader.GetValue("pdfInputPath", GetType(String)), String)
        Dim pngOutputPath As String = CType(reader.GetValue("pngOutputPath", GetType(String)), String)
        Dim pdfName() As String
        Dim i As Integer
        Dim filePath As String
        Dim pngFileName As String
        Dim numPages As Integer
        Dim retOpen As Integer
        ' The template images used to frame the thumbnails
        Dim templateImagePortraitPath As String = Path.Combine(Application.StartupPath, "pdftemplate_portrait.gif")
        Dim templateImageLandscapePath As String = Path.Combine(Application.StartupPath, "pdftemplate_landscape.gif")

        ' The Try wraps the whole loop, so the first failing document ends the run and later files
        ' are not processed.
        Try
            ' Get all the PDF files in specified path
            pdfName = Directory.GetFiles(pdfPath, "*.pdf")
            ' Loop files in the path
            For i = 0 To pdfName.Length - 1
                filePath = pdfName(i)
                ' The thumbnail is written to the pngOutputPath folder, with the source file's name
                ' and a .png extension.
                pngFileName = Path.Combine(pngOutputPath, Path.ChangeExtension(Path.GetFileName(filePath), ".png"))
                ' Create the Acrobat.PDDOC COM object
                pddoc = CreateObject("AcroExch.PDDoc")
                ' Check to make sure the file opens
                retOpen = pddoc.Open(filePath)
                ' Open returns zero when the document cannot be opened, which is raised here as an
                ' error.
                If retOpen = 0 Then
                    Throw New FileNotFoundException()
                End If
                ' Get total number of pages in the PDF
                numPages = pddoc.GetNumPages()
                ' Get the first page of the PDF
                page = pddoc.AcquirePage(0)
                ' Get the page size. Returned as an object with values X and Y
                obj = page.GetSize()
                ' Set the variables as needed
                rect = CreateObject("AcroExch.Rect")
                ' The rectangle spans the whole first page using the size GetSize reports.
                rect.Left = 0
                rect.right = obj.x
                rect.Top = 0
                rect.bottom = obj.y
                ' Copy the first page of the PDF to the clipboard
                page.CopyToClipboard(rect, 0, 0, 100)
                ' Create a IDataObect which allows the manipulation of the clipboard
                Dim iData As IDataObject = Clipboard.GetDataObject
                ' Check to make sure the data format is bitmap
                If iData.GetDataPresent(DataFormats.Bitmap) Then
                    ' Get the bitmap from the clipboard with the data
                    Dim pdfClipBitmap As Bitmap = CType(iData.GetData(DataFormats.Bitmap), Bitmap)
                    Dim thumbWidth As Integer = 38
                    Dim thumbHeight As Integer = 52

                    Dim currentTemplateImagePath As String
                    Dim templateBitmap As Bitmap

                    ' If y is not greater than x (a landscape image) swtich
                    ' the dimensions for the tumbnail and change image
                    If obj.x < obj.y Then
                        ' Only pages strictly taller than wide count as portrait; square pages
                        ' take the landscape frame.
                        currentTemplateImagePath = templateImagePortraitPath
                    Else
                        currentTemplateImagePath = templateImageLandscapePath
                        ' Swap the two sizes with XOR, so the landscape thumbnail becomes 52 wide
                        ' by 38 high instead of 38 by 52.
                        thumbWidth = thumbWidth Xor thumbHeight
                        thumbHeight = thumbWidth Xor thumbHeight
                        thumbWidth = thumbWidth Xor thumbHeight
                    End If

                    templateBitmap = New Bitmap(currentTemplateImagePath)

                    ' The page is scaled to exactly these pixel sizes, so its own aspect ratio is
                    ' not kept, only the orientation.
                    Dim thumbnailBitmap As Image = pdfClipBitmap.GetThumbnailImage(thumbWidth, thumbHeight, Nothing, Nothing)

                    ' Create a output bitmap object with with the thumbnail dimensions
                    Dim outputBitmap As New Bitmap(thumbWidth + 7, thumbHeight + 7, PixelFormat.Format32bppArgb)

                    ' Make the default background transparent
                    templateBitmap.MakeTransparent()

                    ' Create a graphics object to be manipulated
                    Dim graphicsBitmap As Graphics = Graphics.FromImage(outputBitmap)

                    ' Paste the thumbnailBitmap into the graphicsBitmap
                    graphicsBitmap.DrawImage(thumbnailBitmap, 2, 2, thumbWidth, thumbHeight)

                    ' Paste the template image on the outputBitmap, leave a transparent boarder around the actual thumbnail
                    graphicsBitmap.DrawImage(templateBitmap, 0, 0)

                    ' Save the file out to disk as a .PNG
                    outputBitmap.Save(pngFileName, ImageFormat.Png)

                    Console.WriteLine("Generated thumbnail... {0}", pngFileName)

                    ' Dispose graphics object and the bitmaps
                    graphicsBitmap.Dispose()
                    outputBitmap.Dispose()
                    thumbnailBitmap.Dispose()
                    templateBitmap.Dispose()
                    pdfClipBitmap.Dispose()
                End If

                ' Close the PDF document
                pddoc.Close()

                ' Release the various COM objects to avoid memory leaks.
                Marshal.ReleaseComObject(page)
                Marshal.ReleaseComObject(rect)
                Marshal.ReleaseComObject(pddoc)
            Next

            ' Catch any errors
        Catch ex As Exception
            ' Only the exception text is reported, and the program then ends without processing
            ' further files.
            Console.WriteLine(ex)
        End Try
    End Sub
End Module
