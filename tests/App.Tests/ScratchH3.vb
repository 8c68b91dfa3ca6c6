Imports System.Reflection
Public Class ScratchH3
    <Fact>
    Public Sub Dbg()
        Dim sb As New StringBuilder
        Dim asm = GetType(Login).Assembly
        For Each t In asm.GetTypes().Where(Function(x) x.Namespace IsNot Nothing AndAlso x.Namespace.StartsWith("My"))
            sb.AppendLine(t.FullName & " : " & t.BaseType?.FullName)
        Next
        Dim cab = GetType(Microsoft.VisualBasic.ApplicationServices.ConsoleApplicationBase)
        sb.AppendLine(cab.Assembly.Location)
        For Each m In cab.GetMembers(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
            sb.AppendLine("  " & m.MemberType.ToString & " " & m.Name)
        Next
        File.WriteAllText("/tmp/h3dbg.txt", sb.ToString)
    End Sub
End Class
