' A watched-folder stand-in for the PDF printer's distiller used by EDKB09.
'
' Usage: mono Distiller.exe <psFolder> <pdfFolder> [<seconds>]
' Polls psFolder every 200 ms. Each *.ps file whose size and time stamp stayed the same over two
' polls is turned into <pdfFolder>/<name>.pdf by ps2pdf.
' For each file it writes <pdfFolder>/<name>.log (what was converted, or ps2pdf's error output)
' and moves the .ps to <pdfFolder>, replacing older ones; the PDF is written under a temporary
' name and renamed last, so whoever waits for <name>.pdf finds the .ps and .log already there and
' never sees a half-written PDF. On failure there is no PDF, only the .log and the moved .ps.
' Stops after <seconds> (default 600) or when killed. Folders may be given with "\" separators
' and with or without a trailing "\" or "/".

Imports System.Diagnostics
Imports System.IO
Imports System.Threading

Namespace Distiller

    Module Program

        Private Const PollMs As Integer = 200
        Private Const Ps2PdfTimeoutMs As Integer = 120000

        Function Main(args As String()) As Integer
            Dim seconds As Integer = 600
            If args.Length < 2 OrElse args.Length > 3 OrElse
               (args.Length = 3 AndAlso Not Integer.TryParse(args(2), seconds)) Then
                Console.Error.WriteLine("usage: mono Distiller.exe <psFolder> <pdfFolder> [<seconds>]")
                Return 2
            End If
            Dim psFolder As String = NormalizeFolder(args(0))
            Dim pdfFolder As String = NormalizeFolder(args(1))
            Directory.CreateDirectory(psFolder)
            Directory.CreateDirectory(pdfFolder)

            Console.WriteLine("watching " & psFolder)
            Console.Out.Flush()

            ' path -> "size|mtime" at the last poll (seen) and the poll before (older).
            Dim seen As New Dictionary(Of String, String)
            Dim older As New Dictionary(Of String, String)
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Do While clock.Elapsed.TotalSeconds < seconds
                Dim current As New Dictionary(Of String, String)
                Try
                    For Each f As String In Directory.GetFiles(psFolder)
                        If Not String.Equals(Path.GetExtension(f), ".ps", StringComparison.OrdinalIgnoreCase) Then Continue For
                        Dim info As New FileInfo(f)
                        If Not info.Exists Then Continue For
                        Dim stamp As String = info.Length & "|" & info.LastWriteTimeUtc.Ticks
                        current(f) = stamp
                        Dim prev As String = Nothing
                        If Not seen.TryGetValue(f, prev) OrElse prev <> stamp Then Continue For
                        If Not older.TryGetValue(f, prev) OrElse prev <> stamp Then Continue For
                        ConvertToPdf(f, pdfFolder)
                    Next
                Catch ex As Exception
                    Console.Error.WriteLine("distiller: " & ex.Message)
                End Try
                older = seen
                seen = current
                Thread.Sleep(PollMs)
            Loop
            Return 0
        End Function

        Private Function NormalizeFolder(folder As String) As String
            Dim p As String = folder.Replace("\"c, "/"c)
            Do While p.Length > 1 AndAlso p.EndsWith("/")
                p = p.Substring(0, p.Length - 1)
            Loop
            Return p
        End Function

        Private Sub ConvertToPdf(psFile As String, pdfFolder As String)
            Dim name As String = Path.GetFileNameWithoutExtension(psFile)
            Dim pdfFile As String = pdfFolder & "/" & name & ".pdf"
            Dim tmpFile As String = pdfFolder & "/" & name & ".pdf.part"
            Dim logFile As String = pdfFolder & "/" & name & ".log"
            Dim psTarget As String = pdfFolder & "/" & Path.GetFileName(psFile)

            Dim errorText As String = Nothing
            Try
                If File.Exists(tmpFile) Then File.Delete(tmpFile)
                Dim psi As New ProcessStartInfo("ps2pdf", Quote(psFile) & " " & Quote(tmpFile))
                psi.UseShellExecute = False
                psi.RedirectStandardOutput = True
                psi.RedirectStandardError = True
                Using proc As Process = Process.Start(psi)
                    Dim stdoutTask = proc.StandardOutput.ReadToEndAsync()
                    Dim stderrTask = proc.StandardError.ReadToEndAsync()
                    If Not proc.WaitForExit(Ps2PdfTimeoutMs) Then
                        Try
                            proc.Kill()
                        Catch
                        End Try
                        errorText = "ps2pdf did not finish within " & (Ps2PdfTimeoutMs \ 1000) & " seconds."
                    Else
                        proc.WaitForExit()
                        Dim output As String = (stdoutTask.Result & stderrTask.Result).Trim()
                        If proc.ExitCode <> 0 OrElse Not File.Exists(tmpFile) Then
                            errorText = "ps2pdf failed (exit code " & proc.ExitCode & ") for " & psFile & ":" &
                                        Environment.NewLine & output
                        End If
                    End If
                End Using
            Catch ex As Exception
                errorText = "ps2pdf could not be run for " & psFile & ": " & ex.Message
            End Try

            If errorText Is Nothing Then
                File.WriteAllText(logFile, Format(Now, "yyyy-MM-dd HH:mm:ss") & " converted " & psFile &
                                  " to " & pdfFile & " with ps2pdf." & Environment.NewLine)
            Else
                File.WriteAllText(logFile, Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & errorText & Environment.NewLine)
                If File.Exists(tmpFile) Then File.Delete(tmpFile)
            End If

            If File.Exists(psTarget) Then File.Delete(psTarget)
            File.Move(psFile, psTarget)

            If errorText Is Nothing Then
                If File.Exists(pdfFile) Then File.Delete(pdfFile)
                File.Move(tmpFile, pdfFile)
            End If
        End Sub

        ' Quotes one argument for Process.Start's command-line parsing.
        Private Function Quote(arg As String) As String
            Return """" & arg.Replace("\", "\\").Replace("""", "\""") & """"
        End Function

    End Module

End Namespace
