' Handles the mode check boxes of the form and the T1 tab, which loads a logged text file,
' converts it and prepares it for plotting. Button_OPEN_T1_Click reads the chosen file line by
' line, skips lines that start with an apostrophe, and hands every other line to
' PortDataReceived_T1 through TempBuffer. That parser tracks its position with counter and
' info_ok: the first data line after a reset supplies the coefficients, the second supplies the
' test details, and each later line becomes a scaled row of dt_T1 and a line of output_string. The
' open handler resets counter and info_ok before reading, and it refuses to run while the input or
' output box holds text, so Button_RESET_T1_Click must clear them first. The other handlers keep
' groups of check boxes mutually exclusive and apply grid and axis settings to Chart_T1.
Imports System.IO                           'NECESARY FOR print_to_file

Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

#Region "DECLARATIONS"

    ''' <summary>
    ''' One dialog instance is reused for every open, and its title, folder and filter are set again
    ''' on each click.
    ''' </summary>
    Private OpenFileDialog1 As New OpenFileDialog

    ''' <summary>
    ''' Collects every raw line passed to PortDataReceived_T1, comment lines included, each followed
    ''' by a newline.
    ''' </summary>
    Dim input_string As String
    ''' <summary>
    ''' Collects one semicolon-separated line per scaled measurement row, in the order rows were
    ''' added to dt_T1.
    ''' </summary>
    Dim output_string As String
    ''' <summary>
    ''' Receives six values per measurement line, so it needs at least six columns by the time the
    ''' first measurement line is parsed.
    ''' </summary>
    Dim dt_T1 As New DataTable
    Dim dt_T2, dt_T3, dt_T4, dt_T5, dt_T6, dt_T7 As New DataTable
    ''' <summary>
    ''' These two values are the fallback Y limits, rounded to two decimals, that are applied when
    ''' the matching Y text box is emptied.
    ''' </summary>
    Dim T1_y_min_abs As Double
    Dim T1_y_max_abs As Double

    Friend WithEvents Chart_T1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents CheckBox_INCREMENTAL_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_WAIVER_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_STEADY_STATE_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_INCREMENTS_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_WAIVER_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Ymax_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Ymin_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_NOTES_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_COEF_T_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_COEF_C_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_COEF_B_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_COEF_A_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_MGR_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_TRIG_PORT_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_TEST_N_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_TEST_NAME_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Xmax_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Xmin_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_INPUT_T1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_OUTPUT_T1 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox_X_Mg_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Xmg_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label_TFmax_T1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_Y_Mg_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Ymg_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label_Mgr_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_Isp_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_Ito_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_M_LEVEL_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_Tburn_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_Favg_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T1 As System.Windows.Forms.Label
    Friend WithEvents Label_CLASS_T1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_CHC_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHB_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHA_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHT_T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_incremental As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_waiver As System.Windows.Forms.CheckBox

#End Region

