' Stand-in for the Windows service manager behind System.ServiceProcess.ServiceController, which
' Mono does not implement on Linux. It has only what ServiceControlClass uses. The services it
' knows are the files of one folder, named by the environment variable SERVICE_STANDIN_FOLDER
' (default /var/lib/service-standin): the file's name is the service name, its first line the
' path of the service's exe. Start runs that exe under mono-service with the lock file
' <folder>/<name>.lock, and Stop sends SIGTERM to the process id in the lock file. While that
' process lives the service is StartPending until mono-service has returned from OnStart, which it
' shows by handling SIGTERM from then on, and Running after that; Stopped otherwise. As with the
' real class, Status keeps the value it first read until Refresh is called.
Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController

        Private mServiceName As String
        Private mStatus As ServiceControllerStatus?

        Public Sub New(ByVal name As String, ByVal machineName As String)
            mServiceName = name
        End Sub

        Public Shared Function GetServices() As ServiceController()
            If IO.Directory.Exists(Folder) = False Then Return New ServiceController() {}
            Return IO.Directory.GetFiles(Folder).
                Where(Function(f) IO.Path.GetExtension(f) <> ".lock").
                Select(Function(f) New ServiceController(IO.Path.GetFileName(f), ".")).ToArray
        End Function

        Public ReadOnly Property ServiceName() As String
            Get
                Return mServiceName
            End Get
        End Property

        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                If mStatus Is Nothing Then mStatus = ReadStatus()
                Return mStatus.Value
            End Get
        End Property

        Public Sub Refresh()
            mStatus = Nothing
        End Sub

        Private Function ReadStatus() As ServiceControllerStatus
            Dim vPid As Integer
            If IO.File.Exists(LockFile) AndAlso Integer.TryParse(IO.File.ReadAllText(LockFile).Trim, vPid) Then
                Try
                    ' SigCgt: the signals the process handles, bit n-1 for signal n (SIGTERM, 15: &H4000).
                    Dim vSigCgt As String = IO.File.ReadAllLines("/proc/" & vPid & "/status").First(Function(l) l.StartsWith("SigCgt:"))
                    If (Convert.ToInt64(vSigCgt.Substring(7).Trim, 16) And &H4000) = 0 Then Return ServiceControllerStatus.StartPending
                    Return ServiceControllerStatus.Running
                Catch ex As IO.IOException
                End Try
            End If
            Return ServiceControllerStatus.Stopped
        End Function

        Public Sub Start()
            Dim vExe As String = IO.File.ReadAllLines(IO.Path.Combine(Folder, mServiceName))(0).Trim
            Diagnostics.Process.Start("mono-service", String.Format("-l:""{0}"" -d:""{1}"" ""{2}""",
                LockFile, IO.Path.GetDirectoryName(vExe), vExe)).WaitForExit()
        End Sub

        Public Sub [Stop]()
            Diagnostics.Process.Start("kill", "-TERM " & IO.File.ReadAllText(LockFile).Trim).WaitForExit()
        End Sub

        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus)
            Do Until Status = desiredStatus
                Threading.Thread.Sleep(250)
                Refresh()
            Loop
        End Sub

        Private Shared ReadOnly Property Folder() As String
            Get
                Return If(Environment.GetEnvironmentVariable("SERVICE_STANDIN_FOLDER"), "/var/lib/service-standin")
            End Get
        End Property

        Private ReadOnly Property LockFile() As String
            Get
                Return IO.Path.Combine(Folder, mServiceName & ".lock")
            End Get
        End Property
    End Class
End Namespace
