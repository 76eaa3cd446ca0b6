' Stand-in for the Windows Forms clipboard, whose Mono version drops bitmaps: it keeps the data
' object in the process. It is declared in the global namespace, so that calls to Clipboard find it
' before the imported System.Windows.Forms.Clipboard.
Public Class Clipboard
    Private Shared data As IDataObject

    Public Shared Sub SetDataObject(data As Object)
        Clipboard.data = data
    End Sub

    Public Shared Function GetDataObject() As IDataObject
        Return data
    End Function
End Class
