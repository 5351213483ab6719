Imports System.Diagnostics
Imports System.IO

''' <summary>
''' A phone with a clean store of its own (its own HOME): each Run starts PhoneHost, types the
''' touches, one a line, and hands back what it printed.
''' </summary>
Public Class PhoneSession
    Public ReadOnly Home As String = Directory.CreateTempSubdirectory("phone").FullName
    Public ReadOnly Environment As New Dictionary(Of String, String)

    ''' <summary>A program of stubs/, built beside the tests: tests/bin/CONFIGURATION/net10.0 -> stubs/NAME/bin/CONFIGURATION/net10.0.</summary>
    Public Shared Function Built(name As String) As String
        Dim output As New DirectoryInfo(AppContext.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar))
        Return Path.Combine(output.Parent.Parent.Parent.Parent.FullName, "stubs", name, "bin", output.Parent.Name, output.Name, name & ".dll")
    End Function

    Public Function Run(ParamArray touches As String()) As String
        Dim start As New ProcessStartInfo("dotnet") With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.ArgumentList.Add(Built("PhoneHost"))
        start.Environment("HOME") = Home
        start.Environment.Remove("XDG_DATA_HOME")
        For Each pair In Environment
            start.Environment(pair.Key) = pair.Value
        Next
        Using host As Process = Process.Start(start)
            Dim errors = host.StandardError.ReadToEndAsync()
            host.StandardInput.Write(String.Join(vbLf, touches) & vbLf)
            host.StandardInput.Close()
            Dim printed As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            Return printed & errors.Result
        End Using
    End Function

    ''' <summary>The app's isolated store, once a run has made it.</summary>
    Public ReadOnly Property Store As String
        Get
            Return Directory.GetDirectories(Home, "AppFiles", SearchOption.AllDirectories).Single()
        End Get
    End Property

    ''' <summary>The screens that the run printed, each from its "--- Page ---" line on.</summary>
    Public Shared Function Screens(printed As String) As String()
        Return printed.Split(vbLf & "--- ").Skip(1).ToArray()
    End Function
End Class
