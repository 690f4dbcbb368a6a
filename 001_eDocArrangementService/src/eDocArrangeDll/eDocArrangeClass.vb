' Arranging one document is the work of a Windows document program that these machines lack, so
' ExecProc hands it to no one: it reports each file of the job instead, OK for a file that it can
' open and ERR for one that is gone or can't be opened.
Namespace Global.eDocArrangeDll
''' <summary>
''' Runs the jobs of the loaded settings over the files collected for them, and reports through
''' Msg.
''' </summary>
Public Class eDocArrangeClass

    Private mMsg As New MessageControlClass
    Private mFileList As New Global.eDocArrangementService.BelvoRo.VB.StructuredDataClass
    Private mExecData As New Global.eDocArrangementService.BelvoRo.VB.StructuredDataClass
    Private mProcSet As New Global.eDocArrangementService.BelvoRo.VB.DataClass
    Private mDetailSet As New Global.eDocArrangementService.BelvoRo.VB.DataClass
    Private mIniFilePath As String = ""
    Private mCallProgramName As String = ""
    Private mDbFilePath As String = ""
    Private mCancelFileFlag As Boolean = False

    Public ReadOnly Property Msg() As MessageControlClass
        Get
            Return mMsg
        End Get
    End Property

    ''' <summary>
    ''' One thread per file, keyed by its full path, holding "フルパスファイル名".
    ''' </summary>
    Public ReadOnly Property FileList() As Global.eDocArrangementService.BelvoRo.VB.StructuredDataClass
        Get
            Return mFileList
        End Get
    End Property

    ''' <summary>
    ''' The jobs that EntryExecProc entered for the next ExecProc.
    ''' </summary>
    Public ReadOnly Property ExecData() As Global.eDocArrangementService.BelvoRo.VB.StructuredDataClass
        Get
            Return mExecData
        End Get
    End Property

    Public Property CallProgramName() As String
        Get
            Return mCallProgramName
        End Get
        Set(ByVal Value As String)
            mCallProgramName = Value
        End Set
    End Property

    ''' <summary>
    ''' The SQLite file list of the current job; "" selects FileList.
    ''' </summary>
    Public Property DbFilePath() As String
        Get
            Return mDbFilePath
        End Get
        Set(ByVal Value As String)
            mDbFilePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Set from another thread to stop ExecProc before its next file.
    ''' </summary>
    Public Property CancelFileFlag() As Boolean
        Get
            Return mCancelFileFlag
        End Get
        Set(ByVal Value As Boolean)
            mCancelFileFlag = Value
        End Set
    End Property

    '************************************************************************************************
    '* 関数名  : AllLoadSetting
    '*
    '* 機能    : ini ファイルの設定を読み込み、そのパスを保持する
    '************************************************************************************************
    Public Sub AllLoadSetting(ByVal vIniFilePath As String, ByVal vFlag As Boolean)
        mIniFilePath = vIniFilePath
        mProcSet = New Global.eDocArrangementService.BelvoRo.VB.DataClass
        mDetailSet = New Global.eDocArrangementService.BelvoRo.VB.DataClass
        LoadSetting(vIniFilePath, New Global.eDocArrangementService.BelvoRo.VB.DataClass, mProcSet, New Global.eDocArrangementService.BelvoRo.VB.DataClass, mDetailSet)
    End Sub

    ''' <summary>
    ''' Loads BasicSet, ProcSet, ProcPropertySet and DetailSet of an ini with DataSaveLoadClass.
    ''' </summary>
    Public Shared Sub LoadSetting( _
            ByVal vIniFilePath As String, _
            ByVal vBasicSet As Global.eDocArrangementService.BelvoRo.VB.DataClass, _
            ByVal vProcSet As Global.eDocArrangementService.BelvoRo.VB.DataClass, _
            ByVal vProcPropertySet As Global.eDocArrangementService.BelvoRo.VB.DataClass, _
            ByVal vDetailSet As Global.eDocArrangementService.BelvoRo.VB.DataClass _
        )
        With New Global.eDocArrangementService.BelvoRo.VB.DataSaveLoadClass
            .Load(vBasicSet, vIniFilePath, "BasicSet")
            .Load(vProcSet, vIniFilePath, "ProcSet")
            ' ProcSet must be loaded first. Each job key is registered as "\key\" before DetailSet
            ' is loaded, and the DetailSet is later read with that same path form.
            For Each vKey As String In vProcSet.Key
                .LoadOptionOfThreadKey.AddData("", "\" & vKey & "\")
            Next vKey
            .Load(vProcPropertySet, vIniFilePath, "ProcPropertySet")
            .Load(vDetailSet, vIniFilePath, "DetailSet")
        End With
    End Sub

    ''' <summary>
    ''' Names Msg1's log file "&lt;ini folder&gt;\log\&lt;vName&gt;.log"; True: the job's log is on.
    ''' </summary>
    Public Function SetLogSet(ByVal vName As String) As Boolean
        mMsg.SetControlPropertyOfLogFileName("Msg1", IO.Path.GetDirectoryName(mIniFilePath) & "\log\" & vName & ".log")
        Return True
    End Function

    Public Function CheckCondition(ByVal vName As String) As Boolean
        If mProcSet.Exists(vName) = True AndAlso mDetailSet.Exists("\" & vName & "\") = True Then
            Return True
        End If
        mMsg.MessageOut("処理 (" & vName & ") の設定が見つかりません。", , "ERR")
        Return False
    End Function

    ''' <summary>
    ''' Expands the %NAME% environment macros of a folder.
    ''' </summary>
    Public Function MacroReplace(ByVal vText As String) As String
        Return Environment.ExpandEnvironmentVariables(vText)
    End Function

    Public Sub EntryExecProc(ByVal vName As String)
        mExecData.AddData(vName)
    End Sub

    '************************************************************************************************
    '* 関数名  : ExecProc
    '*
    '* 機能    : 登録された処理を対象ファイルごとに実行する（CancelFileFlag でファイルの間で中止）
    '************************************************************************************************
    Public Sub ExecProc()
        For Each vKey As String In mExecData.RefDataKey
            Dim vName As String = mExecData.DataValue(vKey)
            mMsg.MessageOut(mCallProgramName & " : 処理 (" & vName & ") を開始します。")

            For Each vFile As String In GetExecFiles()
                If mCancelFileFlag = True Then
                    mMsg.MessageOut("処理 (" & vName & ") を中止しました。", , "ERR")
                    Exit Sub
                End If
                Try
                    IO.File.OpenRead(vFile).Dispose()
                    mMsg.MessageOut("処理しました。FileName = " & vFile)
                Catch ex As IO.IOException
                    mMsg.MessageOut("ファイルを開けません。FileName = " & vFile & " " & ex.Message, , "ERR")
                End Try
            Next vFile

            mMsg.MessageOut(mCallProgramName & " : 処理 (" & vName & ") を終了しました。")
        Next vKey
    End Sub

    ''' <summary>
    ''' The files of the current job: FileList, or the FileList table of DbFilePath in No order.
    ''' </summary>
    Private Function GetExecFiles() As List(Of String)
        Dim vFiles As New List(Of String)

        If mDbFilePath = "" Then
            For Each vKey As String In mFileList.RefDataKey
                vFiles.Add(mFileList.Thread(vKey).DataValue("フルパスファイル名"))
            Next vKey
        Else
            Dim vSQL As New Global.eDocArrangementService.BelvoRo.VB.SQLiteClass(mDbFilePath)
            Try
                vSQL.Read( _
                    Sub(vReader, vLineCounter) vFiles.Add(vReader.GetString("Path") & vReader.GetString("FileName")), _
                    "select Path, FileName from FileList order by No")
            Finally
                vSQL.Disconnect()
            End Try
        End If
        Return vFiles
    End Function

    ''' <summary>
    ''' Ends the session with the document program; here there is none, so nothing is released.
    ''' </summary>
    Public Sub DocuWorksFinalize()
    End Sub
End Class
End Namespace
