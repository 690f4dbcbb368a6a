''' <summary>
''' 文字列暗号化クラス
''' </summary>
Class StringCryptionClass

    ''' <summary>置換テーブル初期値</summary>
    Private Const REP_STR As String = "QPLVMAUHZT"

    ''' <summary>暗号化済文字列</summary>
    Private mCryptionString As String

    ''' <summary>置換テーブル</summary>
    Private mReplaceTalbe As String

    ''' <summary>
    ''' 置換テーブル
    ''' </summary>
    ''' <returns>
    ''' [string]
    ''' <list type="format">
    ''' <item>READ返しは、設定したTABLE</item>
    ''' <item>WRITE　設定は、重複がなければ10文字</item>
    ''' </list>
    ''' </returns>
    Public Property ReplaceTalbe() As String    ' 設定したReplaseTABLE
        Get
            ReplaceTalbe = mReplaceTalbe
        End Get
        Set(ByVal Value As String)
            Dim Counter As Short
            Dim TmpCollect As New Collection
            ' Any error during validation jumps to WriteError, so the previous table stays in
            ' place unless all checks pass.
            On Error GoTo WriteError                            ' TABLE異常処理
            If Len(Value) <> 10 Then
                MsgBox("[StringCryptionClass] 置換テーブルは10文字設定してください。") ' Len　エラー
                Exit Property
            End If

            ' Each character becomes a Collection key, so a repeated character raises error 457
            ' before the table is stored.
            For Counter = 1 To Len(Value)                      ' COLLECTにTABLE登録
                TmpCollect.Add(CStr(Counter - 1), Mid(Value, Counter, 1))
            Next Counter

            ' Reached only when the value has ten distinct characters.
            mReplaceTalbe = Value                               ' TABLEセット
            TmpCollect = Nothing

            Exit Property
