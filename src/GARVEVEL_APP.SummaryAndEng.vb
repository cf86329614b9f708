' Builds a thrust-versus-time curve from a slice of dt_T8 and shows it on Chart_ENG and in
' TextBox_ENG_DATA. It also plots or clears the T1 to T8 summary tables on Chart_SUMMARY as their
' checkboxes change, saves a screenshot of the form, and writes the ENG text boxes to a file. The
' fields f_start_position, f_end_position, f_start_time, f_start_value, favg and motor_class are
' read here but never assigned, so they must already describe a valid row range of dt_T8 when
' Button_ENG_T8 is pressed. The usual order is ResetEng, then Button_ENG_T8, then editing the
' header boxes, then Button_Create_ENG, which reads only the text boxes.
Imports System.Text
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One dialog is kept for the life of the form, and its InitialDirectory and Filter are set
    ''' again on every Create ENG click.
    ''' </summary>
    Dim saveFileDialog1 As New SaveFileDialog

    ''' <summary>
    ''' Scratch values shared by the handlers below; each handler resets the one it uses before
    ''' building on it.
    ''' </summary>
    Dim SaveString As String
    Dim temp_string_array() As String
    Dim temp_string As String
    ''' <summary>
    ''' Button_ENG_T8 uses these as its slice of dt_T8: the start row is excluded and the end row is
    ''' included, and every emitted point is offset by f_start_time and f_start_value.
    ''' </summary>
    Dim f_start_position As Integer
    Dim f_start_time As Double
    Dim f_start_value As Double
    Dim f_end_position As Integer
    Dim favg As Double
    Dim motor_class As String
    ''' <summary>
    ''' Reused for each point of the curve, so after a click they hold the last point written.
    ''' </summary>
    Dim x, y As Double


    ''' <summary>
    ''' Button_ENG_T8 treats column 1 as the time axis and columns 2 and 3 as the two measured
    ''' channels.
    ''' </summary>
    Private dt_T8 As New DataTable
    ''' <summary>
    ''' Each summary table is plotted with column 0 as X, rounded to 3 places, and column 1 as Y,
    ''' unrounded.
    ''' </summary>
    Private dt_T1_SUMMARY, dt_T2_SUMMARY, dt_T3_SUMMARY, dt_T4_SUMMARY, dt_T5_SUMMARY As New DataTable
    Private dt_T6_SUMMARY, dt_T7_SUMMARY, dt_T8_SUMMARY As New DataTable

    Friend WithEvents TabPage_ENG As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox_INCREMENTAL_T8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_WAIVER_T8 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_MGR_T8 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox_CHB_T8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHA_T8 As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents CheckBox_T6_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T4_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T2_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T8_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T5_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T3_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T1_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_T7_SUMMARY As System.Windows.Forms.CheckBox
    Friend WithEvents Chart_SUMMARY As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents Chart_ENG As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents TextBox_ENG_NOTES As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_MAN As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_MMO As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_MGR As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_DELAYS As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_LENGTH As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_DIAMETER As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_CODE As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ENG_DATA As System.Windows.Forms.TextBox


#Region "T8 CheckBoxes/Radio Buttons"
    ''' <summary>
    ''' Keeps the two boxes mutually exclusive. Clearing the other box raises its handler, but that
    ''' handler acts only on True, so the two handlers cannot trigger each other in a loop.
    ''' </summary>
    Private Sub CheckBox_WAIVER_T8_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_WAIVER_T8.CheckedChanged
        If CheckBox_WAIVER_T8.Checked = True Then
            CheckBox_INCREMENTAL_T8.Checked = False
        End If
    End Sub
    Private Sub CheckBox_INCREMENTAL_T8_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_INCREMENTAL_T8.CheckedChanged
        If CheckBox_INCREMENTAL_T8.Checked = True Then
            CheckBox_WAIVER_T8.Checked = False
        End If
    End Sub
#End Region

#Region "ENGINE_T8"
    ''' <summary>
    ''' Rebuilds the ENG curve from scratch. ResetEng clears the chart and every header box, and
    ''' then MGR and the code are filled in again.
    ''' </summary>
    Private Sub Button_ENG_T8_Click(sender As System.Object, e As System.EventArgs) Handles Button_ENG_T8.Click

        ResetEng()

        TextBox_ENG_MGR.Text = TextBox_MGR_T8.Text

        ' favg is rounded with the default banker's rounding, so with motor_class "C" an average
        ' of 12.6 gives "C13" and 12.5 gives "C12".
        TextBox_ENG_CODE.Text = motor_class & Math.Round(favg, 0).ToString

        ' Both channel blocks append to this one string. If both boxes are checked, the B points
        ' follow the A points in the text and in the same chart series.
        temp_string = ""

        If CheckBox_CHA_T8.Checked = True Then

            ' Starts one row after f_start_position, so the start row itself is never emitted. If
            ' f_end_position is not greater than f_start_position, no points are added.
            For row_index As Integer = (f_start_position + 1) To f_end_position
                ' Double.Parse uses the current culture, so the cells must be text in that
                ' culture's number format or the click throws.
                x = Double.Parse(CStr(dt_T8.Rows(row_index).Item(1))) - f_start_time
                y = Double.Parse(CStr(dt_T8.Rows(row_index).Item(2))) - f_start_value
                ' Each coordinate is rounded to 3 places, so 0.12345 becomes 0.123.
                x = (Math.Round(x, 3))
                y = (Math.Round(y, 3))
                temp_string = temp_string & x.ToString & " " & y.ToString & vbCrLf
                Chart_ENG.Series("ENG").Points.AddXY(x, y)
                Chart_ENG.Series("ENG").ToolTip = "#VALX : #VALY"
            Next

            ' When the last raw reading, not offset by f_start_value, is not 0 after rounding, a
            ' closing point with thrust 0 is placed one sample interval after the end. For
            ' example, start time 1.000, end 2.500 and previous 2.490 give x = 1.5 + 0.01 = 1.51.
            ' This point goes only into the text, not the chart, and it needs f_end_position of at
            ' least 1.
            If Math.Round(Double.Parse(CStr(dt_T8.Rows(f_end_position).Item(2))), 3) <> 0 Then
                x = Math.Round(Double.Parse(CStr(dt_T8.Rows(f_end_position).Item(1))) - Double.Parse(CStr(dt_T8.Rows(f_start_position).Item(1))), 3) + Math.Round(Double.Parse(CStr(dt_T8.Rows(f_end_position).Item(1))) - Double.Parse(CStr(dt_T8.Rows(f_end_position - 1).Item(1))), 3)
                y = 0
                temp_string = temp_string & x.ToString & " " & y.ToString & vbCrLf
            End If

            TextBox_ENG_DATA.Text = temp_string

            ' Brings the ENG tab forward so the result is visible. This happens only when a
            ' channel box is checked; otherwise the click leaves just the reset boxes, MGR and the
            ' code.
            TabControl1.SelectedTab = TabPage_ENG

        End If

        ' Same steps as channel A, but reading column 3.
        If CheckBox_CHB_T8.Checked = True Then

            For row_index As Integer = (f_start_position + 1) To f_end_position
                x = Double.Parse(CStr(dt_T8.Rows(row_index).Item(1))) - f_start_time
                y = Double.Parse(CStr(dt_T8.Rows(row_index).Item(3))) - f_start_value
                x = (Math.Round(x, 3))
                y = (Math.Round(y, 3))
                temp_string = temp_string & x.ToString & " " & y.ToString & vbCrLf
                Chart_ENG.Series("ENG").Points.AddXY(x, y)
                Chart_ENG.Series("ENG").ToolTip = "#VALX : #VALY"
            Next

            ' Same closing-point rule as channel A, tested on column 3.
            If Math.Round(Double.Parse(CStr(dt_T8.Rows(f_end_position).Item(3))), 3) <> 0 Then
                x = Math.Round(Double.Parse(CStr(dt_T8.Rows(f_end_position).Item(1))) - Double.Parse(CStr(dt_T8.Rows(f_start_position).Item(1))), 3) + Math.Round(Double.Parse(CStr(dt_T8.Rows(f_end_position).Item(1))) - Double.Parse(CStr(dt_T8.Rows(f_end_position - 1).Item(1))), 3)
                y = 0
                temp_string = temp_string & x.ToString & " " & y.ToString & vbCrLf
            End If

            TextBox_ENG_DATA.Text = temp_string

            TabControl1.SelectedTab = TabPage_ENG

        End If

    End Sub
#End Region

#Region "T1-T7 Summary Checkboxes"
    ''' <summary>
    ''' Checking the box appends every row of the table to the series, and unchecking clears it, so
    ''' each check redraws from an empty series. An empty table adds no points. The tooltip is set
    ''' again on each point but keeps the same value.
    ''' </summary>
    Private Sub CheckBox_T1_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T1_SUMMARY.CheckedChanged
        If CheckBox_T1_SUMMARY.Checked = True Then
            For i = 0 To dt_T1_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T1_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T1_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T1_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T1_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T1_SUMMARY").Points.Clear()
        End If
    End Sub
    ''' <summary>
    ''' The T2 to T7 handlers repeat the T1 pattern, each with its own table and series name.
    ''' </summary>
    Private Sub CheckBox_T2_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T2_SUMMARY.CheckedChanged
        If CheckBox_T2_SUMMARY.Checked = True Then
            For i = 0 To dt_T2_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T2_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T2_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T2_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T2_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T2_SUMMARY").Points.Clear()
        End If
    End Sub
    Private Sub CheckBox_T3_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T3_SUMMARY.CheckedChanged
        If CheckBox_T3_SUMMARY.Checked = True Then
            For i = 0 To dt_T3_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T3_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T3_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T3_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T3_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T3_SUMMARY").Points.Clear()
        End If
    End Sub
    Private Sub CheckBox_T4_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T4_SUMMARY.CheckedChanged
        If CheckBox_T4_SUMMARY.Checked = True Then
            For i = 0 To dt_T4_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T4_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T4_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T4_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T4_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T4_SUMMARY").Points.Clear()
        End If
    End Sub
    Private Sub CheckBox_T5_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T5_SUMMARY.CheckedChanged
        If CheckBox_T5_SUMMARY.Checked = True Then
            For i = 0 To dt_T5_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T5_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T5_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T5_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T5_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T5_SUMMARY").Points.Clear()
        End If
    End Sub
    Private Sub CheckBox_T6_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T6_SUMMARY.CheckedChanged
        If CheckBox_T6_SUMMARY.Checked = True Then
            For i = 0 To dt_T6_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T6_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T6_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T6_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T6_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T6_SUMMARY").Points.Clear()
        End If
    End Sub
    Private Sub CheckBox_T7_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T7_SUMMARY.CheckedChanged
        If CheckBox_T7_SUMMARY.Checked = True Then
            For i = 0 To dt_T7_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T7_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T7_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T7_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T7_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T7_SUMMARY").Points.Clear()
        End If
    End Sub
#End Region

#Region "T8_SUMMARY Checkbox"
    ''' <summary>
    ''' Same pattern as T1 to T7, for dt_T8_SUMMARY and the T8_SUMMARY series.
    ''' </summary>
    Private Sub CheckBox_T8_SUMMARY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_T8_SUMMARY.CheckedChanged
        If CheckBox_T8_SUMMARY.Checked = True Then
            For i = 0 To dt_T8_SUMMARY.Rows.Count - 1
                Chart_SUMMARY.Series("T8_SUMMARY").Points.AddXY(Math.Round(Double.Parse(CStr(dt_T8_SUMMARY.Rows(i).Item(0))), 3), Double.Parse(CStr(dt_T8_SUMMARY.Rows(i).Item(1))))
                Chart_SUMMARY.Series("T8_SUMMARY").ToolTip = "#VALX : #VALY"
            Next
        Else
            Chart_SUMMARY.Series("T8_SUMMARY").Points.Clear()
        End If
    End Sub
