' Writes timestamped lines to a text log file, creating its folder when needed. The constructor
' opens one StreamWriter, appending by default and using Shift_JIS when no encoding is given. That
' writer serves every Write until Dispose releases it. Opening and each write are tried up to 50
' times, 100 ms apart, and an exception is thrown only after all tries fail.
Imports System.IO
Namespace BelvoRo.VB

Public Class LogOutClass
    Implements IDisposable

    Private mWriterHandle As StreamWriter
    Private mFileName As String

    ''' <summary>
    ''' ログ出力クラスを新規に作成します。
    ''' </summary>
    ''' <param name="vFileName">ログ記録するファイル名</param>
    ''' <param name="vAppend">true=追記モード</param>
    ''' <param name="vEncoding">書き込むファイルの文字コード（未指定時はShift_JIS）</param>
    Public Sub New(ByVal vFileName As String, Optional ByVal vAppend As Boolean = True, Optional ByVal vEncoding As System.Text.Encoding = Nothing)
        Dim loopcheck As Integer

        If vEncoding Is Nothing Then
            vEncoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        End If

        With My.Computer.FileSystem
            ' A bare file name gives an empty directory, so no folder is created and the name is
            ' opened relative to the current folder.
            If Path.GetDirectoryName(vFileName) <> "" AndAlso .DirectoryExists(Path.GetDirectoryName(vFileName)) = False Then
                Call .CreateDirectory(Path.GetDirectoryName(vFileName))
            End If
        End With

        mFileName = vFileName
        'ランダムアクセスファイル制御でロックされるようならsleepする(最大5秒間)
        For loopcheck = 1 To 50
            Try
                mWriterHandle = New System.IO.StreamWriter(vFileName, vAppend, vEncoding)
                Exit For
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' loopcheck is above 50 only when the loop ran out without reaching Exit For.
        If loopcheck > 50 Then
            Throw New Exception("ファイルのオープンに失敗しました。File=" & mFileName)
        End If

    End Sub

    ''' <summary>
    ''' 渡された文字列を改行コード込みで書き込む
    ''' </summary>
    ''' <param name="vString">文字列</param>
    Public Sub Write(ByVal vString As String)
        Dim loopcheck As Integer

        'ランダムアクセスファイル制御でロックされるようならsleepする(最大5秒間)
        For loopcheck = 1 To 50
            Try
                ' Each line is the time to hundredths of a second, a tab, then the text.
                mWriterHandle.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss ff") & vbTab & vString)
                Exit For
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
        If loopcheck > 50 Then
            Throw New Exception("ファイルの書き込みに失敗しました。File=" & mFileName)
        End If

    End Sub

    ''' <summary>
    ''' ログ出力クラスを閉じます。
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not (mWriterHandle Is Nothing) Then
            Call mWriterHandle.Dispose()
        End If
    End Sub
End Class
End Namespace
