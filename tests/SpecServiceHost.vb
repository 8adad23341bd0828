Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the specification service stand-in (stubs/SpecService) on a free port of 127.0.0.1 with a
''' fresh copy of its sample data, and points the add-in's service address setting at it.
''' </summary>
Public NotInheritable Class SpecServiceHost
    Implements IDisposable

    Private ReadOnly proc As Process
    Public ReadOnly DataFolder As String
    Public ReadOnly Address As String

    Private Sub New()
        Dim bin As String = IO.Path.GetDirectoryName(New Uri(GetType(SpecServiceHost).Assembly.CodeBase).LocalPath)
        DataFolder = IO.Path.Combine(IO.Path.GetTempPath(), "specservice-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(DataFolder)
        For Each f In IO.Directory.GetFiles(IO.Path.Combine(bin, "data"))
            IO.File.Copy(f, IO.Path.Combine(DataFolder, IO.Path.GetFileName(f)))
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Address = "http://127.0.0.1:" & port & "/SpecDocExport"
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(bin, "SpecService.exe") & """ " & port & " """ & DataFolder & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        proc = Process.Start(psi)
        ' The stand-in writes one line once it is listening.
        proc.StandardOutput.ReadLine()
        MasterKeyver2_2022.My.Settings.sServiceAddress = Address
    End Sub

    Public Shared Function Start() As SpecServiceHost
        Return New SpecServiceHost()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not proc.HasExited Then proc.Kill()
            proc.WaitForExit()
        Catch
        End Try
    End Sub
End Class
