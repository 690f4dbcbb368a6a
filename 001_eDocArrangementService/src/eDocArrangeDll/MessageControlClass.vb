Namespace Global.eDocArrangeDll
''' <summary>
''' Sends messages to the output controls registered under a name. Each control takes the
''' messages of its status ("ALL": every status): a StructuredData control gets one thread per
''' message (Status, DateTime, Message), and with its log on each message is also written as a
''' line to its log file.
''' </summary>
Public Class MessageControlClass

    Private Class ControlSet
        Public Control As Global.eDocArrangementService.BelvoRo.VB.StructuredDataClass
        Public Status As String
        Public ListSequence As Boolean = True
        Public LogSw As Boolean
        Public LogFileName As String = ""
    End Class

    Private mControls As New Dictionary(Of String, ControlSet)

    '************************************************************************************************
    '* 関数名  : RegisterControl
    '*
    '* 機能    : 出力先コントロールを名前で登録する（vStatus のメッセージを受け取る）
    '************************************************************************************************
    Public Sub RegisterControl( _
            ByVal vName As String, _
            ByVal vControl As Object, _
            ByVal vType As enumMessageControlClassControlName, _
            Optional ByVal vStatus As String = "ALL" _
        )
        With GetControl(vName, vStatus)
            .Control = vControl
            .Status = vStatus
        End With
    End Sub

    ''' <summary>
    ''' True: each message after the last one; False: before the first.
    ''' </summary>
    Public Sub SetControlPropertyOfListSequence(ByVal vName As String, ByVal vSequence As Boolean, Optional ByVal vStatus As String = "ALL")
        GetControl(vName, vStatus).ListSequence = vSequence
    End Sub

    Public Sub SetControlPropertyOfLog(ByVal vName As String, ByVal vSw As Boolean, Optional ByVal vStatus As String = "ALL")
        GetControl(vName, vStatus).LogSw = vSw
    End Sub

    Public Sub SetControlPropertyOfLogFileName(ByVal vName As String, ByVal vFileName As String, Optional ByVal vStatus As String = "ALL")
        GetControl(vName, vStatus).LogFileName = vFileName
    End Sub

    Public Sub ClearControl(ByVal vName As String)
        mControls.Remove(vName)
    End Sub

    '************************************************************************************************
    '* 関数名  : MessageOut
    '*
    '* 機能    : vName のコントロール（省略時はすべて）のうち、状態が "ALL" か vStatus のものへ出力する
    '************************************************************************************************
    Public Sub MessageOut(ByVal vMessage As String, Optional ByVal vName As String = "", Optional ByVal vStatus As String = "OK")
        For Each vPair As KeyValuePair(Of String, ControlSet) In mControls
            If vName <> "" AndAlso vPair.Key <> vName Then Continue For
            With vPair.Value
                If .Status <> "ALL" AndAlso .Status <> vStatus Then Continue For

                If Not .Control Is Nothing Then
                    Dim vThread As Global.eDocArrangementService.BelvoRo.VB.StructuredDataClass
                    If .ListSequence = False AndAlso .Control.Count > 0 Then
                        vThread = .Control.CreateThread("", CStr(.Control.RefDataKey(1)))
                    Else
                        vThread = .Control.CreateThread()
                    End If
                    vThread.AddData(vStatus, "Status")
                    vThread.AddData(Format(Now, "yyyy/MM/dd HH:mm:ss"), "DateTime")
                    vThread.AddData(vMessage, "Message")
                End If

                If .LogSw = True AndAlso .LogFileName <> "" Then
                    ' Disposed after each line, so that the line is on disk at once.
                    Using vLog As New Global.eDocArrangementService.BelvoRo.VB.LogOutClass(.LogFileName)
                        vLog.Write(vStatus & vbTab & vMessage)
                    End Using
                End If
            End With
        Next
    End Sub

    Private Function GetControl(ByVal vName As String, ByVal vStatus As String) As ControlSet
        If mControls.ContainsKey(vName) = False Then
            mControls.Add(vName, New ControlSet With {.Status = vStatus})
        End If
        Return mControls(vName)
    End Function
End Class
End Namespace
