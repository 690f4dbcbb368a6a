' Sends one mail message by speaking SMTP directly over a TCP connection. Send opens the socket
' and runs the dialogue in a fixed order: server greeting, HELO or EHLO, optional authentication,
' MAIL FROM, one RCPT TO per recipient, then DATA with headers and body built as text, and finally
' QUIT. Each command goes through SendAndReciveData, which writes it, gathers a complete reply
' with ReceiveData into mRecMsg and throws when the reply code differs from the expected one. The
' message is held in mMailMessage while Send runs, and its CharSet picks the encoding for all
' bytes written, for Base64 values and for MIME header words.
Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

Namespace BelvoRo.VB
''' <summary>
''' SMTPアクセスを行うクラス
''' </summary>
''' <remarks></remarks>
Public Class SmtpClass
    'SMTP認証の種類
    Public Enum SmtpAuthMethod
        ''' <summary>
        ''' None makes Send greet with HELO and skip authentication; every other value makes it
        ''' greet with EHLO and requires both a user name and a password.
        ''' </summary>
        None = 0
        Plain = 1
        Login = 2
        CramMd5 = 3
    End Enum
    '------------------------------------------------------------------------------------
    Private mSmtpServer As String = ""          'SMTPサーバのホスト名またはIPアドレス
    Private mUserName As String = ""            'SMTP認証用のユーザ名
    Private mPassword As String = ""            'SMTP認証用のパスワード
    Private mPort As Integer = 25               'SMTPサーバのポート
    Private mClientHostName As String = "UnknownHost"      'クライアントホスト名
    Private mAuthMethod As SmtpAuthMethod = SmtpAuthMethod.None        'SMTP認証の種類
    Private mStream As NetworkStream
    ''' <summary>
    ''' Holds the latest complete server reply; every check after a command looks only at its
    ''' leading code.
    ''' </summary>
    Private mRecMsg As String               '受信データ
    ''' <summary>
    ''' Multipart boundary, set once when the instance is created from the current short time, so
    ''' every message sent by one instance uses the same boundary.
    ''' </summary>
    Private boundary As String = "*-------- TS_SmtpClass_" & System.DateTime.Now.ToShortTimeString
    Private mSoc As TcpClient
    '------------------------------------------------------------------------------------
