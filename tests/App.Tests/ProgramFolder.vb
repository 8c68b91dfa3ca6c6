Imports System.Windows.Forms

''' <summary>
''' Under vstest the program's Application.StartupPath is the test host's folder, not the test
''' output. Prepare copies the files the program reads beside its exe (ErrorDef.csv, bulk/,
''' Database/) from the test output there. Settings come from App.Tests.dll.config.
''' </summary>
Friend Module ProgramFolder
    Public Sub Prepare()
        Dim src As String = AppDomain.CurrentDomain.BaseDirectory
        Dim dst As String = Application.StartupPath
        If Path.GetFullPath(src).TrimEnd("/"c, "\"c) = Path.GetFullPath(dst).TrimEnd("/"c, "\"c) Then Return
        File.Copy(Path.Combine(src, "ErrorDef.csv"), Path.Combine(dst, "ErrorDef.csv"), True)
        For Each dir As String In {"bulk", "Database"}
            If Not Directory.Exists(Path.Combine(src, dir)) Then Continue For
            For Each f As String In Directory.GetFiles(Path.Combine(src, dir), "*", SearchOption.AllDirectories)
                Dim target As String = Path.Combine(dst, f.Substring(src.Length).TrimStart("/"c, "\"c))
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.Copy(f, target, True)
            Next
        Next
    End Sub
End Module
