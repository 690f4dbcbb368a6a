''' <summary>
''' An SMTP server on 127.0.0.1 for one session: it checks AUTH LOGIN or CRAM-MD5 against the
''' user and password it is given, and keeps the message that DATA sends.
''' </summary>
Public Class SmtpListener
    ''' <summary>
    ''' Port 0 lets the OS choose a free port, which Port reads from LocalEndpoint once the listener
    ''' has started.
    ''' </summary>
    Private mListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    Private mUser As String
    Private mPassword As String
    Private mTask As Task

    Public Property Message As String = ""
    Public Property Commands As New List(Of String)

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(mListener.LocalEndpoint, Net.IPEndPoint).Port
        End Get
    End Property

    Public Sub New(ByVal vUser As String, ByVal vPassword As String)
        mUser = vUser
        mPassword = vPassword
        mListener.Start()
        ' The listener starts in the constructor, so Port is valid and a client can connect before
        ' the background Serve reaches AcceptTcpClient.
        mTask = Task.Run(AddressOf Serve)
    End Sub

    ''' <summary>
    ''' Serves exactly one client connection and then stops the listener. Commands and Message are
    ''' filled on this background task, so tests should read them only after Wait.
    ''' </summary>
    Private Sub Serve()
        Using vClient As Net.Sockets.TcpClient = mListener.AcceptTcpClient, vStream As Net.Sockets.NetworkStream = vClient.GetStream
            Dim vReader As New IO.StreamReader(vStream, Text.Encoding.ASCII)
            Dim vWriter As New IO.StreamWriter(vStream, Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim B64 As Func(Of String, String) = Function(s) Text.Encoding.ASCII.GetString(Convert.FromBase64String(s))
            vWriter.WriteLine("220 localhost")
            Do
                Dim vLine As String = vReader.ReadLine
                If vLine Is Nothing Then Exit Do
                Commands.Add(vLine)
                ' Commands are dispatched on their first word, upper-cased. Any unknown command,
                ' such as MAIL or RCPT, just gets "250 ok".
                Select Case vLine.Split(" "c)(0).ToUpper
                    Case "HELO"
                        vWriter.WriteLine("250 localhost")
                    Case "EHLO"
                        vWriter.WriteLine("250-localhost" & vbCrLf & "250 AUTH LOGIN CRAM-MD5")
                    Case "AUTH"
                        Dim vOk As Boolean
                        ' For LOGIN, the username and the password each arrive as one Base64 line
                        ' after their own 334 prompt.
                        If vLine.ToUpper.EndsWith("LOGIN") Then
                            vWriter.WriteLine("334 VXNlcm5hbWU6")
                            Dim vUser As String = B64(vReader.ReadLine)
                            vWriter.WriteLine("334 UGFzc3dvcmQ6")
                            vOk = vUser = mUser AndAlso B64(vReader.ReadLine) = mPassword
                        Else
                            ' For CRAM-MD5, the fixed challenge is sent Base64-encoded. The
                            ' client's reply must decode to the user, a space and the lowercase
                            ' hex HMAC-MD5 of the challenge keyed with the password, which is
                            ' computed here for comparison.
                            Dim vChallenge As String = "<1.2@localhost>"
                            vWriter.WriteLine("334 " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(vChallenge)))
                            Dim vDigest As String = BitConverter.ToString(New Security.Cryptography.HMACMD5(Text.Encoding.ASCII.GetBytes(mPassword)).ComputeHash(Text.Encoding.ASCII.GetBytes(vChallenge))).Replace("-", "").ToLower
                            vOk = B64(vReader.ReadLine) = mUser & " " & vDigest
                        End If
                        vWriter.WriteLine(If(vOk, "235 ok", "535 failed"))
                    Case "DATA"
                        vWriter.WriteLine("354 go on")
                        Dim vData As New IO.MemoryStream
                        ' Raw bytes are collected until the CRLF "." CRLF terminator, then decoded
                        ' as ISO-2022-JP so the Japanese body can be searched.
                        Do Until Text.Encoding.ASCII.GetString(vData.ToArray).EndsWith(vbCrLf & "." & vbCrLf)
                            vData.WriteByte(CByte(vStream.ReadByte))
                        Loop
                        Message = Text.Encoding.GetEncoding("iso-2022-jp").GetString(vData.ToArray)
                        vWriter.WriteLine("250 queued")
                    Case "QUIT"
                        vWriter.WriteLine("221 bye")
                        Exit Do
                    Case Else
                        vWriter.WriteLine("250 ok")
                End Select
            Loop
        End Using
        mListener.Stop()
    End Sub

    ''' <summary>
    ''' Waits for the session to end (10 seconds at most).
    ''' </summary>
    Public Sub Wait()
        ' Returns after 10 seconds even if the session has not ended, so a client that never sends
        ' QUIT cannot hang the test.
        mTask.Wait(10000)
    End Sub
End Class
