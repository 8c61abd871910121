''' <summary>
''' The program releases the ERP's objects with Marshal.ReleaseComObject. There is no COM on this
''' machine: the objects of the ERP API stand-in are plain .NET objects, which the framework's
''' ReleaseComObject refuses. This class, in the program's root namespace, takes those calls and
''' hands only real COM objects on to the framework.
''' </summary>
Friend Class Marshal
    Public Shared Function ReleaseComObject(o As Object) As Integer
        If System.Runtime.InteropServices.Marshal.IsComObject(o) Then Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        Return 0
    End Function
End Class
