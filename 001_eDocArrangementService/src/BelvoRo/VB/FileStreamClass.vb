Imports System.Threading.Thread
Imports System.Text.Encoding
Imports System.IO

Namespace BelvoRo.VB
Public Class FileStreamClass
    Implements System.IDisposable

    Private mEncoding As System.Text.Encoding = GetEncoding("Shift_JIS")
    Private mFileName As String
    Private mWriterHandle As StreamWriter
    ''' <summary>
    ''' Line buffer shared by the read and write methods; the read methods append to it without
    ''' clearing it.
    ''' </summary>
    Private mData As ArrayList

    Public Property Data() As ArrayList
        Get
            If mData Is Nothing Then mData = New ArrayList
            Return mData
        End Get
        Set(ByVal Value As ArrayList)
            ' A replaced list is emptied in place before the new one is stored, so other
            ' references to the old list see it empty. Assigning the same list keeps its contents.
            If mData Is Nothing = False AndAlso mData IsNot Value Then mData.Clear()
            mData = Value
        End Set
    End Property

    Public Property Encoding() As System.Text.Encoding
        Get
            Return mEncoding
        End Get
        Set(ByVal Value As System.Text.Encoding)
            mEncoding = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends each line of the file as one element, without line terminators.
    ''' </summary>
    Public Sub Read(ByVal vFileName As String)
        Dim fs As FileStream
        Dim str As String

        If mData Is Nothing Then mData = New ArrayList
        fs = New FileStream(vFileName, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Using Fr As StreamReader = New StreamReader(fs, mEncoding)
            Try
                Do While (True)
                    str = Fr.ReadLine
                    If str Is Nothing Then Exit Do
                    mData.Add(str)
                Loop
            Finally
                If Fr Is Nothing = False Then Fr.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Appends the whole file as one element, keeping its line breaks; pair it with WriteToEnd to
    ''' write the content back unchanged.
    ''' </summary>
    Public Sub ReadToEnd(ByVal vFileName As String)
        Dim fs As FileStream
        Dim str As String

        If mData Is Nothing Then mData = New ArrayList
        fs = New FileStream(vFileName, System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Using Fr As StreamReader = New StreamReader(fs, mEncoding)
            Try
                str = Fr.ReadToEnd
                If str Is Nothing = False Then mData.Add(str)
            Finally
                If Fr Is Nothing = False Then Fr.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Writes each element followed by a line terminator; vAppend chooses between appending and
    ''' overwriting.
    ''' </summary>
    Public Sub Write(ByVal vFileName As String, Optional ByVal vAppend As Boolean = False)
        Dim str As String

        If mData Is Nothing Then Exit Sub

        Using Fw As StreamWriter = New StreamWriter(vFileName, vAppend, mEncoding)
            Try
                For Each str In mData
                    Fw.WriteLine(str)
                Next
            Finally
                If Fw Is Nothing = False Then Fw.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Writes the elements back to back with nothing added between them.
    ''' </summary>
    Public Sub WriteToEnd(ByVal vFileName As String, Optional ByVal vAppend As Boolean = False)
        Dim str As String

        If mData Is Nothing Then Exit Sub

        Using Fw As StreamWriter = New StreamWriter(vFileName, vAppend, mEncoding)
            Try
                For Each str In mData
                    Fw.Write(str)
                Next
            Finally
                If Fw Is Nothing = False Then Fw.Close()
            End Try
        End Using
    End Sub

    '============================================
    ' 名前：Class_Initialize
    ' 機能：クラスイニシャライズ
    '============================================ 
    Public Sub New()
        MyBase.New()
    End Sub

    '============================================
    ' 名前：Class_Initialize
    ' 機能：クラスイニシャライズ
    ' 入力：vFileName
    '============================================ 
    Public Sub New(ByVal vFileName As String, Optional ByVal vAppend As Boolean = False)
        MyBase.New()
        Dim i As Integer
        Dim Error_Description As String = ""

        ' Kept only for the error message.
        mFileName = vFileName
        ' Opening is tried up to 50 times with 100 ms pauses, about five seconds in all. Success
        ' jumps to ERROR_FREE past the throw, and after the last failure the final error message
        ' is reported.
        For i = 1 To 50
            Try
                mWriterHandle = New StreamWriter(vFileName, vAppend, mEncoding)
            Catch ex As Exception
                Error_Description = ex.Message
                Sleep(100)
                GoTo NEXT_STEP
            End Try
            GoTo ERROR_FREE

NEXT_STEP:
        Next

        Throw New Exception("ファイルのオープンに失敗しました。File=" & mFileName & " " & Error_Description)

ERROR_FREE:

    End Sub

    ''' <summary>
    ''' Needs the file-name constructor, since mWriterHandle is only created there; otherwise the
    ''' call fails on a null handle. Written text may stay buffered until the handle is closed.
    ''' </summary>
    Public Sub WriteNow(ByVal vString As String)
        Try
            mWriterHandle.Write(vString)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub WriteLineNow(ByVal vString As String)
        Try
            mWriterHandle.WriteLine(vString)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as Dispose: either one flushes and closes the writer opened by the constructor.
    ''' </summary>
    Public Sub CloseWriterHandle()
        If mWriterHandle Is Nothing = False Then mWriterHandle.Dispose()
    End Sub

    '============================================
    ' 名前：Class_Terminate
    ' 機能：クラス終了処理
    '============================================ 
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If mWriterHandle Is Nothing = False Then mWriterHandle.Dispose()
    End Sub

End Class
End Namespace
