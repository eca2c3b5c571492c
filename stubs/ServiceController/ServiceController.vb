' Stand-in for System.ServiceProcess.ServiceController: the Windows Service Control Manager is a
' host this machine lacks. A service is a pid file NAME.pid in the folder that the environment
' variable JOB1_SERVICES_DIR names ("services" in the working folder when it is unset); the service
' runs while the process with that pid is alive.
Imports System.IO

Public Class ServiceController
    Private ReadOnly sServiceName As String

    Public Sub New(ByVal name As String)
        sServiceName = name
    End Sub

    ''' <summary>
    ''' Running while the service's process is alive, Stopped once it has ended. Throws
    ''' InvalidOperationException for a service that has no pid file.
    ''' </summary>
    Public ReadOnly Property Status As System.ServiceProcess.ServiceControllerStatus
        Get
            Dim sPidFile As String = Path.Combine(ServicesFolder(), sServiceName & ".pid")
            If Not File.Exists(sPidFile) Then
                Throw New InvalidOperationException("Service " & sServiceName & " was not found on computer '.'.")
            End If
            Try
                Return If(Process.GetProcessById(CInt(Val(File.ReadAllText(sPidFile)))).HasExited, System.ServiceProcess.ServiceControllerStatus.Stopped, System.ServiceProcess.ServiceControllerStatus.Running)
            Catch ex As ArgumentException
                Return System.ServiceProcess.ServiceControllerStatus.Stopped
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The stand-in holds no handle to release.
    ''' </summary>
    Public Sub Close()
    End Sub

    Public Shared Function GetServices() As ServiceController()
        If Not Directory.Exists(ServicesFolder()) Then Return New ServiceController() {}
        Return Directory.GetFiles(ServicesFolder(), "*.pid").Select(Function(f) New ServiceController(Path.GetFileNameWithoutExtension(f))).ToArray()
    End Function

    ''' <summary>
    ''' Only this computer's services can be listed; any other name throws.
    ''' </summary>
    Public Shared Function GetServices(ByVal machineName As String) As ServiceController()
        If Not String.Equals(machineName, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Cannot open Service Control Manager on computer '" & machineName & "'.")
        End If
        Return GetServices()
    End Function

    Private Shared Function ServicesFolder() As String
        Dim sFolder As String = Environment.GetEnvironmentVariable("JOB1_SERVICES_DIR")
        Return If(String.IsNullOrEmpty(sFolder), "services", sFolder)
    End Function
End Class