#Region "プロパティー"
    ''' <summary>
    ''' SMTPサーバのホスト名またはIPアドレスを取得・設定する
    ''' </summary>
    Public Property SmtpServer() As String
        Get
            Return mSmtpServer
        End Get
        Set(ByVal value As String)
            mSmtpServer = value
        End Set
    End Property
    ''' <summary>
    ''' SMTP認証用のユーザ名を取得・設定します
    ''' </summary>
    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal value As String)
            mUserName = value
        End Set
    End Property
    ''' <summary>
    ''' SMTP認証用のパスワードを取得・設定します
    ''' </summary>
    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal value As String)
            mPassword = value
        End Set
    End Property
    ''' <summary>
    ''' SMTPサーバのポートリスナーポートを取得・設定します
    ''' </summary>
    ''' <value>値が指定されない場合、初期値"25"が設定されます</value>
    Public Property Port() As Integer
        Get
            Return mPort
        End Get
        Set(ByVal value As Integer)
            mPort = value
        End Set
    End Property
    ''' <summary>
    ''' クライアントホスト名を取得・設定します。
    ''' </summary>
    ''' <value>値が指定されない場合、初期値"UnknownHost"が設定されます</value>
    Public Property ClientHostName() As String
        Get
            Return mClientHostName
        End Get
        Set(ByVal value As String)
            mClientHostName = value
        End Set
    End Property
    Public Property AuthMethod() As SmtpAuthMethod
        Get
            Return mAuthMethod
        End Get
        Set(ByVal value As SmtpAuthMethod)
            mAuthMethod = value
        End Set
    End Property
#End Region

#Region "メール送のための関数"
    ''' <summary>
    ''' Set at the start of Send and cleared when Send returns normally; every helper below reads
    ''' its CharSet or content, so they can only run inside Send.
    ''' </summary>
    Private mMailMessage As SmtpMailMessageClass
    ''' <summary>
    ''' メールを送信します
    ''' </summary>
    Public Sub Send(ByVal mail As SmtpMailMessageClass)
        mMailMessage = mail

        mSoc = New TcpClient                       ' TcpClient オブジェクトを作成
        mSoc.Connect(mSmtpServer, mPort)         ' SMTP サーバーに接続
        ' The nested Try blocks close the stream and then the socket even when a protocol step
        ' throws, and the exception still reaches the caller.
        Try
            ' データ送受信のためのストリームを取得
            mStream = mSoc.GetStream()
            Try
                ReceiveConnectRet()                                         'コネクションの結果受信
                If mAuthMethod = SmtpAuthMethod.None Then
                    'HELO送信
                    SendAndReciveData("HELO " & mClientHostName, "250")
                Else
                    'EHLO送信
                    SendAndReciveData("EHLO " & mClientHostName, "250")
                    'オーステンティケーション
                    AuthenticateInputCheck()
                    If Me.AuthMethod <> SmtpAuthMethod.None Then
                        Authenticate()
                    End If
                End If
                SendFrom()      'FROM送信
                SendTo()        'TO,CC,BCC送信
                SendData()      'DATA送信
            Finally
                ' ストリームを閉じる
                mStream.Close()
            End Try
        Finally
            mSoc.Close()
        End Try
        mMailMessage = Nothing
    End Sub
    ''' <summary>
    ''' 応答を取得します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReceiveData()
        ' バイト型配列の作成
        Dim encode As System.Text.Encoding = Encoding.GetEncoding(mMailMessage.CharSet)
        ' A VB array bound is the upper index, so this buffer holds 1025 bytes.
        Dim bytes(1024) As Byte
        Dim resSize As Integer = 0
        Dim resStr As String = ""

        ' Chunks are appended to a memory stream and the whole buffer is decoded on each pass, so
        ' a multi-byte character split across two reads decodes correctly once both parts arrive.
        Dim ms As New System.IO.MemoryStream()
        Do
            ' サーバーからデータ受信
            resSize = mStream.Read(bytes, 0, bytes.Length)

            ' A zero-byte read means the server closed the connection; the loop ends with whatever
            ' text has arrived.
            If resSize = 0 Then
                Exit Do
            End If

            ms.Write(bytes, 0, resSize)
            resStr = encode.GetString(ms.ToArray)
            'ラインの終わりが"\r\n"ならチェック
        Loop While Not resStr.EndsWith(vbCrLf) OrElse System.Text.RegularExpressions.Regex.IsMatch(resStr, "(?:^|\n)\d+-[^\r\n]*\r\n$")
        ms.Close()
        mRecMsg = resStr
    End Sub
    ''' <summary>
    ''' SMTPサーバに文字列を送信します
    ''' </summary>
    ''' <param name="vSendString">送信する文字列</param>
    ''' <remarks></remarks>
    Private Sub SendData(ByVal vSendString As String)
        Dim encode As System.Text.Encoding = Encoding.GetEncoding(mMailMessage.CharSet)
        ' リクエスト データを送信するためのバッファに変換
        Dim bytes As Byte() = encode.GetBytes(vSendString)
        ' リクエストを送信します
        mStream.Write(bytes, 0, bytes.Length)
    End Sub
    ''' <summary>
    ''' SMTPサーバにデータの送信後受信を行ないます。
    ''' </summary>
    ''' <param name="vSendString">送信する文字列</param>
    ''' <param name="vCode">期待する戻りコード</param>
    ''' <remarks>期待する戻りコードでない場合例外を発生します</remarks>
    Private Sub SendAndReciveData(ByVal vSendString As String, ByVal vCode As String)
        ' Every command line is terminated with CRLF here, so callers pass the text without it.
        SendData(vSendString & vbCrLf)
        '応答を受信する
        ReceiveData()

        ' Only the prefix is compared, so for a multi-line reply the code on its first line
        ' decides.
        If mRecMsg.StartsWith(vCode) = False Then
            Throw New System.ApplicationException("メール送信処理でエラーが発生しました。" & vbCrLf & "サーバからの応答メッセージ : " & mRecMsg)
        End If
    End Sub
    ''' <summary>
    ''' 文字エンコーディング後にBase64に変換した文字列を返します
    ''' </summary>
    ''' <param name="vStr">文字列</param>
    ''' <returns>成果物の文字列</returns>
    ''' <remarks></remarks>
    Private Function GetBase64String(ByVal vStr As String) As String
        ' The text is first turned into bytes in the message charset, so the same string gives
        ' different Base64 for different charsets.
        Dim encode As System.Text.Encoding = Encoding.GetEncoding(mMailMessage.CharSet)
        Return Convert.ToBase64String(encode.GetBytes(vStr))
    End Function
    ''' <summary>
    ''' 必要ならMimeにエンコードし返します
    ''' </summary>
    ''' <param name="vStr">文字列</param>
    ''' <returns>文字列</returns>
    ''' <remarks></remarks>
    Private Function EncodeMime(ByVal vStr As String) As String
        Dim encode As System.Text.Encoding = Encoding.GetEncoding(mMailMessage.CharSet)
        ' Base64 turns every 3 bytes into 4 characters, so the test below compares the estimated
        ' length of a single encoded word, including its "=?charset?B?...?=" wrapper, against 75
        ' characters.
        Dim VBase64Length As Integer = encode.GetBytes(vStr).Length
        Dim headerLength As Integer = ("=?" & mMailMessage.CharSet & "?B" & "??=").Length
        If headerLength + CommonLibClass.RoundUp(VBase64Length / 3) * 4 > 75 Then
            Dim splitClass As New SplitClass
            'ヘッダ分を減らした長さでBase64をかけるベースの文字数です
            Dim base64BaseLen As Integer = (75 - headerLength) \ 6
            Dim tData As DataClass = splitClass.SplitSjisC(vStr, base64BaseLen)
            Dim tKey As String
            ' Each piece's encoded word is added under that piece's key, and GetAllDataValue joins
            ' them with CRLF and a tab, so the header continues on folded lines that begin with
            ' whitespace.
            For Each tKey In tData.Key
                tData.AddData("=?" & mMailMessage.CharSet & "?B?" & GetBase64String(tData.DataValue(tKey)) & "?=", tKey)
            Next
            Return tData.GetAllDataValue(vbCrLf & vbTab)
        Else
            Return "=?" & mMailMessage.CharSet & "?B?" & GetBase64String(vStr) & "?="
        End If
    End Function
#End Region

#Region "プロトコルネゴシエーション「コネクション」"
    ''' <summary>
    ''' コネクションの応答待ち
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReceiveConnectRet()
        '応答を受信する
        ReceiveData()

        ' A new connection must first receive the 220 greeting before any command is sent.
        If mRecMsg.StartsWith("220") = False Then
            Throw New System.ApplicationException("接続に失敗しました。")
        End If
    End Sub
#End Region
#Region "プロトコルネゴシエーション「FROM・TO・DATA」"
    Private Sub SendFrom()
        ' Only the address, in angle brackets, as SendToSub1 takes it from each recipient.
        SendAndReciveData("MAIL FROM:<" & Regex.Match(mMailMessage.From, "[^<\s]+@[^>\s]+").Value & ">", "250")
    End Sub
    Private Sub SendTo()
        ' BCC addresses receive a RCPT TO like the others, but SendData writes only To and CC
        ' headers, so they never appear in the message text.
        SendToSub1(mMailMessage.To)
        SendToSub1(mMailMessage.CC)
        SendToSub1(mMailMessage.BCC)
    End Sub
    Private Sub SendToSub1(ByVal vData As DataClass)
        Dim mailAddress As String = ""
        Dim tKey As String
        For Each tKey In vData.Key
            mailAddress = ""
            Dim mc As Match = Regex.Match(vData.DataValue(tKey), ".*?(?'mail'[^<\s]+@[^>\s]+).*?")
            If mc.Success Then
                With mc.Groups
                    If .Count >= 2 Then
                        mailAddress = "<" & .Item(1).Value & ">"
                    End If
                End With
            End If
            ' Entries with no such address are skipped without sending anything.
            If mailAddress.Length > 0 Then
                SendAndReciveData("RCPT TO:" & mailAddress, "250")
            End If
        Next
    End Sub
    Private Sub SendData()
        Dim sendString As String = ""

        '本文等の送信準備
        SendAndReciveData("DATA", "354")
        '送信する文字列の作成
        sendString &= "From" & ": " & MailAddresNameToMime(mMailMessage.From) & vbCrLf
        ' The To header is written even when the To collection is empty.
        sendString &= "To" & ": " & CreateMailHeaderOfMailAddres(mMailMessage.To) & vbCrLf
        If mMailMessage.CC.Count > 0 Then
            sendString &= "CC" & ": " & CreateMailHeaderOfMailAddres(mMailMessage.CC) & vbCrLf
        End If
        ' The subject always goes through EncodeMime, so even plain ASCII is sent as an encoded
        ' word.
        sendString &= "Subject" & ": " & EncodeMime(mMailMessage.Subject) & vbCrLf
        sendString &= "MIME-Version:" & " 1.0" & vbCrLf
        ' Any attachment switches the body to multipart/mixed; otherwise a single text/plain part
        ' is sent.
        If mMailMessage.Attachments.Count > 0 Then
            sendString = SendDataFile(sendString)
        Else
            sendString = SendDataNormal(sendString)
        End If

        ' The whole message ends with a lone ".", and SendAndReciveData appends the final CRLF,
        ' completing the CRLF . CRLF terminator; the server answers 250 once it accepts the
        ' message.
        SendAndReciveData(sendString, "250")
        ' QUIT is sent only after the message has been accepted; a 221 reply closes the session.
        SendAndReciveData("QUIT", "221")

    End Sub
    Private Function SendDataNormal(ByVal vData As String) As String
        Dim workData As String
        workData = vData
        ' Declared 7bit whatever the charset, so the body bytes are sent as they come from the
        ' charset encoding.
        workData &= "Content-Transfer-Encoding:" & " 7bit" & vbCrLf
        workData &= "Content-Type:" & " text/plain; charset=" & mMailMessage.CharSet & vbCrLf
        ' A line holding just "." would end the DATA phase early, so the dot that starts a line is
        ' doubled; the receiving server strips one dot.
        workData &= vbCrLf & Regex.Replace(mMailMessage.Body, "(?<=(^|\r\n))\.", "..") & vbCrLf
        '最後に、ピリオド一文字とCR、LF（"¥r\n"）で終える必要があります。
        workData &= "."
        Return workData
    End Function
    Private Function SendDataFile(ByVal vData As String) As String
        Dim workData As String
        workData = vData
        ' The boundary is quoted because it contains spaces, a colon and an asterisk.
        workData &= "Content-Type:" & " multipart/mixed; boundary=""" & boundary & """" & vbCrLf
        workData &= "Content-Transfer-Encoding:" & " 7bit" & vbCrLf & vbCrLf
        'boundary
        workData &= "--" & boundary & vbCrLf
        'Type
        workData &= "Content-Type: text/plain; charset=" & mMailMessage.CharSet & vbCrLf
        'Content-Transfer-Encoding:
        workData &= "Content-Transfer-Encoding:" & " 7bit" & vbCrLf
        ' Text
        workData &= vbCrLf & Regex.Replace(mMailMessage.Body, "(?<=(^|\r\n))\.", "..") & vbCrLf & vbCrLf

        Dim tKey As String
        With mMailMessage.Attachments
            For Each tKey In .Key
                '添付ファイルについて
                'boundary
                workData &= "--" & boundary & vbCrLf
                'Type
                workData &= "Content-Type: application/octet-stream;" & vbCrLf
                ' GetName keeps only the file name, so directory parts of the attachment path
                ' never reach the message.
                workData &= " name=""" & EncodeMime(My.Computer.FileSystem.GetName(.DataValue(tKey))) & """" & vbCrLf
                'Content-Disposition: attachment;
                workData &= "Content-Disposition: attachment;" & vbCrLf
                workData &= " filename=""" & EncodeMime(My.Computer.FileSystem.GetName(.DataValue(tKey))) & """" & vbCrLf
                'Content-Transfer-Encoding:
                workData &= "Content-Transfer-Encoding:" & " base64" & vbCrLf & vbCrLf
                ' Reads the file from its full path and appends its Base64 text in 76-character
                ' lines.
                workData &= ConvertBase64StringFromFile(.DataValue(tKey)) & vbCrLf
            Next
        End With
        'boundary閉じ
        workData &= "--" & boundary & "--" & vbCrLf

        '最後に、ピリオド一文字とCR、LF（"¥r\n"）で終える必要があります。
        workData &= "."
        Return workData
    End Function
    Private Function CreateMailHeaderOfMailAddres(ByVal vMailAddress As DataClass) As String
        Dim work As String
        Dim wData As New DataClass

        Dim tKey As String
        For Each tKey In vMailAddress.Key
            wData.AddData(MailAddresNameToMime(vMailAddress.DataValue(tKey)))
        Next
        work = wData.GetAllDataValue(",")
        wData.Clear()
        wData = Nothing
        Return work
    End Function
    Private Function MailAddresNameToMime(ByVal vMailAddress As String) As String
        Dim mc As Match = Regex.Match(vMailAddress, "(.*?)(\s*<.+>).*?")
        If mc.Success Then
            With mc.Groups
                If .Count >= 2 Then
                    If Trim(.Item(1).Value) = "" Then
                        Return vMailAddress
                    End If
                    Return EncodeMime(.Item(1).Value) & .Item(2).Value
                End If
            End With
        Else
            Return "<" & vMailAddress & ">"
        End If
        Return "<" & vMailAddress & ">"
    End Function
    Private Function ConvertBase64StringFromFile(ByVal vFileName As String) As String
        ' SplitClass オブジェクトを作成する。
        Dim sp As New SplitClass

        ' ファイルを開く
        Dim fs As New FileStream(vFileName, FileMode.Open, FileAccess.Read)
        ' ファイルの内容をすべて読み込む
        Dim bytes(CType(fs.Length - 1, Integer)) As Byte
        fs.Read(bytes, 0, CInt(fs.Length))
        ' ファイルを閉じる
        fs.Close()
        ' Splits the Base64 text into 76-character lines, which are joined with CRLF on return.
        sp.SplitC(Convert.ToBase64String(bytes), 76)
        Return sp.Data.GetAllDataValue(vbCrLf)
    End Function
#End Region
#Region "オーステンティケーション"
    ''' <summary>
    ''' Runs before any AUTH command, so a missing user name or password stops Send after EHLO
    ''' without contacting the authentication step.
    ''' </summary>
    Private Sub AuthenticateInputCheck()
        If mUserName.Length = 0 Then
            Throw New System.ApplicationException("メール送信用(SMTP Auth)のユーザ名が指定されていません。")
        ElseIf mPassword.Length = 0 Then
            Throw New System.ApplicationException("メール送信用(SMTP Auth)のパスワードが指定されていません。")
        End If
    End Sub
    Private Sub Authenticate()
        If AuthMethod = SmtpAuthMethod.CramMd5 Then
            Authenticate_CramMd5()
        ElseIf AuthMethod = SmtpAuthMethod.Plain Then
            Authenticate_Plain()
        ElseIf AuthMethod = SmtpAuthMethod.Login Then
            Authenticate_Login()
        End If
    End Sub
    Private Sub Authenticate_CramMd5()
        SendAndReciveData("AUTH CRAM-MD5", "334")
        '暗号化して返信
        Dim encode As System.Text.Encoding = Encoding.GetEncoding(mMailMessage.CharSet)
        ' CRAM-MD5 keys HMAC-MD5 with the password bytes in the message charset.
        Dim md5 As New HMACMD5(encode.GetBytes(mPassword))
        ' The 334 reply carries a Base64 challenge; its decoded bytes are hashed, and BitConverter
        ' gives hex pairs joined by dashes.
        Dim ret As String = BitConverter.ToString(md5.ComputeHash(Convert.FromBase64String(GetRespnseMessage(mRecMsg, "334"))))
        ' Dashes are removed and the hex lowercased, so "AB-0C" becomes "ab0c"; "user hex" is then
        ' Base64-encoded and must be answered with 235.
        ret = Regex.Replace(ret, "-", "").ToLower
        SendAndReciveData(GetBase64String(mUserName & " " & ret), "235")
    End Sub
    Private Sub Authenticate_Plain()
        '暗号化して返信
        Dim ret As String
        ' PLAIN sends an empty authorization identity, then the user name and password, each
        ' separated by a NUL character.
        ret = ChrW(0) & mUserName & ChrW(0) & mPassword
        SendAndReciveData("AUTH PLAIN " & GetBase64String(ret), "235")
    End Sub
    Private Sub Authenticate_Login()
        '暗号化して返信
        'Login
        SendData("AUTH LOGIN" & vbCrLf)
        ReceiveData()
        If mRecMsg.StartsWith("334") = False Then
            ' A 502 reply ends LOGIN authentication without an error, and Send goes on to MAIL
            ' FROM unauthenticated.
            If mRecMsg.StartsWith("502") Then
                Exit Sub
            End If
            Throw New System.ApplicationException(mRecMsg)
        End If
        ' LOGIN sends the user name and then the password, each Base64-encoded on its own line;
        ' the server asks for each with 334 and confirms with 235.
        SendAndReciveData(GetBase64String(mUserName), "334")
        SendAndReciveData(GetBase64String(mPassword), "235")
    End Sub
    Private Function GetRespnseMessage(ByVal vResponse As String, ByVal vRespnseCode As String) As String
        Dim ret As String = vResponse
        ' The match runs against mRecMsg rather than vResponse; vResponse is returned only when no
        ' "code text" line is found.
        Dim mc As Match = Regex.Match(mRecMsg, vRespnseCode & " (.*)")
        If mc.Success Then
            With mc.Groups
                If .Count >= 2 Then
                    ret = .Item(1).Value
                End If
            End With
        End If
        Return ret
    End Function
#End Region
End Class
End Namespace
