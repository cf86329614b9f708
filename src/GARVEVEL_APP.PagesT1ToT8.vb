Imports System.IO

''' <summary>
''' The test pages T1 to T8 share one burn analysis. T1 keeps its own handlers; the controls of
''' T2 to T8 reach the routines below, which take the page number from the control's _Tn suffix.
''' </summary>
Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    ' The Y range of each page's last plot, which an empty Ymin/Ymax box falls back to.
    Dim Tn_y_min_abs(8), Tn_y_max_abs(8) As Double

    ''' <summary>
    ''' Index k of this array is channel k of the page, read from table column k + 2 and plotted in
    ''' series "Tn_" plus the channel name.
    ''' </summary>
    ReadOnly test_channels As String() = {"CHA", "CHB", "CHC", "CHT"}

    ' Motor classes by total impulse: each upper bound, 0.3125 N·s doubled k times, is included.
    ReadOnly motor_classes As String() = {"1/8A", "1/4A", "1/2A", "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O"}
    ''' <summary>
    ''' Parallel to motor_classes, so index k gives the level of class k; both arrays hold eighteen
    ''' entries.
    ''' </summary>
    ReadOnly motor_levels As String() = {"Micro", "Low Power", "Low Power", "Low Power", "Low Power", "Low Power", "Low Power", "Mid Power", "Mid Power", "Mid Power",
                                         "Level 1", "Level 1", "Level 2", "Level 2", "Level 2", "Level 3", "Level 3", "Level 3"}

    ''' <summary>The control of test page n that T1 names name_T1.</summary>
    Private Function PageControl(name As String, n As Integer) As Object
        ' Searches every nested control, so controls inside tab pages and group boxes are found.
        ' With no match, Find returns an empty array and indexing (0) throws.
        Return Controls.Find(name & "_T" & n, True)(0)
    End Function

    Private Function PageOf(sender As Object) As Integer
        ' The page number is whatever follows the last "_T", so "Button_PLOT_T5" gives 5. Any
        ' control wired to a Tn handler must end in _T and a number.
        Return CInt(sender.Name.Substring(sender.Name.LastIndexOf("_T") + 2))
    End Function

    Private Function TestTable(n As Integer) As DataTable
        ' Pages are numbered from 1, so n = 1 selects dt_T1; n outside 1 to 8 throws.
        Return {dt_T1, dt_T2, dt_T3, dt_T4, dt_T5, dt_T6, dt_T7, dt_T8}(n - 1)
    End Function

    Private Function SummaryTable(n As Integer) As DataTable
        Return {dt_T1_SUMMARY, dt_T2_SUMMARY, dt_T3_SUMMARY, dt_T4_SUMMARY, dt_T5_SUMMARY, dt_T6_SUMMARY, dt_T7_SUMMARY, dt_T8_SUMMARY}(n - 1)
    End Function

    Sub PlotOffLine_T1()
        PlotOffLine_Tn(1)
    End Sub

    Sub HideLabels_T2()
        HideLabels_Tn(2)
    End Sub

    Sub HideLabels_T3()
        HideLabels_Tn(3)
    End Sub

    Sub HideLabels_T4()
        HideLabels_Tn(4)
    End Sub

    Sub HideLabels_T5()
        HideLabels_Tn(5)
    End Sub

    Sub HideLabels_T6()
        HideLabels_Tn(6)
    End Sub

    Sub HideLabels_T7()
        HideLabels_Tn(7)
    End Sub

    Sub HideLabels_T8()
        HideLabels_Tn(8)
    End Sub

    Sub HideLabels_Tn(n As Integer)
        ' The same nine result names, in the same order, are filled and shown at the end of
        ' PlotOffLine_Tn.
        For Each result In {"Fmax", "TFmax", "Favg", "Tburn", "Isp", "Ito", "Mgr", "CLASS", "M_LEVEL"}
            PageControl("Label_" & result, n).Visible = False
        Next
    End Sub

    ''' <summary>
    ''' The start row, its time, and the baseline: the reading before the start row (row 0 is its
    ''' own baseline), as in PlotOffLine.
    ''' </summary>
    Private Sub SetBurnStart(table As DataTable, row As Integer, column As Integer)
        ' These are form fields shared by every page, so the last analysis run on any page
        ' overwrites them.
        f_start_position = row
        f_start_time = Double.Parse(table.Rows(row).Item(1))
        f_start_value = Double.Parse(table.Rows(Math.Max(row - 1, 0)).Item(column))
    End Sub

    ''' <summary>
    ''' The burn analysis of test page n, as PlotOffLine's channel blocks do it, on the ticked
    ''' channel (columns 2 to 5 of the page's table).
    ''' </summary>
    Sub PlotOffLine_Tn(n As Integer)
        Dim table = TestTable(n)
        Dim column As Integer = 0
        For k = 0 To 3
            ' If several boxes are ticked, the last in CHA, CHB, CHC, CHT order wins. The
            ' CheckedChanged handler normally keeps just one ticked.
            If PageControl("CheckBox_" & test_channels(k), n).Checked Then column = k + 2
        Next
        If column = 0 Then Exit Sub
        Dim incremental As Boolean = PageControl("CheckBox_INCREMENTAL", n).Checked
        Dim by_waiver As Boolean = PageControl("CheckBox_WAIVER", n).Checked
        Dim box_xmin = PageControl("TextBox_Xmin", n), box_xmax = PageControl("TextBox_Xmax", n)
        ' The last row index, so an empty table gives -1 and none of the searches below run.
        x_max = table.Rows.Count - 1

        ' Start: the first window of rising samples, or the first reading waiver above row 0, or the
        ' typed row.
        If incremental Then
            Dim increments = PageControl("TextBox_INCREMENTS", n).Text
            ' The text is converted to a number for these comparisons. Counts outside 2 to 10 skip
            ' the search, leaving the start as it was unless the waiver or Xmin sets it.
            If increments >= 2 And increments <= 10 Then
                ' The upper bound keeps the window inside the table: with increments = 3, rows i,
                ' i+1 and i+2 must rise strictly, so i stops at x_max − 2.
                For i As Integer = 0 To x_max - increments
                    Dim rising = True
                    For k As Integer = 1 To increments - 1
                        If Not CDbl(table.Rows(i + k - 1).Item(column)) < CDbl(table.Rows(i + k).Item(column)) Then rising = False
                    Next
                    If rising Then
                        SetBurnStart(table, i, column)
                        Exit For
                    End If
                Next
            End If
        End If
        ' This runs after the rising search, so a waiver start replaces it when both boxes are
        ' ticked.
        If by_waiver Then
            waiver = Double.Parse(PageControl("TextBox_WAIVER", n).Text)
            For i As Integer = 0 To x_max
                ' The rise is measured against row 0, not the previous row. With a row-0 reading
                ' of 0.2 and a waiver of 0.5, the first row at 0.7 or more is the start.
                If CDbl(table.Rows(i).Item(column)) - table.Rows(0).Item(column) >= waiver Then
                    SetBurnStart(table, i, column)
                    Exit For
                End If
            Next
        End If
        ' Applied last, so a typed Xmin overrides both detections.
        If box_xmin.Text <> "" Then SetBurnStart(table, CInt(Double.Parse(box_xmin.Text)), column)

        ' End: the first row back at the baseline (or within waiver of it) after the steady state.
        If incremental Or by_waiver Then
            steady_state = Double.Parse(PageControl("TextBox_STEADY_STATE", n).Text)
            ' Times are measured from the start row. If no row meets the test, f_end_position
            ' keeps its value from the previous run.
            For i As Integer = f_start_position To x_max - 1
                y1 = Double.Parse(table.Rows(i).Item(column)) - f_start_value
                f_end_time = Double.Parse(table.Rows(i).Item(1)) - f_start_time
                ' With a waiver the burn ends once thrust falls to within the waiver of the
                ' baseline, otherwise once it reaches the baseline. Either way, more than
                ' steady_state seconds must have passed, so an early dip does not end it.
                If (If(by_waiver, y1 <= waiver, y1 <= 0)) And f_end_time > steady_state Then
                    f_end_position = i
                    Exit For
                End If
            Next
        End If
        If box_xmax.Text <> "" Then
            f_end_position = CInt(Double.Parse(box_xmax.Text))
            f_end_time = Double.Parse(table.Rows(f_end_position).Item(1)) - f_start_time
        End If

        ' The box offers only OK, so this always stops the analysis.
        If f_start_position >= f_end_position Then
            If MsgBox("UNABLE TO DETECT START AND/OR END POSITION", vbExclamation, "ERROR") = vbOK Then
                Exit Sub
            End If
        End If

        ' Fmax, Favg and Ito (trapezoidal rule) over the burn, against the baseline.
        fmax_value = -1000000000
        favg = 0
        ito = 0
        For i As Integer = f_start_position To f_end_position
            y = Double.Parse(table.Rows(i).Item(column)) - f_start_value
            If y > fmax_value Then
                fmax_value = y
                fmax_time = Double.Parse(table.Rows(i).Item(1)) - f_start_time
            End If
            ' The sum covers end − start + 1 samples and is divided below by end − start, the
            ' number of intervals.
            favg += y
            If i < f_end_position Then
                ' The trapezoid between row i and the next, both against the baseline. For y = 2,
                ' a next reading of 5, a baseline of 1 and a step of 0.01 s: (2 + 4) / 2 × 0.01 =
                ' 0.03 N·s.
                ito += ((y + Double.Parse(table.Rows(i + 1).Item(column)) - f_start_value) / 2) * (Double.Parse(table.Rows(i + 1).Item(1)) - Double.Parse(table.Rows(i).Item(1)))
            End If
        Next
        favg /= (f_end_position - f_start_position)

        ' Mgr: the typed mass, or the weight drop from the baseline to the farthest row read after
        ' the end (end to end+5, then end+10).
        If PageControl("TextBox_MGR", n).Text <> "" Then
            mgr = CDbl(PageControl("TextBox_MGR", n).Text)
        Else
            mgr_start = Double.Parse(table.Rows(Math.Max(f_start_position - 1, 0)).Item(column))
            ' Each offset that stays inside the table overwrites mgr_end, so the farthest valid
            ' one wins. With the end 7 rows before the last row, end+10 is out of range and end+5
            ' is used.
            For Each offset In {0, 1, 2, 3, 4, 5, 10}
                If f_end_position + offset <= x_max Then mgr_end = Double.Parse(table.Rows(f_end_position + offset).Item(column))
            Next
            ' Turns the drop in force (N) back into grams: a drop of 0.49 N gives about 50 g.
            mgr = (mgr_start - mgr_end) / (0.00980665)
        End If
        ' mgr × 0.0098… is the propellant weight in N, so for Ito = 10 N·s and 20 g, Isp ≈ 10 /
        ' 0.196 ≈ 51 s.
        isp = ito / (mgr * 0.00980665002864)

        For k As Integer = 0 To motor_classes.Length - 1
            ' Class k covers the interval up to and including 0.3125 × 2^k. Ito = 3.0 falls in k =
            ' 4 (2.5 < 3.0 ≤ 5.0), giving "B" and "Low Power". If Ito is 0 or less, or above
            ' 40960, no class matches and the previous class stays.
            If If(k = 0, 0.0, 0.3125 * 2 ^ (k - 1)) < ito And ito <= 0.3125 * 2 ^ k Then
                motor_class = motor_classes(k)
                motor_level = motor_levels(k)
            End If
        Next

        ' The detected rows are written back to the boxes, so the next plot reuses them as typed
        ' limits unless the boxes are cleared.
        box_xmin.Text = f_start_position.ToString
        box_xmax.Text = f_end_position.ToString
        fmax_value = Math.Round(fmax_value, 2)
        fmax_time = Math.Round(fmax_time, 2)
        favg = Math.Round(favg, 2)
        tburn = Math.Round(f_end_time, 2)
        isp = Math.Round(isp, 2)
        ito = Math.Round(ito, 2)
        mgr = Math.Round(mgr, 0)
        Dim texts = {"Fmax=" & fmax_value & " N", "Tfmax=" & fmax_time & " sec", "Favg=" & favg & " N", "Tburn=" & tburn & " sec", "Isp=" & isp & " sec",
                     "Ito=" & ito & " N/sec", "Mgr=" & mgr & " gr", "CLASS " & motor_class, motor_level}
        Dim results = {"Fmax", "TFmax", "Favg", "Tburn", "Isp", "Ito", "Mgr", "CLASS", "M_LEVEL"}
        For k = 0 To 8
            PageControl("Label_" & results(k), n).Text = texts(k)
            PageControl("Label_" & results(k), n).Visible = True
        Next

        ' The Y range: the typed limits, else the baseline to 5% above Fmax + 1.
        Dim box_ymin = PageControl("TextBox_Ymin", n).Text, box_ymax = PageControl("TextBox_Ymax", n).Text
        Tn_y_min_abs(n) = If(box_ymin <> "", CDbl(box_ymin), 0)
        ' With no typed maximum and Fmax = 20, the axis runs to (20 + 1) × 1.05 = 22.05.
        Tn_y_max_abs(n) = If(box_ymax <> "", CDbl(box_ymax), (fmax_value + 1) * 1.05)
        ' A reversed typed range is swapped so the axis Minimum stays below the Maximum.
        If Tn_y_min_abs(n) > Tn_y_max_abs(n) Then
            temp = Tn_y_max_abs(n)
            Tn_y_max_abs(n) = Tn_y_min_abs(n)
            Tn_y_min_abs(n) = temp
        End If
        ' Page 1 also copies the range into T1's own fields, which T1's handlers read.
        If n = 1 Then
            T1_y_min_abs = Tn_y_min_abs(1)
            T1_y_max_abs = Tn_y_max_abs(1)
        End If

        Dim chart As DataVisualization.Charting.Chart = PageControl("Chart", n)
        Dim area = chart.ChartAreas("ChartArea_T" & n)
        For Each channel In test_channels
            chart.Series("T" & n & "_" & channel).Points.Clear()
        Next
        area.AxisY.Minimum = Math.Round(Tn_y_min_abs(n), 2)
        area.AxisY.Maximum = Math.Round(Tn_y_max_abs(n), 2)
        ' Five major divisions: 0 to 22.05 gives an interval of 4.41.
        area.AxisY.Interval = Math.Round((Tn_y_max_abs(n) - Tn_y_min_abs(n)) / 5, 3)
        area.Visible = True

        ' The trace: fifteen samples either side of the burn, padded at 0 past the table's ends with
        ' the start's sample step; the burn itself also goes to the summary table.
        Dim points = chart.Series("T" & n & "_" & test_channels(column - 2)).Points
        ' The step is taken from the start row and the next one, so the start must not be the last
        ' row.
        Dim sample_step = Double.Parse(table.Rows(f_start_position + 1).Item(1)) - Double.Parse(table.Rows(f_start_position).Item(1))
        Dim summary = SummaryTable(n)
        summary.Clear()
        ' The trace covers the burn plus fifteen rows on each side.
        For i As Integer = f_start_position - 15 To f_end_position + 15
            If i >= 0 And i <= x_max Then
                x = Double.Parse(table.Rows(i).Item(1)) - f_start_time
                y = Double.Parse(table.Rows(i).Item(column)) - f_start_value
            Else
                ' Rows before the table get x = i × step. Rows past it continue from the end row's
                ' time, so i = end + 3 gives x = end time + 3 × step.
                x = If(i < 0, i * sample_step, Double.Parse(table.Rows(f_end_position).Item(1)) - f_start_time + (i - f_end_position) * sample_step)
                y = 0
            End If
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            points.AddXY(x, y)
            ' Only the burn rows, with the same rounded values as the trace, go to the summary
            ' table.
            If i >= f_start_position And i <= f_end_position Then summary.Rows.Add(x, y)
        Next

        Dim summaries = {"Fmax=" & fmax_value & " N", "Favg=" & favg & " N", "Ito=" & ito & " N/sec", "Isp=" & isp & " sec", "Tburn=" & tburn & " sec", "Mgr=" & mgr & " gr"}
        Dim names = {"Fmax", "Favg", "Ito", "Isp", "Tburn", "Mgr"}
        For k = 0 To 5
            ' The summary labels end in _SUMMARY after the page number, so PageControl cannot
            ' build their names and Find is called directly.
            Dim label = Controls.Find("Label_" & names(k) & "_T" & n & "_SUMMARY", True)(0)
            label.Text = summaries(k)
            label.Visible = True
        Next
    End Sub

    ' Handlers of T2 to T8, joined to each page's controls as the designer builds it; each does for
    ' its page what the T1 handler of the same name does.
    Private Sub CheckBox_CH_Tn_CheckedChanged(sender As Object, e As EventArgs)
        ' Unticking the other boxes raises this handler again with Checked false, which does
        ' nothing, so the boxes act like radio buttons.
        If sender.Checked Then
            For Each channel In test_channels
                If PageControl("CheckBox_" & channel, PageOf(sender)) IsNot sender Then PageControl("CheckBox_" & channel, PageOf(sender)).Checked = False
            Next
        End If
    End Sub

    Private Sub Button_PLOT_Tn_Click(sender As Object, e As EventArgs)
        PlotOffLine_Tn(PageOf(sender))
    End Sub

    Private Sub Button_IMG_Tn_Click(sender As Object, e As EventArgs)
        Dim bmp As New Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim gfx As Graphics = Graphics.FromImage(bmp)
        ' Copies the screen area under the form, so anything on top of the form at that moment is
        ' captured too.
        gfx.CopyFromScreen(Location.X, Location.Y, 0, 0, Size, CopyPixelOperation.SourceCopy)
        ' The date and time parts are joined without zero padding, so names sort by text, not by
        ' time.
        bmp.Save(Directory.GetCurrentDirectory & Path.DirectorySeparatorChar & "GLCD_THRUST_STAND_T" & PageOf(sender) & "_" & DateTime.Now.Year & "_" & DateTime.Now.Month & "_" & DateTime.Now.Day & "_" & DateTime.Now.Hour & "_" & DateTime.Now.Minute & "_" & DateTime.Now.Second & ".png", System.Drawing.Imaging.ImageFormat.Png)
        gfx.Dispose()
        bmp.Dispose()
        Process.Start("explorer.exe", Directory.GetCurrentDirectory)
    End Sub

    Private Sub Button_OPEN_Tn_Click(sender As Object, e As EventArgs)
        Dim n = PageOf(sender)
        ' This MsgBox offers only OK, so a non-empty INPUT or OUTPUT box always stops the load.
        If PageControl("TextBox_INPUT", n).Text <> "" Or PageControl("TextBox_OUTPUT", n).Text <> "" Then If MsgBox("INPUT AND/OR OUTPUT NOT EMPTY", MsgBoxStyle.Exclamation, "MESSAGE") = MsgBoxResult.Ok Then Exit Sub

        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.InitialDirectory = Directory.GetCurrentDirectory
        OpenFileDialog1.Filter = "TXT Files (*.txt*)|*.txt"
        input_string = ""
        output_string = ""
        counter = 0
        info_ok = 0
        TestTable(n).Clear()
        Me.Cursor = Cursors.WaitCursor
        Try
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Using thefile As StreamReader = New StreamReader(OpenFileDialog1.FileName)
                ' Seeded with an apostrophe line so the first pass skips parsing and only reads
                ' the first file line.
                line = "''''"
                Do Until line Is Nothing
                    ' Keeps the form repainting while a long file is read on the UI thread.
                    Application.DoEvents()
                    ' Comment and blank lines are dropped here, so PortDataReceived_Tn only sees
                    ' header and data lines.
                    If Strings.Left(line, 1) <> "'" And line <> "" Then
                        TempBuffer = System.Text.Encoding.ASCII.GetBytes(line)
                        ' The line reaches PortDataReceived_Tn through the shared TempBuffer
                        ' field, not as an argument.
                        PortDataReceived_Tn(n)
                    End If
                    line = thefile.ReadLine
                Loop
                End Using
            End If
        Catch ex As Exception
            MsgBox("THE FILE COULD NOT BE OPENED" & vbCrLf & "Error message:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ERROR")
        End Try
        PageControl("TextBox_INPUT", n).Text = input_string
        PageControl("TextBox_OUTPUT", n).Text = output_string
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>PortDataReceived_T1 for page n: header lines fill empty boxes, data rows go to its table.</summary>
    Sub PortDataReceived_Tn(n As Integer)
        input_string = input_string + (System.Text.Encoding.ASCII.GetString(TempBuffer)) + vbNewLine
        line = (System.Text.Encoding.ASCII.GetString(TempBuffer))
        If Strings.Left(line, 1) = "'" Then Exit Sub

        CH = line.Split(StringSeparators, StringSplitOptions.None)
        ' Shifts the split fields one place right so CH(1) holds the first field and CH(0) the
        ' counter. The line must split into at least six pieces, or these indices throw.
        For i = 5 To 1 Step -1
            CH(i) = CH(i - 1)
        Next
        CH(0) = counter.ToString
        Dim coefficients = {"TextBox_COEF_A", "TextBox_COEF_B", "TextBox_COEF_C", "TextBox_COEF_T"}
        Dim infos = {"TextBox_TEST_NAME", "TextBox_TEST_N", "TextBox_MGR", "TextBox_TRIG_PORT"}

        If info_ok = 1 Then
            ' A, B and C are forces (coefficient x 0.00980665); T is divided by its coefficient.
            For k = 2 To 4
                ' A raw reading of 1000 with a coefficient of 0.5 gives 1000 × 0.5 × 0.00980665 ≈
                ' 4.90 N.
                temp = Double.Parse(CH(k)) * PageControl(coefficients(k - 2), n).Text * 0.00980665
                CH(k) = Math.Round(temp, 2).ToString
            Next
            temp = Double.Parse(CH(5)) / PageControl(coefficients(3), n).Text
            CH(5) = Math.Round(temp, 2).ToString
            TestTable(n).Rows.Add(CH(0), CH(1), CH(2), CH(3), CH(4), CH(5))
            output_string = output_string + String.Join(";", CH, 0, 6) + Environment.NewLine
        End If

        ' The first parsed line holds the coefficients; boxes already filled by the user are kept.
        If counter = 0 And info_ok = 0 Then
            For k = 0 To 3
                If PageControl(coefficients(k), n).Text = "" Then PageControl(coefficients(k), n).Text = Double.Parse(CH(k + 2)).ToString
            Next
        End If

        ' The second line holds the test details. Resetting counter before the increment below
        ' makes the first data row number 1.
        If counter = 1 And info_ok = 0 Then
            For k = 0 To 3
                If PageControl(infos(k), n).Text = "" Then PageControl(infos(k), n).Text = CH(k + 2)
            Next
            counter = 0
            info_ok = 1
        End If

        counter = counter + 1
    End Sub

    Private Sub CheckBox_Grid_Tn_CheckedChanged(sender As Object, e As EventArgs)
        Dim n = PageOf(sender)
        Dim area = PageControl("Chart", n).ChartAreas("ChartArea_T" & n)
        ' "CheckBox_X…" names select the X axis, all others Y. Names containing "_Mg_" switch the
        ' major grid, the rest (such as Xmg) the minor grid.
        Dim axis = If(sender.Name.StartsWith("CheckBox_X"), area.AxisX, area.AxisY)
        If sender.Name.Contains("_Mg_") Then axis.MajorGrid.Enabled = sender.Checked Else axis.MinorGrid.Enabled = sender.Checked
    End Sub

    Private Sub TextBox_Y_Tn_TextChanged(sender As Object, e As EventArgs)
        Dim n = PageOf(sender)
        Dim axis = PageControl("Chart", n).ChartAreas("ChartArea_T" & n).AxisY
        Dim is_min As Boolean = sender.Name.StartsWith("TextBox_Ymin")
        If sender.Text <> "" Then
            Try
                ' Text that is not a number, such as a lone minus sign while typing, is ignored
                ' and the axis keeps its limit.
                If is_min Then axis.Minimum = Double.Parse(sender.Text) Else axis.Maximum = Double.Parse(sender.Text)
            Catch ex As Exception
            End Try
        ElseIf is_min Then
            ' An empty box restores the range of the page's last plot.
            axis.Minimum = Math.Round(Tn_y_min_abs(n), 2)
        Else
            axis.Maximum = Math.Round(Tn_y_max_abs(n), 2)
        End If
    End Sub

    Private Sub Button_RESET_Tn_Click(sender As Object, e As EventArgs)
        Dim n = PageOf(sender)
        HideLabels_Tn(n)
        PageControl("Chart", n).ChartAreas("ChartArea_T" & n).Visible = False
        For Each channel In test_channels
            PageControl("Chart", n).Series("T" & n & "_" & channel).Points.Clear()
            PageControl("CheckBox_" & channel, n).Checked = False
        Next
        TestTable(n).Clear()
        For Each box_name In {"INPUT", "OUTPUT", "Xmin", "Ymin", "Xmax", "Ymax", "COEF_A", "COEF_B", "COEF_C", "COEF_T", "TEST_N", "TRIG_PORT", "TEST_NAME", "MGR", "NOTES"}
            PageControl("TextBox_" & box_name, n).Clear()
        Next
        For Each box_name In {"X_Mg", "Y_Mg", "Xmg", "Ymg", "WAIVER"}
            PageControl("CheckBox_" & box_name, n).Checked = False
        Next
        ' The defaults a reset page starts from: waiver 0.5, incremental detection on with 3
        ' samples, and a steady state of 0.25 s.
        PageControl("TextBox_WAIVER", n).Text = "0.5"
        PageControl("CheckBox_INCREMENTAL", n).Checked = True
        PageControl("TextBox_INCREMENTS", n).Text = "3"
        PageControl("TextBox_STEADY_STATE", n).Text = "0.25"
    End Sub

    ''' <summary>
    ''' Button_ENG_T8_Click for pages 1 to 7: the ENG curve of the last plotted burn from the page's
    ''' table.
    ''' </summary>
    Private Sub Button_ENG_Tn_Click(sender As Object, e As EventArgs) Handles Button_ENG_T1.Click, Button_ENG_T2.Click, Button_ENG_T3.Click, Button_ENG_T4.Click, Button_ENG_T5.Click, Button_ENG_T6.Click, Button_ENG_T7.Click
        Dim n = PageOf(sender)
        Dim table = TestTable(n)
        ' Reads the shared burn fields, so the curve uses the start, end and baseline of whichever
        ' page was analysed last.
        ResetEng()
        TextBox_ENG_MGR.Text = PageControl("TextBox_MGR", n).Text
        ' The code joins the class and the rounded average force: class "B" with Favg 4.4 gives
        ' "B4".
        TextBox_ENG_CODE.Text = motor_class & Math.Round(favg, 0).ToString
        temp_string = ""
        ' Only columns 2 and 3 (channels CHA and CHB) are considered.
        For column As Integer = 2 To 3
            If PageControl("CheckBox_" & test_channels(column - 2), n).Checked Then
                ' Starts one row after the start, so the point at time 0 is left out.
                For row_index As Integer = (f_start_position + 1) To f_end_position
                    x = Math.Round(Double.Parse(CStr(table.Rows(row_index).Item(1))) - f_start_time, 3)
                    y = Math.Round(Double.Parse(CStr(table.Rows(row_index).Item(column))) - f_start_value, 3)
                    temp_string = temp_string & x.ToString & " " & y.ToString & vbCrLf
                    Chart_ENG.Series("ENG").Points.AddXY(x, y)
                Next
                ' A closing zero-thrust point one sample step past the end, when the last reading
                ' is not zero.
                If Math.Round(Double.Parse(CStr(table.Rows(f_end_position).Item(column))), 3) <> 0 Then
                    ' The end time from the start plus one last step: an end at 1.50 s with a step
                    ' of 0.01 s gives a closing point at 1.51 s.
                    x = Math.Round(Double.Parse(CStr(table.Rows(f_end_position).Item(1))) - Double.Parse(CStr(table.Rows(f_start_position).Item(1))), 3) + Math.Round(Double.Parse(CStr(table.Rows(f_end_position).Item(1))) - Double.Parse(CStr(table.Rows(f_end_position - 1).Item(1))), 3)
                    temp_string = temp_string & x.ToString & " 0" & vbCrLf
                End If
                TextBox_ENG_DATA.Text = temp_string
                ' Switches to the ENG page only when a ticked channel produced data.
                TabControl1.SelectedTab = TabPage_ENG
            End If
        Next
    End Sub

End Class
