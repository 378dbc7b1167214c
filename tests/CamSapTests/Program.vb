Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>Starts the programs as the README does, and finds their windows on the test display.</summary>
Public Module Program
    ''' <summary>Starts the built CamSapIFace.exe with its config, its temp path in the work folder.</summary>
    Public Function StartPass() As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, "CamSapIFace.exe") & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("TMPDIR") = WorkDir
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' Asks for a pass with a new date in NC_UPDATE, as the ERP does when it saves, runs CamSapIFace
    ''' and waits until it has closed by itself.
    ''' </summary>
    Public Sub RunPass()
        Sql("sap", "UPDATE NC_UPDATE SET Datum = Datum + INTERVAL 1 HOUR")
        Using p As Process = StartPass()
            Assert.That(p.WaitForExit(60000), "CamSapIFace did not close by itself")
        End Using
    End Sub

    ''' <summary>Waits for a window whose name matches the pattern and gives its id ("" if none).</summary>
    Public Function WaitForWindow(ByVal pattern As String, Optional ByVal seconds As Integer = 30) As String
        For i As Integer = 1 To seconds * 4
            Dim psi As New ProcessStartInfo("xdotool", "search --name """ & pattern & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using p As Process = Process.Start(psi)
                Dim id As String = p.StandardOutput.ReadToEnd().Trim()
                p.WaitForExit()
                If id.Length > 0 Then Return id.Split(CChar(vbLf))(0)
            End Using
            Threading.Thread.Sleep(250)
        Next
        Return ""
    End Function

    ''' <summary>Presses a key in a window on the test display.</summary>
    Public Sub PressKey(ByVal window As String, ByVal key As String)
        Process.Start(New ProcessStartInfo("xdotool", "key --window " & window & " " & key) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>
    ''' A test runner has no entry assembly, so My.Application.Info would name the VB runtime; this
    ''' gives it the program's assembly, as when the program itself runs.
    ''' </summary>
    Public Sub AsProgram(ByVal program As Assembly)
        Dim app As Object = program.GetType(program.GetName().Name & ".My.MyProject").GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        GetType(ApplicationBase).GetField("m_AssemblyInfo", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, New AssemblyInfo(program))
    End Sub

    ''' <summary>A control of a form by its Friend name.</summary>
    Public Function Part(ByVal form As Object, ByVal name As String) As Object
        Return form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(form)
    End Function
End Module
