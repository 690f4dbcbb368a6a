''' <summary>
''' Looks up the eDocArrangement service, starts and stops it, and looks up a name that is not
''' registered.
''' </summary>
Module Program
    Sub Main()
        Dim vControl As New ServiceControlClass

        vControl.CreateContoller("eDocArrangementService")
        Console.WriteLine("eDocArrangementService: Exists={0} Status={1}", vControl.Exists, vControl.Status)
        If vControl.Exists Then
            vControl.StartService()
            vControl.WaitForStatus(ServiceControlClass.enStatus.Running)
            Console.WriteLine("started: Status={0}", vControl.Status)
            vControl.StopService()
            vControl.WaitForStatus(ServiceControlClass.enStatus.Sotpped)
            Console.WriteLine("stopped: Status={0}", vControl.Status)
        End If

        If vControl.CreateContoller("NoSuchService") = False Then
            Console.WriteLine("NoSuchService: not found (Exists={0} Status={1})", vControl.Exists, vControl.Status)
        End If
    End Sub
End Module