#Region "REAL_TIME"

    ''' <summary>
    ''' Checking CHT clears the other three channel boxes. In real-time mode it also shows only the
    ''' CHT chart area. Unchecking hides that area in any mode. The area names used here must exist
    ''' in Chart1, or the indexer throws.
    ''' </summary>
    Private Sub CheckBox_CHT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_CHT.CheckedChanged

        If CheckBox_CHT.Checked = True Then
            CheckBox_CHA.Checked = False
            CheckBox_CHB.Checked = False
            CheckBox_CHC.Checked = False
            CheckBox_CHT.Checked = True
        End If

        If CheckBox_CHT.Checked = True And RadioButton_Real_Time.Checked = True Then
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = True
        End If

        If CheckBox_CHT.Checked = False Then
            Chart1.ChartAreas("CHT").Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Waiver and incremental exclude each other only when one is checked. Unchecking one does not
    ''' check the other, so both can be off. The cascaded CheckedChanged on the cleared box does
    ''' nothing because that box is now unchecked, so the two handlers do not loop.
    ''' </summary>
    Private Sub CheckBox_waiver_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_waiver.CheckedChanged
        If CheckBox_waiver.Checked = True Then CheckBox_incremental.Checked = False

    End Sub

    Private Sub CheckBox_incremental_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_incremental.CheckedChanged
        If CheckBox_incremental.Checked = True Then CheckBox_waiver.Checked = False

    End Sub

    ''' <summary>
    ''' Runs when another radio button takes over from real-time mode. It closes sw, and any
    ''' exception from that, including sw never having been opened, is reported with the temp.log
    ''' message.
    ''' </summary>
    Private Sub RadioButton_Real_Time_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Real_Time.CheckedChanged
        If RadioButton_Real_Time.Checked = False Then
            Try
                sw.Close()
            Catch ex As Exception
                MsgBox("THE temp.log FILE CAN NOT BE OPENED.", MsgBoxStyle.OkOnly, "TEMP.LOG")
            End Try
        End If
    End Sub

#Region "LOAD_FLASH"

    ''' <summary>
    ''' The three memory boxes behave like radio buttons, except that all three can be unchecked.
    ''' Clearing the others raises their handlers, which do nothing for an unchecked box.
    ''' </summary>
    Private Sub CheckBox_DL_MEM1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_DL_MEM1.CheckedChanged

        If CheckBox_DL_MEM1.Checked = True Then
            CheckBox_DL_MEM2.Checked = False
            CheckBox_DL_MEM3.Checked = False
        End If

    End Sub

    Private Sub CheckBox_DL_MEM2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_DL_MEM2.CheckedChanged

        If CheckBox_DL_MEM2.Checked = True Then
            CheckBox_DL_MEM1.Checked = False
            CheckBox_DL_MEM3.Checked = False
        End If

    End Sub

    Private Sub CheckBox_DL_MEM3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_DL_MEM3.CheckedChanged

        If CheckBox_DL_MEM3.Checked = True Then
            CheckBox_DL_MEM1.Checked = False
            CheckBox_DL_MEM2.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' The memory choices are shown only while the download mode is selected. Hiding them leaves
    ''' their checked state as it was.
    ''' </summary>
    Private Sub RadioButton_DL_Data_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_DL_Data.CheckedChanged
        If RadioButton_DL_Data.Checked = True Then
            CheckBox_DL_MEM1.Visible = True
            CheckBox_DL_MEM2.Visible = True
            CheckBox_DL_MEM3.Visible = True
        Else
            CheckBox_DL_MEM1.Visible = False
            CheckBox_DL_MEM2.Visible = False
            CheckBox_DL_MEM3.Visible = False
        End If
    End Sub

#End Region

#Region "TAB_DL"

    ''' <summary>
    ''' The four T1 channel boxes allow at most one selection. These handlers only change check
    ''' state; Chart_T1 is not touched here.
    ''' </summary>
    Private Sub CheckBox_CHA_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_CHA_T1.CheckedChanged
        If CheckBox_CHA_T1.Checked = True Then
            CheckBox_CHB_T1.Checked = False
            CheckBox_CHC_T1.Checked = False
            CheckBox_CHT_T1.Checked = False
        End If
    End Sub

    Private Sub CheckBox_CHB_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_CHB_T1.CheckedChanged
        If CheckBox_CHB_T1.Checked = True Then
            CheckBox_CHA_T1.Checked = False
            CheckBox_CHC_T1.Checked = False
            CheckBox_CHT_T1.Checked = False
        End If

    End Sub

    Private Sub CheckBox_CHC_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_CHC_T1.CheckedChanged
        If CheckBox_CHC_T1.Checked = True Then
            CheckBox_CHA_T1.Checked = False
            CheckBox_CHB_T1.Checked = False
            CheckBox_CHT_T1.Checked = False
        End If

    End Sub

    Private Sub CheckBox_CHT_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_CHT_T1.CheckedChanged
        If CheckBox_CHT_T1.Checked = True Then
            CheckBox_CHA_T1.Checked = False
            CheckBox_CHB_T1.Checked = False
            CheckBox_CHC_T1.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Plotting reads whatever PlotOffLine_T1 takes from the loaded data, so a file must be opened
    ''' first for anything to appear.
    ''' </summary>
    Private Sub Button_PLOT_T1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_PLOT_T1.Click
        PlotOffLine_T1()
    End Sub

    ''' <summary>
    ''' Copies the screen area under the form, including any window lying over it, into a PNG in the
    ''' current directory. Time parts are not zero-padded, so 9:05:03 gives a name ending in _9_5_3.
    ''' Explorer then opens on that directory.
    ''' </summary>
    Private Sub Button_IMG_T1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_IMG_T1.Click

        Dim bmp As New Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim gfx As Graphics = Graphics.FromImage(bmp)
        gfx.CopyFromScreen(Location.X, Location.Y, 0, 0, Size, CopyPixelOperation.SourceCopy)
        bmp.Save(Directory.GetCurrentDirectory & Path.DirectorySeparatorChar & "GLCD_THRUST_STAND_T1_" & DateTime.Now.Year & "_" & DateTime.Now.Month & "_" & DateTime.Now.Day & "_" & DateTime.Now.Hour & "_" & DateTime.Now.Minute & "_" & DateTime.Now.Second & ".png", System.Drawing.Imaging.ImageFormat.Png)
        gfx.Dispose()
        bmp.Dispose()
        Process.Start("explorer.exe", Directory.GetCurrentDirectory)

    End Sub

    Private Sub Button_OPEN_T1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OPEN_T1.Click

        ' MsgBoxStyle.Exclamation alone shows only an OK button, so any text in either box always
        ' ends the handler here. Reset must empty both boxes first.
        If TextBox_INPUT_T1.Text <> "" Or TextBox_OUTPUT_T1.Text <> "" Then If MsgBox("INPUT AND/OR OUTPUT NOT EMPTY", MsgBoxStyle.Exclamation, "MESSAGE") = MsgBoxResult.Ok Then Exit Sub

        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.InitialDirectory = Directory.GetCurrentDirectory
        OpenFileDialog1.Filter = "TXT Files (*.txt*)|*.txt"

        ' Clearing the accumulators and setting counter and info_ok to zero makes the next
        ' non-comment line be read as the coefficient line.
        input_string = ""
        output_string = ""
        counter = 0
        info_ok = 0
        dt_T1.Clear()
        Me.Cursor = Cursors.WaitCursor

        Try

            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Using thefile As StreamReader = New StreamReader(OpenFileDialog1.FileName)
                ' The seed starts with an apostrophe, so the loop is entered and the first pass
                ' only reads a line. Reading stops at end of file, where ReadLine returns Nothing;
                ' blank lines are skipped like comments. End Using closes the file even when a
                ' line fails.
                line = "''''"
                Do Until line Is Nothing

                    ' Lets the form repaint and handle events while a long file is read on the UI
                    ' thread.
                    Application.DoEvents()

                    ' Lines starting with an apostrophe, and empty lines, are skipped without
                    ' touching counter, so they can appear anywhere in the file.
                    If Strings.Left(line, 1) <> "'" And line <> "" Then
                        ' ASCII encoding replaces characters outside ASCII with question marks
                        ' before the parser sees the line.
                        TempBuffer = System.Text.Encoding.ASCII.GetBytes(line)
                        PortDataReceived_T1()
                        line = thefile.ReadLine
                    Else
                        line = thefile.ReadLine
                    End If

                Loop
                End Using
            End If
        Catch ex As Exception
            ' A failure on any line ends the loop. The text boxes still receive whatever was
            ' collected before the error.
            MsgBox("THE FILE COULD NOT BE OPENED" & vbCrLf & "Error message:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ERROR")

        End Try

        ' This runs after success, cancel or failure alike, and it is the only place the input and
        ' output boxes are filled.
        TextBox_INPUT_T1.Text = input_string
        TextBox_OUTPUT_T1.Text = output_string
        Me.Cursor = Cursors.Default

    End Sub

    Sub PortDataReceived_T1()

        ' The raw line is recorded before the comment check, so input_string shows everything the
        ' parser was handed.
        input_string = input_string + (System.Text.Encoding.ASCII.GetString(TempBuffer)) + vbNewLine
        ' This overwrites the caller's loop variable with the same text. That is harmless because
        ' the caller reads the next line right after this call returns.
        line = (System.Text.Encoding.ASCII.GetString(TempBuffer))

        If Strings.Left(line, 1) = "'" Then Exit Sub

        ' The split must give at least six fields, or the shift below throws. The shift moves
        ' fields 0-4 up one slot and drops field 5 and any later fields, so f0;f1;f2;f3;f4;f5
        ' becomes CH = counter, f0, f1, f2, f3, f4.
        CH = line.Split(StringSeparators, StringSplitOptions.None)
        For i = 5 To 1 Step -1
            CH(i) = CH(i - 1)
        Next
        CH(0) = counter.ToString

        ' Measurement lines reread the coefficients from the text boxes on every line, so values
        ' typed in the boxes win over those taken from the file.
        If info_ok = 1 Then

            coefa = TextBox_COEF_A_T1.Text
            coefb = TextBox_COEF_B_T1.Text
            coefc = TextBox_COEF_C_T1.Text
            coeft = TextBox_COEF_T_T1.Text

            ' Channel value times its coefficient times 0.00980665, rounded to two places. For
            ' example, 1000 × 0.5 × 0.00980665 = 4.903325, which is stored as 4.9. Double.Parse
            ' and ToString follow the current culture's number format.
            temp = Double.Parse(CH(2)) * coefa * 0.00980665
            CH(2) = Math.Round(temp, 2).ToString

            temp = Double.Parse(CH(3)) * coefb * 0.00980665
            CH(3) = Math.Round(temp, 2).ToString

            temp = Double.Parse(CH(4)) * coefc * 0.00980665
            CH(4) = Math.Round(temp, 2).ToString

            ' The temperature column is divided by its coefficient instead of multiplied. For
            ' example, 512 with a coefficient of 2 gives 256.
            temp = Double.Parse(CH(5)) / coeft
            CH(5) = Math.Round(temp, 2).ToString

            ' Row layout: counter, the first file field unscaled, three scaled channels, then the
            ' divided temperature.
            dt_T1.Rows.Add(CH(0), CH(1), CH(2), CH(3), CH(4), CH(5))

            ' The text line is rebuilt from the row just added to the table, so it shows the
            ' values as the table stored them.
            output_string = output_string + dt_T1.Rows(dt_T1.Rows.Count - 1)(0).ToString + ";" + dt_T1.Rows(dt_T1.Rows.Count - 1)(1).ToString + ";" + dt_T1.Rows(dt_T1.Rows.Count - 1)(2).ToString + ";" + dt_T1.Rows(dt_T1.Rows.Count - 1)(3).ToString + ";" + dt_T1.Rows(dt_T1.Rows.Count - 1)(4).ToString + ";" + dt_T1.Rows(dt_T1.Rows.Count - 1)(5).ToString + Environment.NewLine

        End If


        ' First data line after a reset. Its four values fill only empty coefficient boxes, so
        ' coefficients typed before opening are kept. This block comes after the measurement
        ' block, so this line never becomes a data row.
        If counter = 0 And info_ok = 0 Then
            coefa = Double.Parse(CH(2))
            coefb = Double.Parse(CH(3))
            coefc = Double.Parse(CH(4))
            coeft = Double.Parse(CH(5))
            If TextBox_COEF_A_T1.Text = "" Then TextBox_COEF_A_T1.Text = coefa.ToString
            If TextBox_COEF_B_T1.Text = "" Then TextBox_COEF_B_T1.Text = coefb.ToString
            If TextBox_COEF_C_T1.Text = "" Then TextBox_COEF_C_T1.Text = coefc.ToString
            If TextBox_COEF_T_T1.Text = "" Then TextBox_COEF_T_T1.Text = coeft.ToString
        End If

        ' Second data line: test details fill only empty boxes. Counter goes back to 0 and is then
        ' raised to 1 below, so the first measurement row is numbered 1. Coefficient line: counter
        ' 0→1. Info line: 1→0→1. First row: CH(0)=1, then counter becomes 2.
        If counter = 1 And info_ok = 0 Then
            If TextBox_TEST_NAME_T1.Text = "" Then TextBox_TEST_NAME_T1.Text = CH(2)
            If TextBox_TEST_N_T1.Text = "" Then TextBox_TEST_N_T1.Text = CH(3)
            If TextBox_MGR_T1.Text = "" Then TextBox_MGR_T1.Text = CH(4)
            If TextBox_TRIG_PORT_T1.Text = "" Then TextBox_TRIG_PORT_T1.Text = CH(5)
            counter = 0
            info_ok = 1
        End If

        counter = counter + 1

    End Sub

    ''' <summary>
    ''' Hides all nine T1 result labels. Reset calls it so that no results from the previous file
    ''' stay visible.
    ''' </summary>
    Sub HideLabels_T1()
        Label_Fmax_T1.Visible = False
        Label_TFmax_T1.Visible = False
        Label_Favg_T1.Visible = False
        Label_Tburn_T1.Visible = False
        Label_Isp_T1.Visible = False
        Label_Ito_T1.Visible = False
        Label_Mgr_T1.Visible = False
        Label_CLASS_T1.Visible = False
        Label_M_LEVEL_T1.Visible = False
    End Sub

    ''' <summary>
    ''' X_Mg switches the major grid and Xmg the minor grid. The Y pair below does the same for the
    ''' Y axis of ChartArea_T1.
    ''' </summary>
    Private Sub CheckBox_X_Mg_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_X_Mg_T1.CheckedChanged
        If CheckBox_X_Mg_T1.Checked = True Then Chart_T1.ChartAreas("ChartArea_T1").AxisX.MajorGrid.Enabled = True Else Chart_T1.ChartAreas("ChartArea_T1").AxisX.MajorGrid.Enabled = False
    End Sub

    Private Sub CheckBox_Xmg_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_Xmg_T1.CheckedChanged
        If CheckBox_Xmg_T1.Checked = True Then Chart_T1.ChartAreas("ChartArea_T1").AxisX.MinorGrid.Enabled = True Else Chart_T1.ChartAreas("ChartArea_T1").AxisX.MinorGrid.Enabled = False
    End Sub

    Private Sub CheckBox_Y_Mg_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_Y_Mg_T1.CheckedChanged
        If CheckBox_Y_Mg_T1.Checked = True Then Chart_T1.ChartAreas("ChartArea_T1").AxisY.MajorGrid.Enabled = True Else Chart_T1.ChartAreas("ChartArea_T1").AxisY.MajorGrid.Enabled = False
    End Sub

    Private Sub CheckBox_Ymg_T1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_Ymg_T1.CheckedChanged
        If CheckBox_Ymg_T1.Checked = True Then Chart_T1.ChartAreas("ChartArea_T1").AxisY.MinorGrid.Enabled = True Else Chart_T1.ChartAreas("ChartArea_T1").AxisY.MinorGrid.Enabled = False
    End Sub

    ''' <summary>
    ''' Text that parses becomes the axis minimum. Text that does not parse is ignored, and the
    ''' previous minimum stays. An empty box restores the rounded T1_y_min_abs.
    ''' </summary>
    Private Sub TextBox_Ymin_T1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_Ymin_T1.TextChanged
        If TextBox_Ymin_T1.Text <> "" Then
            Try
                Chart_T1.ChartAreas("ChartArea_T1").AxisY.Minimum = Double.Parse(TextBox_Ymin_T1.Text)
            Catch ex As Exception
            End Try
        Else
            Chart_T1.ChartAreas("ChartArea_T1").AxisY.Minimum = Math.Round(T1_y_min_abs, 2)
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the minimum: text that does not parse is ignored, and an empty box restores
    ''' the rounded T1_y_max_abs.
    ''' </summary>
    Private Sub TextBox_Ymax_T1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_Ymax_T1.TextChanged
        If TextBox_Ymax_T1.Text <> "" Then
            Try
                Chart_T1.ChartAreas("ChartArea_T1").AxisY.Maximum = Double.Parse(TextBox_Ymax_T1.Text)
            Catch ex As Exception
            End Try
        Else
            Chart_T1.ChartAreas("ChartArea_T1").AxisY.Maximum = Math.Round(T1_y_max_abs, 2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the tab to its starting state. Emptying the input and output boxes is what lets the
    ''' next Open proceed. Clearing the coefficient and info boxes lets the next file fill them
    ''' again. Clearing a non-empty Y box fires its handler, which restores the fallback limit.
    ''' </summary>
    Private Sub Button_RESET_T1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_RESET_T1.Click
        HideLabels_T1()
        Chart_T1.ChartAreas("ChartArea_T1").Visible = False
        Chart_T1.Series("T1_CHA").Points.Clear()
        Chart_T1.Series("T1_CHB").Points.Clear()
        Chart_T1.Series("T1_CHC").Points.Clear()
        Chart_T1.Series("T1_CHT").Points.Clear()
        dt_T1.Clear()
        TextBox_INPUT_T1.Clear()
        TextBox_OUTPUT_T1.Clear()
        CheckBox_CHA_T1.Checked = False
        CheckBox_CHB_T1.Checked = False
        CheckBox_CHC_T1.Checked = False
        CheckBox_CHT_T1.Checked = False
        TextBox_Xmin_T1.Clear()
        TextBox_Ymin_T1.Clear()
        TextBox_Xmax_T1.Clear()
        TextBox_Ymax_T1.Clear()
        ' Unchecking these raises the grid handlers above, which turn every Chart_T1 grid off.
        CheckBox_X_Mg_T1.Checked = False
        CheckBox_Y_Mg_T1.Checked = False
        CheckBox_Xmg_T1.Checked = False
        CheckBox_Ymg_T1.Checked = False
        CheckBox_WAIVER_T1.Checked = False
        ' Defaults restored: waiver value 0.5, incremental on with 3 increments, steady state
        ' 0.25.
        TextBox_WAIVER_T1.Text = "0.5"
        CheckBox_INCREMENTAL_T1.Checked = True
        TextBox_INCREMENTS_T1.Text = "3"
        TextBox_STEADY_STATE_T1.Text = "0.25"
        TextBox_COEF_A_T1.Clear()
        TextBox_COEF_C_T1.Clear()
        TextBox_COEF_B_T1.Clear()
        TextBox_COEF_T_T1.Clear()
        TextBox_TEST_N_T1.Clear()
        TextBox_TRIG_PORT_T1.Clear()
        TextBox_TEST_NAME_T1.Clear()
        TextBox_MGR_T1.Clear()
        TextBox_NOTES_T1.Clear()
    End Sub

#End Region

#End Region

End Class
