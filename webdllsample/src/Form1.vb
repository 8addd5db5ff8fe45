' Windows form that drives a label printer through an EZWeb.GodexPrinter object. On load it fills
' lists of installed printers, darkness values and speed values. Most button clicks then open the
' chosen printer's port, start a job from the form's label length, darkness and speed, and send
' text, an image, raw command lines, or a stored picture or font. They finish by ending the job
' and closing the port, in that order. Each handler that talks to the printer creates its own
' printer object, so nothing stays open between clicks; the only state kept across clicks is the
' two naming counters.
Imports System.Drawing.Printing

Public Class Form1
    ''' <summary>
    ''' Counter for auto-named pictures in Button7 and Button10. It grows by one per stored picture
    ''' and is not reset while the form is open.
    ''' </summary>
    Dim pictureCount As Integer
    ''' <summary>
    ''' Counter for font names in Button9.
    ''' </summary>
    Dim fontCount As Integer
    Dim c As Integer

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.Items.Clear()
        Dim i As Integer = 0
        'fill combo box prinetr list
        Do While i <= PrinterSettings.InstalledPrinters.Count - 1
            Dim sPrinterName As String = PrinterSettings.InstalledPrinters(i)
            ComboBox1.Items.Add(sPrinterName)
            i = i + 1
        Loop
        ' Darkness choices run from "2" to "19", so index 8 chosen below is the text "10".
        For darkness As Integer = 2 To 19
            cbDarkness.Items.Add(darkness.ToString())
        Next

        ' Speed choices run from "2" to "6", so index 2 chosen below is the text "4".
        For speed As Integer = 2 To 6
            cbSpeed.Items.Add(speed.ToString())
        Next
        OpenFileDialog1.Filter = "BMP|*.bmp|JPEG|*.jpg|PCX|*.pcx"


        Rotation1.SelectedIndex = 0
        ' The first installed printer becomes the default, and its name is what openport receives
        ' through ComboBox1.Text.
        ComboBox1.SelectedIndex = 0
        cbDarkness.SelectedIndex = 8
        cbSpeed.SelectedIndex = 2
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim oPrinter As New EZWeb.GodexPrinter
        ' A cancelled dialog leaves the printer untouched, because the port is opened only in the
        ' Else branch.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
        Else
            ' The handlers read darkness and speed back as text and parse them, so they depend on
            ' the lists holding only whole-number strings.
            oPrinter.openport(ComboBox1.Text)
            oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)

            ' Call this function to open electronic JAM 
            oPrinter.sendcommand("^L" & vbCrLf)
            ' The image goes between the "^L" line and the closing "E" line, which together wrap
            ' the printed label.
            oPrinter.putimage(10, 80, OpenFileDialog1.FileName, 0)
            oPrinter.sendcommand(vbCrLf & "E" & vbCrLf)
            oPrinter.endjob()
            oPrinter.closeport()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Only a command box of three lines or more has a third line to show.
        If RichTextBox1.Lines.Length > 2 Then Button2.Text = RichTextBox1.Lines.GetValue(2)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim oPrinter As New EZWeb.GodexPrinter

        Dim sFontName As String
        oPrinter.openport(ComboBox1.Text)
        oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)
        oPrinter.sendcommand("^W100" & vbCrLf)
        oPrinter.sendcommand("^L" & vbCrLf)
        ' The three style options go to ecTextOutFine as 1 when checked and 0 when not.
        Dim underlined, strikeout, italic As Integer

        If (Italic1.Checked) Then
            italic = 1
        Else
            italic = 0
        End If
        If (Strikeout1.Checked) Then
            strikeout = 1
        Else
            strikeout = 0
        End If
        If (Underlined1.Checked) Then
            underlined = 1
        Else
            underlined = 0
        End If
        sFontName = TextBox1.Font.Name
        ' Rotation1 accepts typed text, so Integer.Parse throws on anything but a whole number.
        oPrinter.ecTextOutFine(Convert.ToInt32(eTextX.Value), Convert.ToInt32(eTextY.Value), Convert.ToInt32(eTextHeight.Value), sFontName, TextBox1.Text, Convert.ToInt32(eTextWidth.Value), 400, Integer.Parse(Rotation1.Text), italic, underlined, strikeout, 1)
        oPrinter.sendcommand(vbCrLf & "E" & vbCrLf)
        oPrinter.endjob()
        oPrinter.closeport()
    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim oPrinter As New EZWeb.GodexPrinter
        oPrinter.openport(ComboBox1.Text)
        oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)
        ' Each line of the command box goes out as its own command with CRLF added. No "^L" or "E"
        ' is added here, so the box must hold the full label commands.
        For i As Integer = 0 To RichTextBox1.Lines.Length - 1

            oPrinter.sendcommand((RichTextBox1.Lines.GetValue(i) + vbCrLf))
        Next
        oPrinter.endjob()
        oPrinter.closeport()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim oPrinter As New EZWeb.GodexPrinter

        Dim sFontName As String
        oPrinter.openport(ComboBox1.Text)
        oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)
        oPrinter.sendcommand("^W100" & vbCrLf)
        oPrinter.sendcommand("^L" & vbCrLf)
        Dim underlined, strikeout, italic As Integer

        If (Italic1.Checked) Then
            italic = 1
        Else
            italic = 0
        End If
        If (Strikeout1.Checked) Then
            strikeout = 1
        Else
            strikeout = 0
        End If
        If (Underlined1.Checked) Then
            underlined = 1
        Else
            underlined = 0
        End If
        ' Unlike Button3 and Button8, this handler always uses the fixed font name "Arial" and
        ' ignores TextBox1's font.
        sFontName = "Arial"
        oPrinter.ecTextOutR(Convert.ToInt32(eTextX.Value), Convert.ToInt32(eTextY.Value), Convert.ToInt32(eTextHeight.Value), sFontName, TextBox1.Text, Convert.ToInt32(eTextWidth.Value), 400, Integer.Parse(Rotation1.Text))
        oPrinter.sendcommand(vbCrLf & "E" & vbCrLf)
        oPrinter.endjob()
        oPrinter.closeport()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim oPrinter As New EZWeb.GodexPrinter
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
        Else
            oPrinter.openport(ComboBox1.Text)
            oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)
            ' A typed ID names the stored picture; otherwise the name comes from the counter, so
            ' the first unnamed picture is "BMP0", the next "BMP1".
            If (txtPictureID.Text <> "") Then
                oPrinter.extloadimage(OpenFileDialog1.FileName, txtPictureID.Text, "BMP")
            Else
                oPrinter.extloadimage(OpenFileDialog1.FileName, "BMP" + pictureCount.ToString(), "BMP")
            End If
            ' The counter grows even when a typed ID was used, so unnamed names can skip numbers.
            pictureCount = pictureCount + 1
            oPrinter.endjob()
            oPrinter.closeport()
        End If
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim oPrinter As New EZWeb.GodexPrinter

        Dim sFontName As String
        oPrinter.openport(ComboBox1.Text)
        oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)
        oPrinter.sendcommand("^W100" & vbCrLf)
        oPrinter.sendcommand("^L" & vbCrLf)

        sFontName = TextBox1.Font.Name
        ' This is the shortest text call: it passes no width, rotation or style flags.
        oPrinter.ecTextOut(Convert.ToInt32(eTextX.Value), Convert.ToInt32(eTextY.Value), Convert.ToInt32(eTextHeight.Value), sFontName, TextBox1.Text)
        oPrinter.sendcommand(vbCrLf & "E" & vbCrLf)
        oPrinter.endjob()
        oPrinter.closeport()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim oPrinter As New EZWeb.GodexPrinter

        Dim sFontName As String
        ' The counter grows before use, so the first downloaded font is named "Font1".
        fontCount = fontCount + 1
        oPrinter.openport(ComboBox1.Text)
        oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)

        sFontName = TextBox1.Font.Name
        ' Only height, width and rotation come from the form; the text is stored under the counter
        ' name and not printed in this job.
        oPrinter.ecTextDownload(Convert.ToInt32(eTextHeight.Value), sFontName, TextBox1.Text, Convert.ToInt32(eTextWidth.Value), 400, Integer.Parse(Rotation1.Text), "Font" + fontCount.ToString())
        oPrinter.endjob()
        oPrinter.closeport()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim oPrinter As New EZWeb.GodexPrinter
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
        Else
            oPrinter.openport(ComboBox1.Text)
            oPrinter.beginjob(Integer.Parse(txtLabelLength.Text), Integer.Parse(cbDarkness.Text), Integer.Parse(cbSpeed.Text), 2, 3, 3)
            ' With a typed ID such as "LOGO", the same file is stored four times at 0, 90, 180 and
            ' 270 degrees, as "LOGO0", "LOGO90", "LOGO180" and "LOGO270".
            If (txtPictureID.Text <> "") Then
                oPrinter.downloadimage(OpenFileDialog1.FileName, 0, txtPictureID.Text + "0")
                oPrinter.downloadimage(OpenFileDialog1.FileName, 90, txtPictureID.Text + "90")
                oPrinter.downloadimage(OpenFileDialog1.FileName, 180, txtPictureID.Text + "180")
                oPrinter.downloadimage(OpenFileDialog1.FileName, 270, txtPictureID.Text + "270")
            Else
                ' Named from Button7's counter, so no stored picture replaces another.
                oPrinter.extloadimage(OpenFileDialog1.FileName, "BMP" + pictureCount.ToString(), "BMP")
                ' Only this branch advances the counter; the four rotated copies leave it
                ' unchanged.
                pictureCount = pictureCount + 1
            End If

            oPrinter.endjob()
            oPrinter.closeport()
        End If
    End Sub

    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim oPrinter As New EZWeb.GodexPrinter
        ' This handler opens the port without beginjob or endjob, only to read and show the job
        ' count.
        oPrinter.openport(ComboBox1.Text)
        MessageBox.Show(oPrinter.getjobcount.ToString)
        oPrinter.closeport()
    End Sub
End Class
