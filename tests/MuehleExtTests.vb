Imports System.IO
Imports Xunit

' Main ends with End, which ends its process, so each test starts the built program under mono
' as a child process, with a fresh HOME so that Mono's registry starts empty.
Public Class MuehleExtTests

    Private ReadOnly Home As String = Directory.CreateTempSubdirectory("muehle").FullName

    Private Function Start(ByVal Exe As String, ParamArray Args() As String) As Process
        Dim Info As New ProcessStartInfo("mono")
        Info.ArgumentList.Add(Path.Combine(CStr(AppContext.GetData("ExtDir")), Exe))
        For Each Arg In Args : Info.ArgumentList.Add(Arg) : Next
        Info.Environment("HOME") = Home
        Return Process.Start(Info)
    End Function

    ' All values that Mono's registry holds under this HOME.
    Private Function Registry() As String
        Dim Dir = Path.Combine(Home, ".mono", "registry")
        If Not Directory.Exists(Dir) Then Return ""
        Return String.Concat(Directory.GetFiles(Dir, "values.xml", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
    End Function

    <Fact>
    Public Sub NothingChosenEndsAtOnceAndSavesNothing()
        Dim Ext = Start("MuehleExt.exe")
        Assert.True(Ext.WaitForExit(20000))
        Assert.Equal(0, Ext.ExitCode)
        Assert.DoesNotContain("CntChk", Registry())
    End Sub

End Class
