' Plays one sound chosen by a number stored under the "Temporary" settings, then ends the process.
' Whoever stores the Sound value triggers exactly one playback, because the value is deleted after
' it is read. The first run that reaches the setting check also shows a one-time regional note.
Imports System.Globalization

Module Module1

    Sub Main()

        ' Any error is skipped, so a missing file or a value outside 1–16 still reaches End.
        On Error Resume Next
        Dim Datei As String

        ' A missing Sound value defaults to 0, which exits before the one-time note.
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 0 Then GoTo Fin
        If GetSetting("Muehle gen5", "Settings", "CntChk", 0) = 0 Then
            ' The flag is saved before the culture test, so the note appears at most once per
            ' user.
            SaveSetting("Muehle gen5", "Settings", "CntChk", 1)
            Dim Msg As Integer = 0
            ' For example, "en-US" gives "-us". Both the formatting culture and the UI culture are
            ' checked.
            If LCase(Right(CultureInfo.CurrentCulture.ToString, 3)) = "-us" Then Msg = 1
            If LCase(Right(CultureInfo.CurrentCulture.ToString, 3)) = "-ca" Then Msg = 1
            If LCase(Right(CultureInfo.CurrentUICulture.ToString, 3)) = "-us" Then Msg = 1
            If LCase(Right(CultureInfo.CurrentUICulture.ToString, 3)) = "-ca" Then Msg = 1
            If Msg = 1 Then MsgBox("This application is not available in the USA and Canada.", MsgBoxStyle.Critical, "Note")
        End If

        ' The value n maps to a zero-padded name, so 7 becomes "007_audio".
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 1 Then Datei = "001_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 2 Then Datei = "002_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 3 Then Datei = "003_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 4 Then Datei = "004_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 5 Then Datei = "005_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 6 Then Datei = "006_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 7 Then Datei = "007_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 8 Then Datei = "008_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 9 Then Datei = "009_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 10 Then Datei = "010_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 11 Then Datei = "011_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 12 Then Datei = "012_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 13 Then Datei = "013_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 14 Then Datei = "014_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 15 Then Datei = "015_audio"
        If GetSetting("Muehle gen5", "Temporary", "Sound", 0) = 16 Then Datei = "016_audio"
        DeleteSetting("Muehle gen5", "Temporary", "Sound")

        ' WaitToComplete blocks until playback ends, so End cannot cut it off.
        My.Computer.Audio.Play(My.Application.Info.DirectoryPath & "\Media\" & Datei, AudioPlayMode.WaitToComplete)
Fin:
        End

    End Sub


End Module
