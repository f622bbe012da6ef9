' One class: its tests run one at a time on one clipboard.
Public Class DirectCopyTests
    ''' <summary>
    ''' Each test instance gets its own new, empty temp folder, so file counts from one test never
    ''' see another test's files.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Private Function Start(file As String, args As String) As Process
        Return Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ''' <summary>
    ''' ReadToEnd blocks until the child closes its output, which usually means until it exits.
    ''' </summary>
    Private Function Output(file As String, args As String) As String
        Return Start(file, args).StandardOutput.ReadToEnd
    End Function

    ' Runs DirectCopy.exe, answers the titled dialog by Enter; true if answered and it exited 0.
    Private Function Run(args As String, Optional title As String = Nothing) As Boolean
        Dim p As Process = Start("mono", "DirectCopy.exe " & args)
        ' Polls up to 40 times at 500 ms each (about 20 seconds) for the dialog; with no title,
        ' the loop exits at once.
        For i = 1 To 40
            If title Is Nothing Then Exit For
            Threading.Thread.Sleep(500)
            For Each id In Output("xdotool", "search --onlyvisible --name .").Split(CChar(vbLf))
                ' A window whose trimmed name matches gets Enter, and title is cleared so the next
                ' outer pass stops polling.
                If Output("xdotool", "getwindowname " & id).Trim = title Then Output("xdotool", "windowfocus " & id & " key Return") : title = Nothing
            Next
        Next
        ' Short-circuits: the result is false if the dialog never appeared, the program ran past
        ' 15 seconds, or it exited non-zero.
        Return title Is Nothing AndAlso p.WaitForExit(15000) AndAlso p.ExitCode = 0
    End Function

    <Fact>
    Public Sub ShowsVersion()
        Assert.True(Run("", "バージョン情報"))
    End Sub

    <Fact>
    Public Sub CopiesFilePictureToClipboard()
        Dim pic As String = Path.Combine(dir, "pic.png")
        ' Call lets Save run on a New expression used as a statement.
        Call New Bitmap(7, 5).Save(pic)
        Assert.True(Run(pic, "DirectCopy"))
        Assert.Equal(New Size(7, 5), Clipboard.GetImage.Size)
    End Sub

    <Fact>
    Public Sub SavesClipboardPictureUnderFirstFreeName()
        Clipboard.SetImage(New Bitmap(7, 5))
        ' The second PNG save must not overwrite the first file.
        For Each opt In {"/png", "/PNG", "/BMP"}
            Assert.True(Run(opt & " " & dir))
        Next
        Assert.Equal(3, Directory.GetFiles(dir).Length)
        ' The second PNG gets " (1)", while the BMP keeps the plain name because its extension
        ' differs.
        For Each name In {"CopiedImage.png", "CopiedImage (1).png", "CopiedImage.bmp"}
            Dim saved As Image = Image.FromFile(Path.Combine(dir, name))
            Assert.Equal(New Size(7, 5), saved.Size)
            Assert.Equal(If(name.EndsWith("bmp"), Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png), saved.RawFormat)
        Next
    End Sub

    ' No picture on the clipboard, a missing folder, or a missing or broken file: nothing changes.
    <Fact>
    Public Sub DoesNothingWithoutPictureFolderOrFile()
        Clipboard.Clear()
        Assert.True(Run("/PNG " & dir))
        Clipboard.SetImage(New Bitmap(7, 5))
        Assert.True(Run("/PNG " & Path.Combine(dir, "none")))
        Assert.True(Run(Path.Combine(dir, "none.png")))
        ' Passes the program's own executable as a file that is not a picture.
        Assert.True(Run("DirectCopy.exe"))
        Assert.Empty(Directory.GetFileSystemEntries(dir))
        ' The picture set before the failed runs is still on the clipboard.
        Assert.True(Clipboard.ContainsImage)
    End Sub
End Class
