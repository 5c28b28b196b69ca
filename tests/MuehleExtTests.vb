Imports System.IO
Imports Xunit

' Main ends with End, which ends its process, so each test starts the built program under mono
' as a child process, with a fresh HOME so that Mono's registry starts empty. The game's stand-in
' (stubs/Game) chooses a sound as the game does and starts MuehleExt.exe.
Public Class MuehleExtTests
    Implements IDisposable

    Private ReadOnly Home As String = Directory.CreateTempSubdirectory("muehle").FullName
    Private ReadOnly Started As New List(Of Process)
    Private Lang As String = "de_DE.UTF-8"

    Private Function Start(ByVal Exe As String, ParamArray Args() As String) As Process
        Dim Info As New ProcessStartInfo("mono")
        Info.ArgumentList.Add(Path.Combine(CStr(AppContext.GetData("ExtDir")), Exe))
        For Each Arg In Args : Info.ArgumentList.Add(Arg) : Next
        Info.Environment("HOME") = Home
        Info.Environment("LANG") = Lang
        Info.Environment.Remove("LC_ALL")
        Started.Add(Process.Start(Info))
        Return Started.Last()
    End Function

    ' All values that Mono's registry holds under this HOME.
    Private Function Registry() As String
        Dim Dir = Path.Combine(Home, ".mono", "registry")
        If Not Directory.Exists(Dir) Then Return ""
        Return String.Concat(Directory.GetFiles(Dir, "values.xml", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Child In Started
            If Not Child.HasExited Then Child.Kill(True)
        Next
        Directory.Delete(Home, True)
    End Sub

    <Fact>
    Public Sub NothingChosenEndsAtOnceAndSavesNothing()
        Dim Ext = Start("MuehleExt.exe")
        Assert.True(Ext.WaitForExit(20000))
        Assert.Equal(0, Ext.ExitCode)
        Assert.DoesNotContain("CntChk", Registry())
    End Sub

    <Theory>
    <InlineData("en_US.UTF-8")>
    <InlineData("fr_CA.UTF-8")>
    Public Sub NoticeShowsOnceInTheUsaAndCanada(ByVal Culture As String)
        Lang = Culture
        Dim First = Start("Game.exe", "3")
        ' xdotool waits for the box, then presses Return in it.
        Dim Key = Process.Start("xdotool", "search --sync --onlyvisible --name ^Note$ windowfocus --sync key Return")
        Started.Add(Key)
        Assert.True(Key.WaitForExit(30000), "no box titled Note showed")
        Assert.True(First.WaitForExit(20000))
        Assert.Contains("CntChk", Registry())

        Dim Second = Start("Game.exe", "3")
        Assert.True(Second.WaitForExit(20000), "the notice showed again")
    End Sub

    <Fact>
    Public Sub NoNoticeElsewhereButCntChkIsSavedAndTheChoiceCleared()
        Dim Game = Start("Game.exe", "3")
        Assert.True(Game.WaitForExit(20000), "a notice showed")
        Assert.Contains("CntChk", Registry())
        Assert.DoesNotContain("name=""Sound""", Registry())
    End Sub

End Class
