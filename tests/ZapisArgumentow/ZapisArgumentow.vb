' Stands in for zentalio.exe in the plug-in's tests: copied as zentalio.exe next to norvoRo.dll, it
' writes the arguments it was started with to args.txt in its own folder, one a line, and ends.
Module ZapisArgumentow
    Sub Main(ByVal args() As String)
        File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "args.txt"), args)
    End Sub
End Module
