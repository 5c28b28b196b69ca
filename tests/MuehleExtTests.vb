' Main ends with End, which ends its process, so each test starts the built program under mono
' as a child process, with a fresh HOME so that Mono's registry starts empty. The game's stand-in
' (stubs/Game) chooses a sound as the game does and starts MuehleExt.exe.
Public Class MuehleExtTests
    Implements IDisposable

    Private ReadOnly Home As String = Directory.CreateTempSubdirectory("muehle").FullName
    Private ReadOnly Played As String = Path.Combine(Home, "played.raw")
    Private ReadOnly Started As New List(Of Process)
    Private Lang As String = "de_DE.UTF-8"
    Private Bin As String = CStr(AppContext.GetData("ExtDir"))

    ' ALSA's default PCM writes what is played to a file, so that it can be read back.
    Public Sub New()
        File.WriteAllText(Path.Combine(Home, ".asoundrc"), $"pcm.!default {{ type file slave.pcm null file ""{Played}"" format raw }}")
    End Sub

    Private Function Start(ByVal Exe As String, ParamArray Args() As String) As Process
        Dim Info As New ProcessStartInfo("mono")
        Info.ArgumentList.Add(Path.Combine(Bin, Exe))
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
    Public Sub NoNoticeElsewhereButCntChkIsSaved()
        Dim Game = Start("Game.exe", "3")
        Assert.True(Game.WaitForExit(20000), "a notice showed")
        Assert.Contains("CntChk", Registry())
    End Sub

    <Fact>
    Public Sub PlaysTheChosenSoundAndUsesUpTheChoice()
        ' A copy of the build output whose sounds tell the numbers apart: each sample of NNN_audio is N.
        Dim Copy = Path.Combine(Home, "bin")
        For Each Name In Directory.GetFiles(Bin, "*", SearchOption.AllDirectories)
            Dim Target = Path.Combine(Copy, Path.GetRelativePath(Bin, Name))
            Directory.CreateDirectory(Path.GetDirectoryName(Target))
            File.Copy(Name, Target)
        Next
        Bin = Copy
        Dim Wav() As Byte = Nothing
        For N = 1 To 16
            Dim Sound = Path.Combine(Bin, "Media", $"{N:000}_audio")
            Wav = File.ReadAllBytes(Sound)
            Array.Fill(Wav, CByte(N), 44, Wav.Length - 44)
            File.WriteAllBytes(Sound, Wav)
        Next

        Dim Game = Start("Game.exe", "12")
        Assert.True(Game.WaitForExit(20000))
        Assert.Equal(Enumerable.Repeat(CByte(12), Wav.Length - 44), File.ReadAllBytes(Played))

        File.Delete(Played)
        Dim Ext = Start("MuehleExt.exe")
        Assert.True(Ext.WaitForExit(20000))
        Assert.False(File.Exists(Played), "the choice was not cleared")
    End Sub

    <Fact>
    Public Sub NumberOutsideOneToSixteenIsClearedAndPlaysNothing()
        Dim Game = Start("Game.exe", "17")
        Assert.True(Game.WaitForExit(20000))
        Assert.Equal(0, Game.ExitCode)
        Assert.False(File.Exists(Played))
        Assert.DoesNotContain("name=""Sound""", Registry())
    End Sub

End Class
