''' <summary>The CUPS queue that stubs/setup.sh makes, and the file its jobs land in.</summary>
Module LabelPrinter
    Private ReadOnly Output As String = If(Environment.GetEnvironmentVariable("LABEL_PRINTER_OUTPUT"), "/tmp/labelprinter/LabelPrinter.prn")

    Public Sub Clear()
        If File.Exists(Output) Then File.WriteAllBytes(Output, New Byte() {})
    End Sub

    ''' <summary>Waits until the queue holds no job, then returns the file, one char a byte.</summary>
    Public Function Printed() As String
        For i As Integer = 1 To 300
            Dim lpstat As Process = Process.Start(New ProcessStartInfo("lpstat", "-o LabelPrinter") With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Dim waiting As String = lpstat.StandardOutput.ReadToEnd()
            lpstat.WaitForExit()
            If waiting = "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(Output), Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Output)), "")
    End Function
End Module
