' Stand-in for the Windows clipboard: pictures go on the X clipboard as image/png via xclip.
Public Class Clipboard
    ' An -i call's output is never read: its child keeps it open.
    Private Shared Function Xclip(args As String) As Process
        Return Process.Start(New ProcessStartInfo("xclip", "-selection clipboard " & args) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
    End Function

    Public Shared Function ContainsImage() As Boolean
        Return Xclip("-o -t TARGETS").StandardOutput.ReadToEnd.Contains("image/png")
    End Function

    Public Shared Function GetImage() As Image
        Return Image.FromStream(Xclip("-o -t image/png").StandardOutput.BaseStream)
    End Function

    Public Shared Sub Clear()
        SetImage(Nothing)
    End Sub

    Public Shared Sub SetImage(img As Image)
        Dim p As Process = Xclip(If(img Is Nothing, "-i", "-i -t image/png"))
        img?.Save(p.StandardInput.BaseStream, Imaging.ImageFormat.Png)
        p.StandardInput.Close()
        p.WaitForExit()
    End Sub
End Class
