' Stand-in for Excel: there is no COM object to release here, and under Mono
' Marshal.ReleaseComObject throws for any other object. On Windows the real Office interop
' reference replaces this assembly, and Marshal's method is used again.
Public Module ExcelComRelease
    Public Function ReleaseComObject(ByVal o As Object) As Integer
        Return 0
    End Function
End Module
