' Runs the built NahjJoin.exe with Mono beside two chapter files, from another working folder,
' and presses its message box's button with xdotool.
Public Class NahjJoinTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random temp folder, since xUnit builds a new class instance per test
    ''' and disposes it afterwards.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The process runs from this folder, apart from the app folder, so the tests can check where
    ''' Nahj.txt lands.
    ''' </summary>
    Private ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Root, "work")).FullName

    Private Function Run() As Integer
        Dim app As String = Directory.CreateDirectory(Path.Combine(Root, "app")).FullName
        File.Copy(Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/NahjJoin.exe"), Path.Combine(app, "NahjJoin.exe"))
        File.WriteAllText(Path.Combine(app, "Quran_Sureh2.txt"), "t" & vbCrLf & vbCrLf & "wo")
        ' Tab, lone LF and lone CR: the expected text shows "بسم\tالله\n\rone" becoming "بسم
        ' الله", CRLF, "one-".
        File.WriteAllText(Path.Combine(app, "Quran_Sureh1.txt"), "بسم" & vbTab & "الله" & vbLf & vbCr & "one")
        Using p As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(app, "NahjJoin.exe")) With {.WorkingDirectory = Work})
            ' Up to 60 waits of 500 ms, about 30 seconds, pressing Return after each wait to close
            ' the message box.
            For i = 1 To 60
                If p.WaitForExit(500) Then Return p.ExitCode
                Process.Start("xdotool", "key Return").WaitForExit()
            Next
            p.Kill()
            Throw New TimeoutException("NahjJoin.exe did not end")
        End Using
    End Function

    <Fact>
    Sub JoinsChaptersInOrderIntoNahjTxt()
        Assert.Equal(0, Run())
        ' Each chapter appears as its file name, then its text ending in "-" and CRLF.
        Assert.Equal("Quran_Sureh1.txt" & Environment.NewLine & "بسم الله" & vbCrLf & "one-" & vbCrLf &
                     "Quran_Sureh2.txt" & Environment.NewLine & "t" & vbCrLf & vbCrLf & "wo-" & vbCrLf, File.ReadAllText(Path.Combine(Work, "Nahj.txt")))
    End Sub

    <Fact>
    Sub ShowsErrorAndWritesNothingWhenNahjTxtIsAFolder()
        ' A folder named Nahj.txt makes writing the file fail.
        Directory.CreateDirectory(Path.Combine(Work, "Nahj.txt"))
        Assert.Equal(0, Run())
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(Work, "Nahj.txt")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes both the app and work folders.
        Directory.Delete(Root, True)
    End Sub
End Class