WriteError:
            ' Error 457 is the Collection duplicate-key error; any other error ends the setter
            ' without a message and keeps the old table.
            If Err.Number = 457 Then
                MsgBox("[StringCryptionClass] 置換テーブルは重複する文字を含んではいけません。") ' 重複する文字を含む場合
            End If
        End Set
    End Property
    ''' <summary>
    ''' 暗号化
    ''' </summary>
    ''' <param name="vString">1番目の説明</param>
    ''' <returns>2番目の説明</returns>
    Public Function EnCryption(ByRef vString As String) As String
        On Error GoTo EncError
        Dim Counter As Short
        Dim TmpShort As Short
        Dim TmpString As String = ""
        Dim TmpShortString As String
        EnCryption = ""
        ' Each character becomes one digit group: a digit for the length of |code+shift|, those
        ' digits, a sign digit (1 negative, 0 otherwise) and the shift digit, e.g. "A" (65) with
        ' shift 3 gives 2 68 0 3 = "26803".
        For Counter = 1 To Len(vString)
            ' The shift is written into the output, so DeCryption needs no random state to undo
            ' it.
            TmpShort = Int(Rnd() * 10)  ' 0～9の乱数生成
            TmpShortString = CStr(Asc(Mid(vString, Counter, 1)) + TmpShort) ' 文字列から数値に変換
            TmpString = TmpString & Len(CStr((Math.Abs(CShort(TmpShortString)))))   ' 文字数+1
            TmpString = TmpString & (Math.Abs(CShort(TmpShortString)))              ' 数値+1
            If CShort(TmpShortString) < 0 Then
                ' 符号
                TmpString = TmpString & "1" ' 負の時
            Else
                TmpString = TmpString & "0" ' 正の時
            End If
            TmpString = TmpString & CStr(TmpShort)                                    ' Randomをめくれるように計算済のを張り付け
        Next Counter
        ' Each digit d is replaced by the (d+1)th table character, so the result contains only
        ' table characters.
        EnCryption = IntToStr(TmpString)                                              ' 文字列で出力する関数CALL
        Exit Function
EncError:
        ' Failure is reported as this message in the return value, not as an exception, so callers
        ' must compare the text.
        EnCryption = "暗号化に失敗しました。" ' 変換
    End Function
    ''' <summary>
    ''' 復号化
    ''' </summary>
    ''' <param name="vString">1番目の説明</param>
    ''' <returns>2番目の説明</returns>
    Public Function DeCryption(ByRef vString As String) As String
        On Error GoTo DecError
        ' Turns table characters back into digits; a failure comes back as the message checked
        ' below.
        Dim TmpString As String = StrToInt(vString)         ' 戻り値に変換
        Dim TmpShort As Short
        Dim Counter As Short
        Dim TmpStr As String
        DeCryption = ""

        If TmpString = "暗号化文字列の置換に失敗しました。" Then    ' StrToIntから帰ってきた場合
            DeCryption = TmpString
            Exit Function
        End If
        Counter = 1
        ' Walks the digit groups written by EnCryption, one character per group.
        Do Until Counter >= Len(TmpString)
            TmpShort = CShort(Mid(TmpString, Counter, 1))   ' ステップカウントをかけるとこ
            ' A zero length digit cannot come from EnCryption, so the input is treated as corrupt.
            If TmpShort = 0 Then
                DeCryption = "復号化に失敗しました。"
                Exit Function
            End If
            TmpStr = Mid(TmpString, Counter + 1, TmpShort)      ' 実体取り出し
            ' For "26803" at Counter 1: length 2, value "68", sign at position 4 is "0", shift at
            ' position 5 is 3, so Chr(68 - 3) gives "A".
            TmpShort = CShort(Mid(TmpString, Counter + Len(TmpStr) + 2, 1)) ' シフト数
            If Mid(TmpString, Counter + Len(TmpStr) + 1, 1) = "0" Then ' 符号
                DeCryption = DeCryption & Chr(CShort(TmpStr) - TmpShort)    ' 正の時
            ElseIf Mid(TmpString, Counter + Len(TmpStr) + 1, 1) = "1" Then
                DeCryption = DeCryption & Chr(CShort(TmpStr) * -1 - TmpShort) ' 負の時
            Else
                DeCryption = "復号化に失敗しました。"
                Exit Function
            End If
            ' Skips the length digit, the value, the sign and the shift, e.g. 1 + 2 + 2 = 5 for
            ' "26803".
            Counter = Counter + Len(TmpStr) + 2 + 1
        Loop
        Exit Function
DecError:
        DeCryption = "復号化に失敗しました。"
    End Function
    ''' <summary>
    ''' 文字列をIntに置換する関数
    ''' </summary>
    ''' <returns>2番目の説明</returns>
    Private Function StrToInt(ByRef vString As String) As String
        Dim Counter As Short
        Dim TmpString As String
        Dim TmpCollect As New Collection
        StrToInt = ""
        TmpString = ""
        On Error GoTo EnCError
        ' Builds the inverse of IntToStr: each table character is a key whose item is its
        ' zero-based index as a digit.
        For Counter = 1 To Len(mReplaceTalbe)                      ' COLLECTにTABLE登録
            TmpCollect.Add(CStr(Counter - 1), Mid(mReplaceTalbe, Counter, 1))
        Next Counter
        For Counter = 1 To Len(vString)
            ' A character absent from the table makes Item raise an error, which lands in
            ' EnCError.
            TmpString = TmpString & TmpCollect.Item(Mid(vString, Counter, 1))
        Next Counter
        TmpCollect = Nothing
        Return TmpString
EnCError:
        Return "暗号化文字列の置換に失敗しました。" ' 変換
    End Function
    Private Function IntToStr(ByRef vString As String) As String
        ' 最後のフルーフ
        Dim Counter As Short
        Dim TmpString As String
        TmpString = ""
        For Counter = 1 To Len(vString)
            ' Digit 0 maps to the first table character, 9 to the tenth.
            TmpString = TmpString & Mid(mReplaceTalbe, CShort(Mid(vString, Counter, 1)) + 1, 1)
        Next Counter
        Return TmpString
    End Function
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Sets the default table so EnCryption and DeCryption work without ReplaceTalbe being
        ' assigned.
        mReplaceTalbe = REP_STR
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
