' Runs the control buttons of a load-cell test stand form, talking to the device through two-byte
' HID writes. Each command goes out the same way: BufferOut(0) is zero, BufferOut(1) holds a
' command code, and hidWriteEx sends them to the VendorID1/ProductID1 device.
' Button_GLCD_THRUST_STAND's green back colour is the gate that every device command except STOP
' and the calibration steps checks first. Apply starts a download, real-time run, format or
' calibration. Calibration then chains through four checkboxes (OFFSET, TARE, GROSS, NET), each
' revealing the next. The other handlers save or load text data files, take a screenshot, clear or
' reset shared state (dt, sw, counter, info_ok, the per-chart min/max trackers), and toggle chart
' grids and channel areas.
Imports System.Text
Imports System.IO
Imports System.IO.Ports


Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Calibration weight parsed from TextBox_CAL_WEIGHT by the NET step; only its low byte reaches
    ''' the device.
    ''' </summary>
    Dim weight As Integer

    ''' <summary>
    ''' Toggles between starting and stopping a device operation. The button caption ("APPLY" or
    ''' "STOP") is the state that picks the branch. While APPLY shows, the blocks are tried in turn
    ''' (download, real-time, format, calibration), and the first whose mode control is selected
    ''' runs and leaves.
    ''' </summary>
    Private Sub Button_Apply_Click(sender As System.Object, e As System.EventArgs) Handles Button_Apply.Click
        ' Stopping sends &HFE whatever mode was running, clears apply_button and drops the mode
        ' back to off-line.
        If Button_Apply.Text = "STOP" Then
            apply_button = 0
            BufferOut(0) = &H0       'dummy byte for HID interface
            BufferOut(1) = &HFE      'STOP button code
            hidWriteEx(VendorID1, ProductID1, BufferOut(0))
            Button_Apply.Text = "APPLY"
            ' sw is the temp.log writer opened by the real-time branch below.
            sw.Close()
            RadioButton_Off_Line.Checked = True
        Else
            ' Download needs the connected (green) state, the download mode and a memory checkbox.
            If Button_GLCD_THRUST_STAND.BackColor = Color.Green Then
                If RadioButton_DL_Data.Checked = True Then
                    ' MEM1 is tested before MEM2 and MEM3, so if several are ticked the lowest
                    ' wins; codes &H2, &H3 and &H4 select memory 1, 2 and 3.
                    If CheckBox_DL_MEM1.Checked = True Then
                        Button_Apply.Text = "STOP"
                        apply_button = 1
                        BufferOut(0) = &H0
                        BufferOut(1) = &H2
                        hidWriteEx(VendorID1, ProductID1, BufferOut(0))
                        Exit Sub
                    ElseIf CheckBox_DL_MEM2.Checked = True Then
                        Button_Apply.Text = "STOP"
                        apply_button = 1
                        BufferOut(0) = &H0
                        BufferOut(1) = &H3
                        hidWriteEx(VendorID1, ProductID1, BufferOut(0))
                        Exit Sub
                    ElseIf CheckBox_DL_MEM3.Checked = True Then
                        Button_Apply.Text = "STOP"
                        apply_button = 1
                        BufferOut(0) = &H0
                        BufferOut(1) = &H4
                        hidWriteEx(VendorID1, ProductID1, BufferOut(0))
                        Exit Sub
                    End If
                End If
            End If

            ' Real-time mode sends &H5 and opens temp.log. The caption turns to STOP before the
            ' file is tried, so a failed open still leaves a STOP to press.
            If Button_GLCD_THRUST_STAND.BackColor = Color.Green Then
                If RadioButton_Real_Time.Checked = True Then
                    'point to highlight indicators stop, for download and real-time
                    Button_Apply.Text = "STOP"
                    apply_button = 1
                    BufferOut(0) = &H0
                    BufferOut(1) = &H5
                    hidWriteEx(VendorID1, ProductID1, BufferOut(0))
                    Try
                        ' The True argument appends, so successive real-time runs pile into the
                        ' same temp.log in the working folder.
                        sw = My.Computer.FileSystem.OpenTextFileWriter(Directory.GetCurrentDirectory & "\temp.log", True)   'open text file for appending
                    Catch ex As Exception
                        MsgBox("THE temp.log FILE CAN NOT BE OPENED.", MsgBoxStyle.OkOnly, "TEMP.LOG")
                    End Try
                    Exit Sub
                End If
            End If

            ' Format (&H1) is sent only after the user answers Yes; No leaves without any write.
            ' Format leaves the caption at APPLY, unlike download and real-time.
            If Button_GLCD_THRUST_STAND.BackColor = Color.Green Then
                If RadioButton_FORMAT.Checked = True Then
                    If MsgBox("ATTENTION ALL MEMORY DATA WILL BE DELETED", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "FORMAT") = MsgBoxResult.Yes Then
                        apply_button = 1
                        BufferOut(0) = &H0
                        BufferOut(1) = &H1
                        hidWriteEx(VendorID1, ProductID1, BufferOut(0))
                        ' The wait cursor is set around the modal Form_MSG, so it stays until that
                        ' dialog is closed.
                        Cursor.Current = Cursors.WaitCursor
                        Form_MSG.StartPosition = FormStartPosition.CenterParent
                        Form_MSG.ShowDialog()
                        Form_MSG.BringToFront()
                        Cursor.Current = Cursors.Default
                    Else
                        Exit Sub
                    End If
                    Exit Sub
                End If
            End If

            If Button_GLCD_THRUST_STAND.BackColor = Color.Green Then
                ' Calibration sends nothing here. It hides all four step checkboxes, their
                ' indicator ovals and the weight box, then shows only OFFSET with a red oval. Red
                ' marks a step not yet done; each step's handler turns its own oval green.
                If RadioButton_CALIBRATION.Checked = True Then
                    CheckBox_OFFSET.Visible = False
                    CheckBox_TARE.Visible = False
                    CheckBox_GROSS.Visible = False
                    CheckBox_NET.Visible = False
                    TextBox_CAL_WEIGHT.Visible = False
                    OvalShape1.Visible = False
                    OvalShape2.Visible = False
                    OvalShape3.Visible = False
                    OvalShape4.Visible = False
                    Button_Apply.Text = "STOP"
                    ' Unticking OFFSET before showing it means the user's next tick is a real
                    ' change, so CheckBox_OFFSET_CheckedChanged fires and sends &H6.
                    CheckBox_OFFSET.Checked = False                 'force checkboxes to false in order to trigger change event even if checkboxes are checked last
                    CheckBox_OFFSET.Visible = True
                    OvalShape1.BackColor = Color.Red
                    OvalShape1.Visible = True
                Else
                End If
            Else

            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds the whole file in SaveString and writes it only if the save dialog returns OK. Order:
    ''' fixed comment header, each notes line prefixed with an apostrophe, the CH_Coef and Info
    ''' lines, the filtered data rows, then an end marker. Every header and note line starts with an
    ''' apostrophe, which Button_Open_Click skips on reading.
    ''' </summary>
    Private Sub Button_Save_Click(sender As System.Object, e As System.EventArgs) Handles Button_Save.Click
        ' The header is fixed text; every line begins with an apostrophe so the loader treats it
        ' as a comment.
        SaveString = "'*****************************************************************************" & vbCrLf &
                 "'**************************** GARVEVEL APP v.1.00 ***************************" & vbCrLf &
                 "'                                                                           **" & vbCrLf &
                 "'    GARVEVEL APP - SMALL THRUST STAND J/R                                 **" & vbCrLf &
                 "'    Copyright (C) <2014>  <JOHN SAMPLE>" & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "'" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "'    This program is free software: you can redistribute it and/or modify   **" & vbCrLf &
                 "'    it under the terms of the GNU General Public License as published by   **" & vbCrLf &
                 "'    the Free Software Foundation, either version 3 of the License, or      **" & vbCrLf &
                 "'    (at your option) any later version." & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "'" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "'    This program is distributed in the hope that it will be useful,        **" & vbCrLf &
                 "'    but WITHOUT ANY WARRANTY; without even the implied warranty of         **" & vbCrLf &
                 "'    MERCHANTABILITY or FITNESS FOR A PARTICULAR PURPOSE.  See the          **" & vbCrLf &
                 "'    GNU General Public License for more details.                           **" & vbCrLf &
                 "'" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "'    You should have received a copy of the GNU General Public License      **" & vbCrLf &
                 "'    along with this program.  If not, see <http://www.gnu.org/licenses/>.  **" & vbCrLf &
                 "'" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "' JOHN SAMPLE" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "' owner@vendor.example " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & " " & vbTab & "    **" & vbCrLf &
                 "' www.vendor.example " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "' www.blog.vendor.example " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "    **" & vbCrLf &
                 "'*****************************************************************************" & vbCrLf &
                 "'*****************************************************************************" & vbCrLf &
                 "'" & vbCrLf &
                 "'" & vbCrLf &
                 "'*****************************************************************************" & vbCrLf &
                 "'*********************************** DEVICE **********************************" & vbCrLf &
                 "'SMALL THRUST STAND" & vbCrLf &
                 "'*****************************************************************************" & vbCrLf &
                 "'*********************************** INPUT DATA ******************************" & vbCrLf

        temp_string_array = TextBox_Notes.Lines
        ' Every line of the notes box is written. The input lines below stop at UBound - 1,
        ' because the input box always ends with a line break.
        For i = 0 To UBound(temp_string_array)
            SaveString = SaveString & "'" & temp_string_array(i) & vbCrLf                 'adding notes
        Next

        ' Fields are separated by and ended with semicolons, e.g. coefficients 1, 2, 3, 4 give
        ' "CH_Coef;1;2;3;4;".
        SaveString = SaveString & "CH_Coef;" & TextBox_CoefA.Text & ";" & TextBox_CoefB.Text & ";" & TextBox_CoefC.Text & ";" & TextBox_CoefT.Text & ";" & vbCrLf            'adding channel coeff.
        SaveString = SaveString & "Info;" & TextBox_Name.Text & ";" & TextBox_Test_Number.Text & ";" & TextBox_Mgr.Text & ";" & TextBox_Tiggering_port.Text & ";" & vbCrLf

        ' Apostrophe lines in the input box are skipped, and so are the first two non-comment
        ' lines, because counter only passes 1 after two of them. Example: lines "'x", "A", "B",
        ' "C", "" give counter 0 at A, 1 at B and 2 at C, so only C is written.
        temp_string_array = TextBox_Input.Lines
        ' counter is a shared field, also reset by Open, Clear and Reset, and is reused here as a
        ' local tally.
        counter = 0
        For i = 0 To UBound(temp_string_array) - 1 'Selecting only data lines
            If Strings.Left(temp_string_array(i), 1) <> "'" Then
                If counter > 1 Then
                    SaveString = SaveString & temp_string_array(i) & vbCrLf                'saving data rows
                End If
                counter = counter + 1
            End If
        Next

        SaveString = SaveString & "'*********************************** END OF DATA *****************************" & vbCrLf &
                                  "'*****************************************************************************"

        ' Both dialogs start in the working folder, where temp.log and screenshots are written
        ' too.
        saveFileDialog1.InitialDirectory = Directory.GetCurrentDirectory()
        saveFileDialog1.Filter = "TXT Files (*.txt*)|*.txt"

        If (saveFileDialog1.ShowDialog() = DialogResult.OK) Then
            ' False overwrites an existing file instead of appending to it.
            My.Computer.FileSystem.WriteAllText(saveFileDialog1.FileName, SaveString, False)
        End If
    End Sub

    ''' <summary>
    ''' Clears loaded and received data without touching the settings boxes, chart series, grid
    ''' options or modes, unlike Button_Reset_Click. It only acts after a Yes.
    ''' </summary>
    Private Sub Button_Clear_Input_output_Click(sender As System.Object, e As System.EventArgs) Handles Button_Clear_Input_output.Click
        If MsgBox("ATTENTION INPUT/OUTPUT DATA WILL BE LOST", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "RESET") = MsgBoxResult.Yes Then
            ' dt is the shared data table filled while data are processed; emptying it drops all
            ' loaded rows.
            dt.Clear()
            TextBox_Output.Clear()                          'clear output
            TextBox_Input.Clear()                           'clear input
            HideLabels()                                    'hide info labels
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            ' Closes the real-time log writer opened by Button_Apply_Click.
            sw.Close()                                      'close temp file
            ' counter and info_ok go back to zero so the next data stream is processed from its
            ' start.
            counter = 0
            info_ok = 0                   'reset info_ok 
            'reset min and max values
            CH2_live_y_min = 10000000000  'y value min chart 2
            CH2_live_y_max = -10000000000 'y value max chart 2
            CH2_live_y_min_abs = 10000000000  'y value min absolute value
            CH2_live_y_max_abs = -10000000000 'y value max absolute value
            '
            CH3_live_y_min = 10000000000  'y value min chart 3
            CH3_live_y_max = -10000000000 'y value max chart 3
            CH3_live_y_min_abs = 10000000000  'y value min absolute value
            CH3_live_y_max_abs = -10000000000 'y value max absolute value
            '
            CH4_live_y_min = 10000000000  'y value min chart 4
            CH4_live_y_max = -10000000000 'y value max chart 4
            CH4_live_y_min_abs = 10000000000  'y value min absolute value
            CH4_live_y_max_abs = -10000000000 'y value max absolute value
            '
            CH5_live_y_min = 10000000000  'y value min chart 5
            CH5_live_y_max = -10000000000 'y value max chart 5
            CH5_live_y_min_abs = 10000000000  'y value min absolute value
            CH5_live_y_max_abs = -10000000000 'y value max absolute value
        Else

        End If
    End Sub


    ''' <summary>
    ''' Loads a saved text file by replaying it through the live-data path. Each non-comment,
    ''' non-blank line is turned into ASCII bytes in TempBuffer and passed to PortDataReceived, the
    ''' same hand-off used for device input.
    ''' </summary>
    Private Sub Button_Open_Click(sender As System.Object, e As System.EventArgs) Handles Button_Open.Click
        ' An Exclamation box has only an OK button, so its result is always Ok and the load is
        ' refused whenever either box holds text; Clear or Reset must be used first.
        If TextBox_Input.Text <> "" Or TextBox_Output.Text <> "" Then
            If MsgBox("INPUT AND/OR OUTPUT NOT EMPTY", MsgBoxStyle.Exclamation, "MESSAGE") = MsgBoxResult.Ok Then
                Exit Sub
            End If
        End If
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.InitialDirectory = Directory.GetCurrentDirectory()
        OpenFileDialog1.Filter = "TXT Files (*.txt*)|*.txt"
        ' counter, info_ok and dt are reset before the dialog opens, so even a cancelled dialog
        ' empties the table.
        counter = 0
        info_ok = 0
        dt.Clear()
        Try
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                ' Switching to off-line mode means a later Plot uses PlotOffLine for the loaded
                ' data.
                RadioButton_Real_Time.Checked = False
                RadioButton_Off_Line.Checked = True
                Using file = New System.IO.StreamReader(OpenFileDialog1.FileName)       'open file, closed at End Using even when a line fails
                line = "''''"                                                  'not zero variable line
                ' ReadLine returns Nothing at end of file, and the loop stops there. Blank lines
                ' are skipped like comments.
                While line IsNot Nothing                                       'reading lines
                    ' DoEvents lets the form repaint and handle input between lines of a long
                    ' file, since the whole read runs on the UI thread.
                    Application.DoEvents()
                    ' Lines starting with an apostrophe (header, notes, end markers) and blank
                    ' lines are read past without processing.
                    If Strings.Left(line, 1) <> "'" And line <> "" Then
                        ' TempBuffer is the shared buffer PortDataReceived reads, so it must be
                        ' filled right before each call.
                        TempBuffer = Encoding.ASCII.GetBytes(line)             'fill buffer with line
                        PortDataReceived()                                     'calling procedure that process the data
                        line = file.ReadLine()                                 'read next line
                    Else
                        line = file.ReadLine()                                 'read next line
                    End If
                End While
                End Using                                                      'close file
            End If

        Catch ex As Exception
            ' Any failure while opening or reading lands here; rows already processed stay in dt.
            MsgBox("THE FILE COULD NOT BE OPENED" & vbCrLf & "Error message:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ERROR")
        End Try
    End Sub


    ''' <summary>
    ''' Saves a PNG screenshot of the form's screen area into the working folder, then opens that
    ''' folder in Explorer.
    ''' </summary>
    Private Sub Button_Image_Click(sender As System.Object, e As System.EventArgs) Handles Button_Image.Click
        Dim pngFileName As String
        ' Me.Width and Me.Height are the outer form size, so the capture includes the title bar
        ' and borders.
        Dim _bmp As New System.Drawing.Bitmap(Me.Width, Me.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim formImage As Drawing.Graphics = Drawing.Graphics.FromImage(_bmp)
        ' CopyFromScreen copies whatever is visible at the form's screen position; a window lying
        ' over the form is captured as well.
        formImage.CopyFromScreen(Me.Location.X, Me.Location.Y, 0, 0, Me.Size, Drawing.CopyPixelOperation.SourceCopy)
        ' The parts are not zero-padded, so 9:05:03 gives "_9_5_3" and names do not sort by time.
        ' libgdiplus writes the file under Mono, so the folder is joined with the platform's separator.
        pngFileName = Directory.GetCurrentDirectory & Path.DirectorySeparatorChar & "GLCD_THRUST_STAND_" & Date.Now.Year & "_" & Date.Now.Month & "_" & Date.Now.Day & "_" & Date.Now.Hour & "_" & Date.Now.Minute & "_" & Date.Now.Second & ".png"
        _bmp.Save(pngFileName, Drawing.Imaging.ImageFormat.Png)
        ' The Graphics is disposed before the bitmap it draws on; both are released only after the
        ' file is written.
        formImage.Dispose()
        _bmp.Dispose()
        System.Diagnostics.Process.Start("explorer.exe", Directory.GetCurrentDirectory)
    End Sub

    ''' <summary>
    ''' Only acts while the button is green. It marks the status as CONNECTED, unless input or
    ''' output text is present, in which case the always-Ok message box makes it leave first.
    ''' </summary>
    Private Sub Button_GLCD_THRUST_STAND_Click(sender As System.Object, e As System.EventArgs) Handles Button_GLCD_THRUST_STAND.Click
        If Button_GLCD_THRUST_STAND.BackColor = Color.Green Then
            If TextBox_Input.Text <> "" Or TextBox_Output.Text <> "" Then
                If MsgBox("INPUT AND/OR OUTPUT NOT EMPTY", MsgBoxStyle.Exclamation, "MESSAGE") = MsgBoxResult.Ok Then
                    Exit Sub

                End If

            End If

            Label_Status.Text = "CONNECTED"
        End If

    End Sub

    ''' <summary>
    ''' Full reset after a Yes: stops any run, empties data, series and every entry box, deselects
    ''' modes and channels, and restores the min/max trackers to the same starting values as
    ''' Button_Clear_Input_output_Click.
    ''' </summary>
    Private Sub Button_Reset_Click(sender As System.Object, e As System.EventArgs) Handles Button_Reset.Click
        If MsgBox("ATTENTION ALL DATA WILL BE LOST", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "RESET") = MsgBoxResult.Yes Then
            Button_Apply.Text = "APPLY"
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False                        'hide all chartareas
            Chart1.ChartAreas("CHT").Visible = False
            ' START_CHA and END_CHA hold the vertical marker lines drawn on chart area A.
            Chart1.Series("START_CHA").Points.Clear()    'clear vertical line
            Chart1.Series("END_CHA").Points.Clear()      'clear vertical line
            dt.Clear()                                   'clear datatable
            ' Closes the real-time log writer if a real-time run had opened it.
            sw.Close()                                   'close temp file
            Chart1.Series("CHA").Points.Clear()          'clear series A
            Chart1.Series("CHB").Points.Clear()          'clear series B
            Chart1.Series("CHC").Points.Clear()          'clear series C
            Chart1.Series("CHT").Points.Clear()          'clear series T
            counter = 0
            info_ok = 0
            ' Unticking the channel boxes fires their CheckedChanged handlers, and each of those
            ' hides its own chart area.
            CheckBox_CHB.Checked = False                 'uncheck checkboxes for channels
            CheckBox_CHA.Checked = False
            CheckBox_CHC.Checked = False
            CheckBox_CHT.Checked = False
            TextBox_Input.Clear()
            TextBox_Output.Clear()                       'clear output
            ' With the radio buttons cleared, no mode is selected until the user picks one, so
            ' Apply does nothing until then.
            RadioButton_DL_Data.Checked = False
            RadioButton_Off_Line.Checked = False         'set offline to false
            RadioButton_Real_Time.Checked = False        'set real time to false
            TextBox_Name.Clear()
            TextBox_Test_Number.Clear()
            TextBox_Tiggering_port.Clear()
            TextBox_Mgr.Clear()
            TextBox_CoefA.Clear()
            TextBox_CoefB.Clear()
            TextBox_CoefC.Clear()
            TextBox_CoefT.Clear()
            TextBox_Notes.Clear()
            TextBox_Xmin.Clear()
            TextBox_Xmax.Clear()
            TextBox_Ymin.Clear()
            TextBox_Ymax.Clear()
            ' The grid checkboxes react to MouseClick, not to a change of Checked, so unticking
            ' them in code leaves the chart grid settings as they were.
            CheckBox_X_MagorGrid.Checked = False
            CheckBox_X_MinorGrid.Checked = False
            CheckBox_Y_MagorGrid.Checked = False
            CheckBox_Y_MinorGrid.Checked = False
            HideLabels()                                 'hide info labels
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False                        'hide all chartareas
            Chart1.ChartAreas("CHT").Visible = False
            ' apply_button and realtime are shared flags set by Apply and Plot; both return to
            ' zero here.
            apply_button = 0
            realtime = 0
            'reset min and max values
            CH2_live_y_min = 10000000000  'y value min chart 2
            CH2_live_y_max = -10000000000 'y value max chart 2
            CH2_live_y_min_abs = 10000000000  'y value min absolute value
            CH2_live_y_max_abs = -10000000000 'y value max absolute value
            '
            CH3_live_y_min = 10000000000  'y value min chart 3
            CH3_live_y_max = -10000000000 'y value max chart 3
            CH3_live_y_min_abs = 10000000000  'y value min absolute value
            CH3_live_y_max_abs = -10000000000 'y value max absolute value
            '
            CH4_live_y_min = 10000000000  'y value min chart 4
            CH4_live_y_max = -10000000000 'y value max chart 4
            CH4_live_y_min_abs = 10000000000  'y value min absolute value
            CH4_live_y_max_abs = -10000000000 'y value max absolute value
            '
            CH5_live_y_min = 10000000000  'y value min chart 5
            CH5_live_y_max = -10000000000 'y value max chart 5
            CH5_live_y_min_abs = 10000000000  'y value min absolute value
            CH5_live_y_max_abs = -10000000000 'y value max absolute value
        End If
    End Sub

    ''' <summary>
    ''' realtime records which plotting path is active; it is set before the plot routine runs.
    ''' </summary>
    Private Sub Button_Plot_Click(sender As System.Object, e As System.EventArgs) Handles Button_Plot.Click
        If RadioButton_Real_Time.Checked = True Then
            realtime = 1
            PlotRealTime()                     'subroutine for designing dynamic graphics
        Else
            realtime = 0
            ' PlotOffLine works from the data that Button_Open_Click loaded.
            PlotOffLine() 'subroutine plot correct only after the file is open by using Button_Open 
        End If
    End Sub


    ''' <summary>
    ''' Leaving calibration mode hides all step checkboxes, the weight box and the four indicators,
    ''' so a half-finished sequence disappears from view.
    ''' </summary>
    Private Sub RadioButton_CALIBRATION_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButton_CALIBRATION.CheckedChanged
        If RadioButton_CALIBRATION.Checked = False Then
            CheckBox_OFFSET.Visible = False
            CheckBox_TARE.Visible = False
            CheckBox_GROSS.Visible = False
            CheckBox_NET.Visible = False
            TextBox_CAL_WEIGHT.Visible = False
            OvalShape1.Visible = False
            OvalShape2.Visible = False
            OvalShape3.Visible = False
            OvalShape4.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' First calibration step. Ticking OFFSET sends &amp;H6, waits 500 ms, turns indicator 1 green,
    ''' then shows TARE unticked with a red indicator.
    ''' </summary>
    Private Sub CheckBox_OFFSET_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_OFFSET.CheckedChanged
        If CheckBox_OFFSET.Checked = True Then
            BufferOut(0) = &H0
            BufferOut(1) = &H6
            hidWriteEx(VendorID1, ProductID1, BufferOut(0))
            ' The 500 ms pause blocks the UI thread and spaces this command from the next write.
            Threading.Thread.Sleep(500)
            OvalShape1.BackColor = Color.Green
            ' TARE is unticked before being shown so the user's tick is a real change and fires
            ' its handler.
            CheckBox_TARE.Checked = False                  'force checkboxes to false in order to trigger change event even if checkboxes are checked last
            CheckBox_TARE.Visible = True
            OvalShape2.BackColor = Color.Red
            OvalShape2.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Second step: &amp;H7, then the GROSS checkbox and the third indicator are revealed in the
    ''' same pattern.
    ''' </summary>
    Private Sub CheckBox_TARE_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_TARE.CheckedChanged
        If CheckBox_TARE.Checked = True Then
            BufferOut(0) = &H0
            BufferOut(1) = &H7
            hidWriteEx(VendorID1, ProductID1, BufferOut(0))
            Threading.Thread.Sleep(500)
            OvalShape2.BackColor = Color.Green
            CheckBox_GROSS.Checked = False          'force checkboxes to false in order to trigger change event even if checkboxes are checked last
            CheckBox_GROSS.Visible = True
            OvalShape3.BackColor = Color.Red
            OvalShape3.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Third step: &amp;H8, then NET and the fourth indicator are shown. The weight box appears
    ''' filled with 100 for the NET step to read.
    ''' </summary>
    Private Sub CheckBox_GROSS_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_GROSS.CheckedChanged
        If CheckBox_GROSS.Checked = True Then
            BufferOut(0) = &H0
            BufferOut(1) = &H8
            hidWriteEx(VendorID1, ProductID1, BufferOut(0))
            Threading.Thread.Sleep(500)
            OvalShape3.BackColor = Color.Green
            CheckBox_NET.Checked = False                'force checkboxes to false in order to trigger change event even if checkboxes are checked last
            CheckBox_NET.Visible = True
            OvalShape4.BackColor = Color.Red
            OvalShape4.Visible = True
            TextBox_CAL_WEIGHT.Text = "100"             'default calibration weight
            TextBox_CAL_WEIGHT.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Final step: sends &amp;H9, waits, then sends the calibration weight as a second write, marks
    ''' indicator 4 green and puts the Apply caption back to APPLY.
    ''' </summary>
    Private Sub CheckBox_NET_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_NET.CheckedChanged
        If CheckBox_NET.Checked = True Then
            ' The weight is read before the &H9 command goes out. Without a whole number nothing
            ' is sent and NET is unticked, so it can be ticked again once the weight is typed.
            If Not Integer.TryParse(TextBox_CAL_WEIGHT.Text, weight) Then
                MsgBox("THE CALIBRATION WEIGHT MUST BE A WHOLE NUMBER", MsgBoxStyle.Exclamation, "ERROR")
                CheckBox_NET.Checked = False
                Exit Sub
            End If
            BufferOut(0) = &H0
            BufferOut(1) = &H9
            hidWriteEx(VendorID1, ProductID1, BufferOut(0))
            Threading.Thread.Sleep(500)
            BufferOut(0) = &H0
            ' Only the low eight bits are sent. 100 goes out as 100, while 300 And &HFF gives 44,
            ' and -1 gives 255.
            BufferOut(1) = CByte(weight And &HFF)       'send weight used for calibration
            hidWriteEx(VendorID1, ProductID1, BufferOut(0))
            Threading.Thread.Sleep(500)
            OvalShape4.BackColor = Color.Green
            Button_Apply.Text = "APPLY"
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the X major grid on all four chart areas together. MouseClick fires
    ''' after the click has toggled Checked, so the new state is read; a keyboard toggle raises no
    ''' MouseClick and leaves the grid unchanged.
    ''' </summary>
    Private Sub CheckBox_X_MagorGrid_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CheckBox_X_MagorGrid.MouseClick
        If CheckBox_X_MagorGrid.Checked = True Then
            Chart1.ChartAreas("CHA").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisX.MajorGrid.Enabled = True
        Else
            Chart1.ChartAreas("CHA").AxisX.MajorGrid.Enabled = False
            Chart1.ChartAreas("CHB").AxisX.MajorGrid.Enabled = False
            Chart1.ChartAreas("CHC").AxisX.MajorGrid.Enabled = False
            Chart1.ChartAreas("CHT").AxisX.MajorGrid.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the X minor grid on all four areas.
    ''' </summary>
    Private Sub CheckBox_X_MinorGrid_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CheckBox_X_MinorGrid.MouseClick
        If CheckBox_X_MinorGrid.Checked = True Then
            Chart1.ChartAreas("CHA").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisX.MinorGrid.Enabled = True
        Else
            Chart1.ChartAreas("CHA").AxisX.MinorGrid.Enabled = False
            Chart1.ChartAreas("CHB").AxisX.MinorGrid.Enabled = False
            Chart1.ChartAreas("CHC").AxisX.MinorGrid.Enabled = False
            Chart1.ChartAreas("CHT").AxisX.MinorGrid.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the Y major grid.
    ''' </summary>
    Private Sub CheckBox_Y_MagorGrid_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CheckBox_Y_MagorGrid.MouseClick
        If CheckBox_Y_MagorGrid.Checked = True Then
            Chart1.ChartAreas("CHA").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisY.MajorGrid.Enabled = True
        Else
            Chart1.ChartAreas("CHA").AxisY.MajorGrid.Enabled = False
            Chart1.ChartAreas("CHB").AxisY.MajorGrid.Enabled = False
            Chart1.ChartAreas("CHC").AxisY.MajorGrid.Enabled = False
            Chart1.ChartAreas("CHT").AxisY.MajorGrid.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the Y minor grid.
    ''' </summary>
    Private Sub CheckBox_Y_MinorGrid_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CheckBox_Y_MinorGrid.MouseClick
        If CheckBox_Y_MinorGrid.Checked = True Then
            Chart1.ChartAreas("CHA").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisY.MinorGrid.Enabled = True
        Else
            Chart1.ChartAreas("CHA").AxisY.MinorGrid.Enabled = False
            Chart1.ChartAreas("CHB").AxisY.MinorGrid.Enabled = False
            Chart1.ChartAreas("CHC").AxisY.MinorGrid.Enabled = False
            Chart1.ChartAreas("CHT").AxisY.MinorGrid.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Keeps channel A exclusive: ticking it unticks B, C and T, whose own handlers then hide their
    ''' areas. Area A is shown only in real-time mode; in other modes this handler only hides areas.
    ''' </summary>
    Private Sub CheckBox_CHA_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_CHA.CheckedChanged
        If CheckBox_CHA.Checked = True Then
            CheckBox_CHB.Checked = False
            CheckBox_CHC.Checked = False
            CheckBox_CHT.Checked = False
            ' Setting Checked to a value it already has raises no new event, so this assignment
            ' does not re-enter the handler.
            CheckBox_CHA.Checked = True
        End If
        If CheckBox_CHA.Checked = True And RadioButton_Real_Time.Checked = True Then
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            Chart1.ChartAreas("CHA").Visible = True
        End If
        ' Unticking A, by the user or by another channel's handler, hides area A.
        If CheckBox_CHA.Checked = False Then
            Chart1.ChartAreas("CHA").Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Channel B counterpart of the A handler: B is exclusive, and its area is shown only in
    ''' real-time mode.
    ''' </summary>
    Private Sub CheckBox_CHB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_CHB.CheckedChanged
        If CheckBox_CHB.Checked = True Then
            CheckBox_CHA.Checked = False
            CheckBox_CHC.Checked = False
            CheckBox_CHT.Checked = False
            CheckBox_CHB.Checked = True
        End If
        If CheckBox_CHB.Checked = True And RadioButton_Real_Time.Checked = True Then
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            Chart1.ChartAreas("CHB").Visible = True
        End If
        If CheckBox_CHB.Checked = False Then
            Chart1.ChartAreas("CHB").Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Channel C counterpart: ticking C unticks A, B and T, shows area C in real-time mode, and
    ''' hides it when unticked.
    ''' </summary>
    Private Sub CheckBox_CHC_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox_CHC.CheckedChanged
        If CheckBox_CHC.Checked = True Then
            CheckBox_CHA.Checked = False
            CheckBox_CHB.Checked = False
            CheckBox_CHT.Checked = False
            CheckBox_CHC.Checked = True
        End If
        If CheckBox_CHC.Checked = True And RadioButton_Real_Time.Checked = True Then
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            Chart1.ChartAreas("CHC").Visible = True
        End If
        If CheckBox_CHC.Checked = False Then
            Chart1.ChartAreas("CHC").Visible = False
        End If
    End Sub

End Class
