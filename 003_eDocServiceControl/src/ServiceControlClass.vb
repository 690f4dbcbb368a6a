' Wraps a Windows service controller for COM callers, letting them bind to a service by name,
' start or stop it, wait for a status and read the current status. CreateContoller must be called
' first. It looks the name up among the installed services and only then keeps a controller. Every
' other member checks for that controller and does nothing without it, and Status reports Unload.
Imports System.ServiceProcess

<ComClass(ServiceControlClass.ClassId, ServiceControlClass.InterfaceId, ServiceControlClass.EventsId)> _
Public Class ServiceControlClass

#Region "COM GUIDs"
    Public Const ClassId As String = "712a164d-c39e-4e59-988d-6da31b0df636"
    Public Const InterfaceId As String = "e3260d7b-5c85-41cb-a6a7-5e17baff1c00"
    Public Const EventsId As String = "7d5722e1-5f58-43f0-9edc-b31afa12e30b"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Every value except Unload equals the matching ServiceControllerStatus value, so Status
    ''' returns the controller's status directly and WaitForStatus passes its argument straight
    ''' through.
    ''' </summary>
    Public Enum enStatus
        Unload = 0 ' = 0
        Sotpped = ServiceControllerStatus.Stopped ' = 1
        StartPending = ServiceControllerStatus.StartPending ' = 2
        StopPending = ServiceControllerStatus.StopPending ' = 3
        Running = ServiceControllerStatus.Running ' = 4
        ContinuePending = ServiceControllerStatus.ContinuePending ' = 5
        PausePending = ServiceControllerStatus.PausePending ' = 6
        Paused = ServiceControllerStatus.Paused ' = 7
    End Enum

    Private mServiceCtrl As ServiceController
    Private mServiceName As String

#Region "Proerty"
    Public ReadOnly Property Status() As enStatus
        Get
            If mServiceCtrl Is Nothing Then
                Return enStatus.Unload
            Else
                ' The controller keeps the status it last read, so it is read again each time.
                mServiceCtrl.Refresh()
                Return mServiceCtrl.Status
            End If
        End Get
    End Property
#End Region

    Public Function CreateContoller(ByVal vServiceName As String) As Boolean
        Try
            mServiceName = vServiceName


            Dim ctrl() As ServiceController = ServiceController.GetServices()

            Dim found As Boolean = False

            For index As Integer = 0 To ctrl.Length - 1
                ' The match ignores case, and the loop keeps scanning after a hit because only
                ' whether any name matched is used.
                If String.Equals(ctrl(index).ServiceName, vServiceName, StringComparison.OrdinalIgnoreCase) Then
                    found = True
                End If
            Next

            If found = False Then
                mServiceCtrl = Nothing
                Return False
            End If

            ' The controller is built for the local machine, using the name exactly as the caller
            ' passed it.
            mServiceCtrl = New ServiceController(mServiceName, My.Computer.Name)


            Return True
        Catch ex As Exception
            mServiceCtrl = Nothing
            Return False
        End Try
    End Function

    Public Sub StopService()
        If mServiceCtrl Is Nothing Then Exit Sub
        ' The request returns without waiting; callers use WaitForStatus to block until the change
        ' completes.
        mServiceCtrl.Stop()
    End Sub

    Public Sub StartService()
        If mServiceCtrl Is Nothing Then Exit Sub
        mServiceCtrl.Start()
    End Sub

    Public Sub WaitForStatus(ByVal vStatus As enStatus)
        If mServiceCtrl Is Nothing Then Exit Sub
        ' Unload has no service equivalent, so waiting for it returns at once.
        If vStatus = enStatus.Unload Then Exit Sub
        ' This waits with no timeout until the service reaches the given status.
        mServiceCtrl.WaitForStatus(vStatus)
    End Sub

    Public Function Exists() As Boolean
        If mServiceCtrl Is Nothing Then
            Return False
        End If
        Return True
    End Function

End Class
