''' <summary>The CUPS queue that stubs/setup.sh makes, and the file its jobs land in.</summary>
Module LabelPrinter
    Private ReadOnly Output As String = If(Environment.GetEnvironmentVariable("LABEL_PRINTER_OUTPUT"), "/tmp/labelprinter/LabelPrinter.prn")

    Private Function Run(command As String, arguments As String) As String
        Using process As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Dim text As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return text.Trim()
        End Using
    End Function

    ''' <summary>Cancels the queue's jobs that a failed test left and empties the file.</summary>
    Public Sub Clear()
        Run("cancel", "-a LabelPrinter")
        If File.Exists(Output) Then File.WriteAllBytes(Output, New Byte() {})
    End Sub

    ''' <summary>Waits until the queue holds no job, then returns the file, one char a byte.</summary>
    Public Function Printed() As String
        For i As Integer = 1 To 300
            If Run("lpstat", "-o LabelPrinter") = "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(Output), Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Output)), "")
    End Function
End Module
