' Stand-in for Marshal.ReleaseComObject: there is no COM here, and the Acrobat stand-in's objects are
' plain objects with nothing to release. It is declared in the global namespace, so that calls to
' Marshal find it before the imported System.Runtime.InteropServices.Marshal.
Public Class Marshal
    Public Shared Function ReleaseComObject(o As Object) As Integer
        Return 0
    End Function
End Class
