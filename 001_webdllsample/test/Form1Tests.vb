Public Class Form1Tests
    Private Const Header As String = "^Q50,0,3" & vbLf & "^S4" & vbLf & "^H10" & vbLf

    Private Shared Function Click(form As Form1, button As String) As String
        LabelPrinter.Clear()
        CType(form.Controls.Find(button, True)(0), Button).PerformClick()
        Return LabelPrinter.Printed()
    End Function

    <Fact>
    Public Sub SendCommandPrintsTheHeaderThenEachLine()
        Using form As New Form1()
            form.Show()
            form.Controls.Find("RichTextBox1", True)(0).Text = "^L" & vbLf & "AT,10,10,範例" & vbLf & "E"
            ' Every byte of the ANSI text reaches the printer; Mono's ANSI is UTF-8.
            Dim text As String = Encoding.GetEncoding(28591).GetString(Encoding.UTF8.GetBytes("AT,10,10,範例"))
            Assert.Equal(Header & "^L" & vbCrLf & text & vbCrLf & "E" & vbCrLf, Click(form, "Button5"))
        End Using
    End Sub

    <Fact>
    Public Sub EcTextOutPrintsTheTextBoxAsABitmap()
        Using form As New Form1()
            form.Show()
            Dim printed As String = Click(form, "Button8")
            Assert.StartsWith(Header & "^W100" & vbCrLf & "^L" & vbCrLf & "Q100,100,", printed)
            Assert.EndsWith(vbCrLf & "E" & vbCrLf, printed)
        End Using
    End Sub
End Class