#End Region

#Region "IMG Button"
    ''' <summary>
    ''' Saves a PNG of the form's screen area to the working directory, then opens that folder.
    ''' </summary>
    Private Sub Button_IMG_SUMMARY_Click(sender As System.Object, e As System.EventArgs) Handles Button_IMG_SUMMARY.Click
        Dim bmp As New Bitmap(Me.Width, Me.Height,
                       System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmp)
        ' Copies screen pixels at the form's location rather than drawing the form, so any window
        ' lying on top of it is captured as well.
        g.CopyFromScreen(Me.Location.X, Me.Location.Y, 0, 0, Me.Size, CopyPixelOperation.SourceCopy)
        ' The name parts are not zero-padded, so month 3 gives "_3_" rather than "_03_". Two
        ' clicks within the same second produce the same name.
        bmp.Save(Directory.GetCurrentDirectory() & Path.DirectorySeparatorChar & "GLCD_THRUST_STAND_SUMMARY_" & Date.Now.Year & "_" & Date.Now.Month & "_" & Date.Now.Day & "_" & Date.Now.Hour & "_" & Date.Now.Minute & "_" & Date.Now.Second & ".png", System.Drawing.Imaging.ImageFormat.Png)
        ' The Graphics object and the bitmap are disposed only after Save, because Save still
        ' needs the bitmap.
        g.Dispose()
        bmp.Dispose()
        ' Opens Explorer at the same directory that the PNG was written to.
        System.Diagnostics.Process.Start("explorer.exe", Directory.GetCurrentDirectory())
    End Sub
#End Region

#Region "ENG CREATION"

    ''' <summary>
    ''' Clears the chart and all ENG boxes. Delays is reset to 100 and the manufacturer to GARVEVEL,
    ''' and the other boxes are left empty.
    ''' </summary>
    Public Sub ResetEng()
        Chart_ENG.Series("ENG").Points.Clear()
        TextBox_ENG_DATA.Text = "" 'textbox_ENG_data - Thrust vs Time (seconds) data 
        TextBox_ENG_CODE.Text = "" 'textbox_ENG_code - Thrust Class [A/B/C etc] and the Average Thrust
        TextBox_ENG_DIAMETER.Text = "" 'textbox_ENG_diameter - "Diameter of rocket in mm" - ENG file required input
        TextBox_ENG_LENGTH.Text = "" 'textbox_ENG_Length - "Length of rocket in mm" - ENG file required input
        TextBox_ENG_DELAYS.Text = "100" 'textbox_ENG_Delays - "Delays in seconds before 'ejection charge' if present" - ENG file required input, 100 max
        TextBox_ENG_MGR.Text = "" 'textbox_ENG_mgr - "Gross mass of rocket in kg" - ENG file required input
        TextBox_ENG_MMO.Text = "" 'textbox_ENG_MMO - "Motor Mass in kg" - ENG file required input
        TextBox_ENG_MAN.Text = "GARVEVEL" 'textbox_ENG_Man - "Manufacturer" - ENG file required input
        TextBox_ENG_NOTES.Text = "" 'TextBox_ENG_NOTES - Notes to be included in the ENG file
    End Sub

    ''' <summary>
    ''' Gives the user a manual reset that is the same one Button_ENG_T8 performs first.
    ''' </summary>
    Private Sub Button_Reset_ENG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Reset_ENG.Click
        ResetEng()
    End Sub

    Private Sub Button_Create_ENG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Create_ENG.Click

        ' CreateDirectory does nothing if the ENGINES folder already exists, so this is safe to
        ' repeat on every click.
        Directory.CreateDirectory(Directory.GetCurrentDirectory() & "\ENGINES")

        saveFileDialog1.InitialDirectory = Directory.GetCurrentDirectory() & "\ENGINES"

        saveFileDialog1.Filter = "ENG Files (*.eng*)|*.eng"

        ' Both masses are divided by 1000 in the engine line, so a box without a number stops here,
        ' before a file is chosen and opened.
        If Not IsNumeric(TextBox_ENG_MGR.Text) Or Not IsNumeric(TextBox_ENG_MMO.Text) Then
            MsgBox("MGR AND MOTOR MASS MUST BE NUMBERS", MsgBoxStyle.Exclamation, "ERROR")
            Exit Sub
        End If

        ' Cancelling the dialog writes nothing, and no writer is opened.
        If saveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The append flag is True, so choosing an existing file adds a second engine after its
            ' contents instead of replacing them. The text is encoded as Windows-1252.
            sw = My.Computer.FileSystem.OpenTextFileWriter(saveFileDialog1.FileName, True, Encoding.GetEncoding("Windows-1252"))


            '####SAVE THE NOTES, if present - if not then just a blank line' - ie ";"


            SaveString = "" 'resets the string
            ' The file always starts with a bare ";" line, even when there are no notes.
            temp_string_array = New String() {} 'resets the array
            SaveString = ";" 'this is required to denote that the following data is a comment
            sw.WriteLine(SaveString) 'this writes to the ENG file
            temp_string_array = TextBox_ENG_NOTES.Lines 'adds the contents of textbox_ENG_Notes to the array
            ' Each non-blank notes line gets a ";" prefix, and blank lines are dropped. When the
            ' box is empty, Lines has no elements and UBound is -1, so the loop body never runs.
            For i = 0 To UBound(temp_string_array) 'reads each text file line from the array, then will write it to the file
                If temp_string_array(i) = "" Then
                    'don't do anything actually
                Else
                    SaveString = ";" & temp_string_array(i)
                    sw.WriteLine(SaveString) 'each line is proceeded by a ";" to denote that the line is a comment
                End If
            Next i

            '####SAVE THE ENGINE'S CORE DATA 
            SaveString = TextBox_ENG_CODE.Text & " " & TextBox_ENG_DIAMETER.Text & " " & TextBox_ENG_LENGTH.Text & " " & TextBox_ENG_DELAYS.Text & " " & (CDbl(TextBox_ENG_MGR.Text) / 1000).ToString & " " & (CDbl(TextBox_ENG_MMO.Text) / 1000).ToString & " " & TextBox_ENG_MAN.Text
            ' Fields are joined by single spaces, so a value containing a space adds a field. Both
            ' masses are divided by 1000, e.g. 120 becomes 0.12.
            sw.WriteLine(SaveString)
            '#SAVE THE ENGINE's Thrust vs Time data
            temp_string_array = New String() {} 'resets the array
            ' The data lines are copied as they are, without checks, so anything typed into
            ' TextBox_ENG_DATA ends up in the file.
            temp_string_array = TextBox_ENG_DATA.Lines 'adds the contents of textbox_ENG_data to the array

            ' Blank lines are skipped here as well, so the data block never contains empty lines.
            For i = 0 To UBound(temp_string_array) 'reads each text file line from the array, then will write it to the file
                If temp_string_array(i) = "" Then
                    'don't do anything actually
                Else
                    SaveString = temp_string_array(i)
                    sw.WriteLine(SaveString)
                End If
            Next i

            '####WRITE THE END OF ENG FILE COMMENT SYMBOL
            SaveString = ";"
            ' Ends the engine with a bare ";" line, matching the comment line at the start.
            sw.WriteLine(SaveString)

            ' Closing the writer flushes the text to the file.
            sw.Close()

        End If

    End Sub
#End Region

    Public Delegate Sub SetTextCallback(ByVal text As String)

End Class
