' Main picks one of three actions from the arguments: with none it shows a version box; with
' exactly two, where the first is a known format option, it saves the clipboard image into the
' given directory; otherwise it treats the first argument as an image file and puts that image on
' the clipboard.
Imports System.IO

Module ModMain
    ''' <summary>
    ''' Option names are matched against the upper-cased argument, so "/png" also matches.
    ''' </summary>
    Private opts As List(Of String) = New List(Of String) From {
        "/BMP", "/PNG"
    }

    '********************************************
    ' メイン処理
    '
    '　引数１：イメージファイルパス or オプション
    '　引数２：保存先ディレクトリパス
    '********************************************
    <STAThread>
    Public Sub Main(ByVal CmdArgs() As String)
        If CmdArgs.Length = 0 Then
            Call ShowVersion()
            Return
        End If

        If CmdArgs.Length = 2 And opts.Contains(CmdArgs(0).ToUpper) Then
            ' If the clipboard holds no image or the directory is missing, the program exits
            ' without any message.
            If Clipboard.ContainsImage AndAlso Directory.Exists(CmdArgs(1)) Then
                PasteImage(CmdArgs(0), CmdArgs(1))
            End If
        Else
            If File.Exists(CmdArgs(0)) Then
                CopyFileImage(CmdArgs(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' バーション情報表示
    ''' </summary>
    Private Sub ShowVersion()
        Dim ver As String = "1.0.0"
        MsgBox("DirectCopy ver." & ver & vbCrLf & "(C)Taro Yamada, 2019~", MsgBoxStyle.Information, "バージョン情報")
    End Sub

    ''' <summary>
    ''' クリップボードの絵を保存
    ''' </summary>
    ''' <param name="opt">イメージファイル形式指定オプション</param>
    ''' <param name="dirPath">保存するディレクトリパス</param>
    Private Sub PasteImage(ByVal opt As String, ByVal dirPath As String)
        Dim ext As String = If(opt.ToUpper.Equals("/BMP"), ".bmp", ".png")
        Dim fName As String = "CopiedImage" & ext
        Dim idx As Integer = 0
        ' Example: if CopiedImage.png and CopiedImage (1).png both exist, the image is saved as
        ' CopiedImage (2).png.
        While (File.Exists(Path.Combine(dirPath, fName)))
            idx += 1
            fName = "CopiedImage (" & idx.ToString() & ")" & ext
        End While
        Clipboard.GetImage.Save(Path.Combine(dirPath, fName), If(ext = ".bmp", Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png))
    End Sub

    ''' <summary>
    ''' ファイルの絵をクリップボードに
    ''' </summary>
    ''' <param name="imgPath">イメージファイルパス</param>
    Private Sub CopyFileImage(ByVal imgPath As String)
        ' Image.FromFile throws OutOfMemoryException for files that are not a readable image
        ' format; that case ends silently with no message.
        Try
            Dim cpImg As Image = Image.FromFile(imgPath)
            Clipboard.Clear()
            Clipboard.SetImage(cpImg)
            cpImg.Dispose()

            MsgBox("ファイル " & imgPath & " のイメージをクリップボードにコピーしました。", MsgBoxStyle.Information, "DirectCopy")
        Catch ex As OutOfMemoryException
        End Try
    End Sub

End Module
