Imports System.IO

''' <summary>
''' The program finds parameters.cfg and connection.cfg beside its entry assembly
''' (ApplicationPath), and a test domain has none. Running this empty Main makes the test assembly
''' the entry assembly, so the files beside it are read as beside EDKB09.exe (MONO_IOMAP maps the
''' backslash). Classes that call the program in process do it in their constructor, before a
''' test method touches its modules, and share one collection, as the modules' settings are shared.
''' </summary>
Public Class Eintritt
    Shared Sub Main()
    End Sub

    Public Shared Sub Vorbereiten()
        AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EDKB09.Tests.exe"))
    End Sub
End Class
