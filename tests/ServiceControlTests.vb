''' <summary>
''' ServiceControlClass over the service-manager stand-in, with the real eDocArrangementService
''' registered in a temporary folder.
''' </summary>
<Collection("ServiceMain")>
Public Class ServiceControlTests

    Private mFolder As String = NewTempFolder()

    Public Sub New()
        Environment.SetEnvironmentVariable("SERVICE_STANDIN_FOLDER", mFolder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mFolder)
    End Sub

    Private Shared Sub WaitFor(ByVal vControl As ServiceControlClass, ByVal vStatus As ServiceControlClass.enStatus)
        Assert.True(Task.Run(Sub() vControl.WaitForStatus(vStatus)).Wait(30000), "no " & vStatus.ToString & " in 30 s")
    End Sub

    <Fact>
    Public Sub RegisteredServiceIsFoundStartedAndStopped()
        Dim vIni As String = Path.Combine(mFolder, "BelvoRo", "eDocArrangement", "eDocArrangement.ini")
        WriteIni(vIni, "[!LABEL_BasicSet]")
        File.WriteAllText(Path.Combine(mFolder, "eDocArrangementService"), GetType(ServiceMain).Assembly.Location)
        Dim vControl As New ServiceControlClass

        Assert.True(vControl.CreateContoller("eDocArrangementService"))
        Assert.True(vControl.Exists)
        Assert.Equal(ServiceControlClass.enStatus.Sotpped, vControl.Status)
        vControl.StartService()
        ' Each read of Status asks anew, so polling it sees the service come up.
        Assert.True(Threading.SpinWait.SpinUntil(Function() vControl.Status = ServiceControlClass.enStatus.Running, 30000), "no Running in 30 s")
        vControl.StopService()
        WaitFor(vControl, ServiceControlClass.enStatus.Sotpped)

        ' The service's OnStart ran: it wrote its trial dates.
        Assert.Contains("Date1", ReadSjis(vIni))
    End Sub

    <Fact>
    Public Sub UnknownNameIsNotFound()
        Dim vControl As New ServiceControlClass

        Assert.False(vControl.CreateContoller("NoSuchService"))
        Assert.False(vControl.Exists)
        Assert.Equal(ServiceControlClass.enStatus.Unload, vControl.Status)
    End Sub
End Class
