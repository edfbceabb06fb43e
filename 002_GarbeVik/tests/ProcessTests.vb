Imports System.IO
Imports Xunit

Public Class ProcessTests
    <Fact>
    Public Sub CallProcess_StartsProgram_KillProcess_EndsItByName()
        ' CallProcess passes no arguments, so the program is a copy of perl under a name of its own
        ' that PERL5DB keeps waiting 60 s before it reads its (empty) script.
        Dim name As String = "gvk" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath, name)
        File.Copy("/usr/bin/perl", path)
        Dim app As New GarbeVik.clsMyAppParent
        Try
            Environment.SetEnvironmentVariable("PERL5OPT", "-d")
            Environment.SetEnvironmentVariable("PERL5DB", "BEGIN { sleep 60 }")
            app.CallProcess(path)
        Finally
            Environment.SetEnvironmentVariable("PERL5OPT", Nothing)
            Environment.SetEnvironmentVariable("PERL5DB", Nothing)
        End Try
        Threading.Thread.Sleep(1000)
        Assert.Single(Process.GetProcessesByName(name))
        app.KillProcess(name)
        Threading.Thread.Sleep(1000)
        Assert.Empty(Process.GetProcessesByName(name))
        File.Delete(path)
    End Sub
End Class
