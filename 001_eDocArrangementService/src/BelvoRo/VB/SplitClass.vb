Namespace BelvoRo.VB
''' <summary>
''' Splits text into Data: the parts in order, keyed "1", "2", … Empty parts count. Each split
''' replaces what Data held.
''' </summary>
Public Class SplitClass

    Private mData As New DataClass

    Public ReadOnly Property Data() As DataClass
        Get
            Return mData
        End Get
    End Property

    ''' <summary>
    ''' 区切り文字で分割（"a,,b" → "a", "", "b"）
    ''' </summary>
    Public Sub SplitD(ByVal vText As String, ByVal vDelimiter As String)
        SetData(Split(vText, vDelimiter))
    End Sub

    ''' <summary>
    ''' 文字数で分割（"abcde", 2 → "ab", "cd", "e"）
    ''' </summary>
    Public Sub SplitC(ByVal vText As String, ByVal vLength As Integer)
        Dim vParts As New List(Of String)
        For I As Integer = 0 To Len(vText) - 1 Step vLength
            vParts.Add(Mid(vText, I + 1, vLength))
        Next
        SetData(vParts.ToArray)
    End Sub

    ''' <summary>
    ''' Shift_JIS のバイト数で分割。2 バイト文字は途中で切らない。
    ''' </summary>
    Public Function SplitSjisC(ByVal vText As String, ByVal vBytes As Integer) As DataClass
        Dim vSjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim vParts As New List(Of String)
        Dim vPart As String = ""
        For Each vChar As Char In vText
            If vPart <> "" AndAlso vSjis.GetByteCount(vPart & vChar) > vBytes Then
                vParts.Add(vPart)
                vPart = ""
            End If
            vPart &= vChar
        Next
        If vPart <> "" Then vParts.Add(vPart)
        SetData(vParts.ToArray)
        Return mData
    End Function

    ''' <summary>
    ''' 正規表現で分割
    ''' </summary>
    Public Sub SplitRegex(ByVal vText As String, ByVal vPattern As String)
        SetData(System.Text.RegularExpressions.Regex.Split(vText, vPattern))
    End Sub

    Private Sub SetData(ByVal vParts() As String)
        mData.Clear()
        For I As Integer = 0 To UBound(vParts)
            mData.AddData(vParts(I), CStr(I + 1))
        Next
    End Sub
End Class
End Namespace
