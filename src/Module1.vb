' Streams every matching chapter file beside the executable into one UTF-8 file, each under its
' name and closed by a dash; any exception stops the run and shows its message.
Imports System.IO
Imports System.Text
Module Module1

    Sub Main()
        Dim strdir As String = Reflection.Assembly.GetExecutingAssembly().Location
        ' Cutting after the last directory separator keeps the folder path with its trailing separator.
        If InStr(strdir, Path.DirectorySeparatorChar) > 0 Then
            strdir = Left(strdir, InStrRev(strdir, Path.DirectorySeparatorChar))
        End If
        If Directory.Exists(strdir) Then
            Try
                Dim lst As String() = Directory.GetFiles(strdir, "Quran_Sureh*.txt")
                Array.Sort(lst)
                ' This is a relative path, so it resolves against the current working directory,
                ' not the scanned folder.
                Dim f3 As String = "Nahj" & ".txt"
                ' OpenOrCreate does not truncate, so without this delete a longer old file would
                ' leave stale trailing text.
                If File.Exists(f3) Then File.Delete(f3)
                Using s3 As New StreamWriter(File.Open(f3, FileMode.OpenOrCreate), Encoding.UTF8)
                    For Each f1 In lst
                        s3.WriteLine(Path.GetFileName(f1))
                        Dim str As String = File.ReadAllText(f1)
                        str = Replace(RegularExpressions.Regex.Replace(str, vbCrLf & "|" & vbLf & vbCr, vbCrLf), vbTab, " ")
                        s3.Write(str & "-" & vbCrLf)
                    Next
                End Using
                MsgBox("Finished " & lst.Length & " Files!")
            Catch ex As Exception
                MsgBox("Error: " & ex.Message)
            End Try
        Else
            MsgBox("Folder Not Found!")
        End If
    End Sub

End Module
