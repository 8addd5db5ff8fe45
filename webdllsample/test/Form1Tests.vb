''' <summary>
''' Drives Form1's buttons on a shown form and checks the bytes that reach the LabelPrinter queue.
''' Click empties the queue and its output file, clicks a button found by control name, then waits
''' for the job and returns the file. ChooseFile must be called before a Click that opens a file
''' dialog, because PerformClick blocks inside that dialog's modal loop until the timer answers it.
''' Each expected job begins with Header.
''' </summary>
Public Class Form1Tests
    Private Const Header As String = "^Q50,0,3" & vbLf & "^S4" & vbLf & "^H10" & vbLf

    Private Shared Function Click(form As Form1, button As String) As String
        LabelPrinter.Clear()
        CType(form.Controls.Find(button, True)(0), Button).PerformClick()
        Return LabelPrinter.Printed()
    End Function

    ''' <summary>Answers the next file dialog with a file, from a timer that its modal loop runs.</summary>
    Private Shared Sub ChooseFile(file As String)
        ' The tick runs from the dialog's own modal loop, so the half-second delay lets the dialog
        ' open first; disposing in the handler makes the timer fire only once.
        Dim timer As New Timer With {.Interval = 500}
        AddHandler timer.Tick, Sub()
                                   timer.Dispose()
                                   ' The most recently opened form is taken to be the file dialog.
                                   Dim dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   dialog.Controls.OfType(Of ComboBox)().First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                   CType(dialog.AcceptButton, Button).PerformClick()
                               End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub SendCommandPrintsTheHeaderThenEachLine()
        Using form As New Form1()
            form.Show()
            form.Controls.Find("RichTextBox1", True)(0).Text = "^L" & vbLf & "AT,10,10,範例" & vbLf & "E"
            ' Every byte of the ANSI text reaches the printer; Mono's ANSI is UTF-8.
            Dim text As String = Encoding.GetEncoding(28591).GetString(Encoding.UTF8.GetBytes("AT,10,10,範例"))
            ' Lines set with vbLf are expected back after Header, each ended by vbCrLf.
            Assert.Equal(Header & "^L" & vbCrLf & text & vbCrLf & "E" & vbCrLf, Click(form, "Button5"))
        End Using
    End Sub

    <Fact>
    Public Sub DownloadImageWithNoIdStoresEachPictureUnderANewName()
        Dim picture As String = Path.Combine(Path.GetTempPath(), "form1.bmp")
        Using bitmap As New Drawing.Bitmap(16, 8)
            bitmap.Save(picture, Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Using form As New Form1()
            form.Show()
            ChooseFile(picture)
            Assert.Contains("~EB,BMP0,", Click(form, "Button10"))
            ChooseFile(picture)
            ' A second download of the same file is expected under the next number, 1.
            Assert.Contains("~EB,BMP1,", Click(form, "Button10"))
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
