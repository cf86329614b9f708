' Plots live readings into four chart areas, one per data column, each time the output text box
' changes while real-time mode is on. Each call reads only the last row of the table dt: column 1
' gives the X value, and columns 2 to 5 feed the areas and series CHA, CHB, CHC and CHT, in that
' order. For each channel it picks Y-axis limits, either from the two shared limit boxes or, when
' those hold no number, from running extremes kept in class fields between calls. It then pads the
' limits, sets the tick interval to a fifth of the range and appends the point. Only a channel
' whose checkbox is ticked gets its area shown and the three readout labels filled. Because the
' channels run in a fixed order, the last ticked one decides what is on screen.
Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Acts as a gate flag. The live handler plots only while this equals 1, and any other value
    ''' makes every text change do nothing.
    ''' </summary>
    Private apply_button As Integer
    ''' <summary>
    ''' A second gate flag that must also equal 1 for the live handler to run.
    ''' </summary>
    Dim realtime As Integer
    ''' <summary>
    ''' For column 2 (area CHA), the _abs pair holds the lowest and highest readings seen across
    ''' calls, and these values feed the Fmin and Fmax labels. The plain pair holds the axis limits
    ''' worked out on the latest call, after padding.
    ''' </summary>
    Dim CH2_live_y_max, CH2_live_y_min, CH2_live_y_max_abs, CH2_live_y_min_abs As Double
    ''' <summary>
    ''' Same roles as the CH2 fields, for column 3 (area CHB).
    ''' </summary>
    Dim CH3_live_y_max, CH3_live_y_min, CH3_live_y_max_abs, CH3_live_y_min_abs As Double
    ''' <summary>
    ''' Same roles for column 4 (area CHC).
    ''' </summary>
    Dim CH4_live_y_max, CH4_live_y_min, CH4_live_y_max_abs, CH4_live_y_min_abs As Double
    ''' <summary>
    ''' Same roles for column 5 (area CHT).
    ''' </summary>
    Dim CH5_live_y_max, CH5_live_y_min, CH5_live_y_max_abs, CH5_live_y_min_abs As Double

    Friend WithEvents TextBox_Ymax As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Ymin As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Shows the running minimum of whichever channel is displayed.
    ''' </summary>
    Friend WithEvents Label_R5 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows the running maximum of whichever channel is displayed.
    ''' </summary>
    Friend WithEvents Label_R9 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows the latest reading of whichever channel is displayed.
    ''' </summary>
    Friend WithEvents Label_R1 As System.Windows.Forms.Label

    ''' <summary>
    ''' Runs on every change of the output text and treats the newest row of dt as the new sample.
    ''' It processes all four channels in turn, even ones whose boxes are unticked, so every series
    ''' gains a point on each call.
    ''' </summary>
    Private Sub TextBox_Output_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Output.TextChanged
        ' Every condition must hold at once. If no channel box is ticked, nothing is plotted, no
        ' point is added and the running extremes are not updated.
        If RadioButton_Real_Time.Checked = True And (CheckBox_CHA.Checked = True Or CheckBox_CHB.Checked = True Or CheckBox_CHC.Checked = True Or CheckBox_CHT.Checked = True) And realtime = 1 And Not TextBox_Output.Text = "" And apply_button = 1 Then
            If IsNumeric(TextBox_Ymin.Text) Then
                ' A box that holds no number, such as a limit still being typed, counts as empty.
                ' The same two boxes set the limits for all four channels.
                CH2_live_y_min = TextBox_Ymin.Text
            Else
                ' The running minimum is lowered when the new reading is below it. The axis
                ' minimum is then taken from it less 0.5% of its size. Example: a running minimum
                ' of 200 gives an axis minimum of 199, and one of -200 gives -201.
                If dt.Rows(dt.Rows.Count - 1)(2) < CH2_live_y_min_abs Then
                    ' The running minimum is updated here, so the matching check after the axis
                    ' work finds nothing left to change on this path.
                    CH2_live_y_min_abs = dt.Rows(dt.Rows.Count - 1)(2)
                    CH2_live_y_min = CH2_live_y_min_abs
                    If CH2_live_y_min > 0 Then
                        CH2_live_y_min = CH2_live_y_min - System.Math.Abs(CH2_live_y_min * 0.005)
                    Else
                        CH2_live_y_min = CH2_live_y_min - System.Math.Abs(CH2_live_y_min * 0.005)
                    End If
                Else
                    ' When the reading is not a new low, the axis minimum still comes from the
                    ' stored extreme, so the limits never shrink back as readings rise.
                    CH2_live_y_min = CH2_live_y_min_abs
                    If CH2_live_y_min > 0 Then
                        CH2_live_y_min = CH2_live_y_min - System.Math.Abs(CH2_live_y_min * 0.005)
                    Else
                        CH2_live_y_min = CH2_live_y_min - System.Math.Abs(CH2_live_y_min * 0.005)
                    End If
                End If
            End If
            If IsNumeric(TextBox_Ymax.Text) Then
                CH2_live_y_max = TextBox_Ymax.Text
            Else
                ' Mirror of the minimum. Example: a running maximum of 400 gives an axis maximum
                ' of 402, and one of -400 gives -398.
                If dt.Rows(dt.Rows.Count - 1)(2) > CH2_live_y_max_abs Then
                    CH2_live_y_max_abs = dt.Rows(dt.Rows.Count - 1)(2)
                    CH2_live_y_max = CH2_live_y_max_abs
                    If CH2_live_y_max > 0 Then
                        CH2_live_y_max = CH2_live_y_max + System.Math.Abs(CH2_live_y_max * 0.005)
                    Else
                        CH2_live_y_max = CH2_live_y_max + System.Math.Abs(CH2_live_y_max * 0.005)
                    End If
                Else
                    CH2_live_y_max = CH2_live_y_max_abs
                    If CH2_live_y_max > 0 Then
                        CH2_live_y_max = CH2_live_y_max + System.Math.Abs(CH2_live_y_max * 0.005)
                    Else
                        CH2_live_y_max = CH2_live_y_max + System.Math.Abs(CH2_live_y_max * 0.005)
                    End If
                End If
            End If

            ' The user can type limits in either order. Example: Ymin 10 and Ymax 0 are swapped to
            ' 0 and 10 before padding, which then gives an axis of -2 to 12.
            If CH2_live_y_min > CH2_live_y_max Then
                temp = CH2_live_y_max
                CH2_live_y_max = CH2_live_y_min
                CH2_live_y_min = temp
            End If
            ' Both branches pad by 2 on each side, and the interval is a fifth of the range
            ' rounded to 3 decimals. Example with running extremes 200 and 400: 199 and 402 become
            ' 197 and 404, and the interval is 207 / 5 = 41.4.
            If CH2_live_y_min = CH2_live_y_max Then
                CH2_live_y_min = CH2_live_y_min - 2
                CH2_live_y_max = CH2_live_y_max + 2
                Chart1.ChartAreas("CHA").AxisY.Interval = System.Math.Round((CH2_live_y_max - CH2_live_y_min) / 5, 3)
            Else
                CH2_live_y_min = CH2_live_y_min - 2
                CH2_live_y_max = CH2_live_y_max + 2
                Chart1.ChartAreas("CHA").AxisY.Interval = System.Math.Round((CH2_live_y_max - CH2_live_y_min) / 5, 3)
            End If

            ' Keeps the running extremes current even when typed limits skipped the branches
            ' above, so the min and max labels still track the real readings.
            If (dt.Rows(dt.Rows.Count() - 1)(2) < CH2_live_y_min_abs) Then
                CH2_live_y_min_abs = dt.Rows(dt.Rows.Count() - 1)(2)
            End If
            If (dt.Rows(dt.Rows.Count() - 1)(2) > CH2_live_y_max_abs) Then
                CH2_live_y_max_abs = dt.Rows(dt.Rows.Count() - 1)(2)
            End If

            ' Showing this channel hides the other three areas. If several boxes are ticked, the
            ' blocks that run later overwrite these labels and visibility settings, so CHT wins
            ' over CHC, CHC over CHB and CHB over CHA.
            If CheckBox_CHA.Checked = True Then
                HideLabels()
                Label_R1.Text = "F=" + dt.Rows(dt.Rows.Count - 1)(2).ToString + " N"
                Label_R5.Text = "Fmin=" + CH2_live_y_min_abs.ToString + " N"
                Label_R9.Text = "Fmax=" + CH2_live_y_max_abs.ToString + " N"

                Label_R1.Visible = True
                Label_R5.Visible = True
                Label_R9.Visible = True

                Chart1.ChartAreas("CHB").Visible = False
                Chart1.ChartAreas("CHC").Visible = False
                Chart1.ChartAreas("CHT").Visible = False
                Chart1.ChartAreas("CHA").Visible = True

                Chart1.ChartAreas("CHA").AxisY.LabelStyle.Enabled = True
                Chart1.ChartAreas("CHA").AxisX.IntervalAutoMode = CType(-1, DataVisualization.Charting.IntervalAutoMode)
                Chart1.ChartAreas("CHA").CursorX.IsUserEnabled = True
                Chart1.ChartAreas("CHA").CursorX.IsUserSelectionEnabled = True

                Chart1.ChartAreas("CHA").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
                Chart1.ChartAreas("CHA").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            End If

            ' The limits are rounded to 2 decimals only when they are applied. Example: a running
            ' minimum of 3.7 gives 3.7 - 0.0185 = 3.6815, minus 2 is 1.6815, which shows as 1.68.
            Chart1.ChartAreas("CHA").AxisY.Minimum = System.Math.Round(CH2_live_y_min, 2)
            Chart1.ChartAreas("CHA").AxisY.Maximum = System.Math.Round(CH2_live_y_max, 2)

            ' X comes from column 1 and Y from column 2 of the same last row. Points keep
            ' accumulating in the series even while its area is hidden.
            Chart1.Series("CHA").Points.AddXY(dt.Rows(dt.Rows.Count - 1)(1), dt.Rows(dt.Rows.Count - 1)(2))

            ' Uses the chart library's keywords so that hovering a point shows its axis label and
            ' Y value.
            Chart1.Series("CHA").ToolTip = "#AXISLABEL : #VALY"

            ' Column 3 goes through the same limit logic as column 2.
            If IsNumeric(TextBox_Ymin.Text) Then
                CH3_live_y_min = TextBox_Ymin.Text
            Else
                If dt.Rows(dt.Rows.Count - 1)(3) < CH3_live_y_min_abs Then
                    CH3_live_y_min_abs = dt.Rows(dt.Rows.Count - 1)(3)
                    CH3_live_y_min = CH3_live_y_min_abs
                    If CH3_live_y_min > 0 Then
                        CH3_live_y_min = CH3_live_y_min - System.Math.Abs(CH3_live_y_min * 0.005)
                    Else
                        CH3_live_y_min = CH3_live_y_min - System.Math.Abs(CH3_live_y_min * 0.005)
                    End If
                Else
                    CH3_live_y_min = CH3_live_y_min_abs
                    If CH3_live_y_min > 0 Then
                        CH3_live_y_min = CH3_live_y_min - System.Math.Abs(CH3_live_y_min * 0.005)
                    Else
                        CH3_live_y_min = CH3_live_y_min - System.Math.Abs(CH3_live_y_min * 0.005)
                    End If
                End If
            End If
            If IsNumeric(TextBox_Ymax.Text) Then
                CH3_live_y_max = TextBox_Ymax.Text
            Else
                If dt.Rows(dt.Rows.Count - 1)(3) > CH3_live_y_max_abs Then
                    CH3_live_y_max_abs = dt.Rows(dt.Rows.Count - 1)(3)
                    CH3_live_y_max = CH3_live_y_max_abs
                    If CH3_live_y_max > 0 Then
                        CH3_live_y_max = CH3_live_y_max + System.Math.Abs(CH3_live_y_max * 0.005)
                    Else
                        CH3_live_y_max = CH3_live_y_max + System.Math.Abs(CH3_live_y_max * 0.005)
                    End If
                Else
                    CH3_live_y_max = CH3_live_y_max_abs
                    If CH3_live_y_max > 0 Then
                        CH3_live_y_max = CH3_live_y_max + System.Math.Abs(CH3_live_y_max * 0.005)
                    Else
                        CH3_live_y_max = CH3_live_y_max + System.Math.Abs(CH3_live_y_max * 0.005)
                    End If
                End If
            End If

            If CH3_live_y_min > CH3_live_y_max Then
                temp = CH3_live_y_max
                CH3_live_y_max = CH3_live_y_min
                CH3_live_y_min = temp
            End If

            ' For CHB the ±2 padding comes before the equality test, unlike CHA, where it is
            ' applied inside both branches.
            CH3_live_y_min = CH3_live_y_min - 2
            CH3_live_y_max = CH3_live_y_max + 2

            If CH3_live_y_min = CH3_live_y_max Then
                CH3_live_y_min = CH3_live_y_min - 3
                CH3_live_y_max = CH3_live_y_max + 3
                Chart1.ChartAreas("CHB").AxisY.Interval = System.Math.Round((CH3_live_y_max - CH3_live_y_min) / 5, 3)
            Else
                Chart1.ChartAreas("CHB").AxisY.Interval = System.Math.Round((CH3_live_y_max - CH3_live_y_min) / 5, 3)
            End If

            If (dt.Rows(dt.Rows.Count() - 1)(3) < CH3_live_y_min_abs) Then
                CH3_live_y_min_abs = dt.Rows(dt.Rows.Count() - 1)(3)
            End If
            If (dt.Rows(dt.Rows.Count() - 1)(3) > CH3_live_y_max_abs) Then
                CH3_live_y_max_abs = dt.Rows(dt.Rows.Count() - 1)(3)
            End If

            If CheckBox_CHB.Checked = True Then
                HideLabels()
                Label_R1.Text = "F=" + dt.Rows(dt.Rows.Count - 1)(3).ToString + " N"
                Label_R5.Text = "Fmin=" + CH3_live_y_min_abs.ToString + " N"
                Label_R9.Text = "Fmax=" + CH3_live_y_max_abs.ToString + " N"

                Label_R1.Visible = True
                Label_R5.Visible = True
                Label_R9.Visible = True

                Chart1.ChartAreas("CHA").Visible = False
                Chart1.ChartAreas("CHC").Visible = False
                Chart1.ChartAreas("CHT").Visible = False
                Chart1.ChartAreas("CHB").Visible = True

                Chart1.ChartAreas("CHB").AxisY.LabelStyle.Enabled = True
                Chart1.ChartAreas("CHB").AxisX.IntervalAutoMode = CType(-1, DataVisualization.Charting.IntervalAutoMode)
                Chart1.ChartAreas("CHB").CursorX.IsUserEnabled = True
                Chart1.ChartAreas("CHB").CursorX.IsUserSelectionEnabled = True

                Chart1.ChartAreas("CHB").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
                Chart1.ChartAreas("CHB").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            End If

            Chart1.ChartAreas("CHB").AxisY.Minimum = System.Math.Round(CH3_live_y_min, 2)
            Chart1.ChartAreas("CHB").AxisY.Maximum = System.Math.Round(CH3_live_y_max, 2)

            Chart1.Series("CHB").Points.AddXY(dt.Rows(dt.Rows.Count - 1)(1), dt.Rows(dt.Rows.Count - 1)(3))

            Chart1.Series("CHB").ToolTip = "#AXISLABEL : #VALY"

            ' Column 4 uses the same limit logic, but it pads only when the two limits are equal,
            ' and the interval is rounded to 2 decimals.
            If IsNumeric(TextBox_Ymin.Text) Then
                CH4_live_y_min = TextBox_Ymin.Text
            Else
                If dt.Rows(dt.Rows.Count - 1)(4) < CH4_live_y_min_abs Then
                    CH4_live_y_min_abs = dt.Rows(dt.Rows.Count - 1)(4)
                    CH4_live_y_min = CH4_live_y_min_abs
                    If CH4_live_y_min > 0 Then
                        CH4_live_y_min = CH4_live_y_min - System.Math.Abs(CH4_live_y_min * 0.005)
                    Else
                        CH4_live_y_min = CH4_live_y_min - System.Math.Abs(CH4_live_y_min * 0.005)
                    End If
                Else
                    CH4_live_y_min = CH4_live_y_min_abs
                    If CH4_live_y_min > 0 Then
                        CH4_live_y_min = CH4_live_y_min - System.Math.Abs(CH4_live_y_min * 0.005)
                    Else
                        CH4_live_y_min = CH4_live_y_min - System.Math.Abs(CH4_live_y_min * 0.005)
                    End If
                End If
            End If
            If IsNumeric(TextBox_Ymax.Text) Then
                CH4_live_y_max = TextBox_Ymax.Text
            Else
                If dt.Rows(dt.Rows.Count - 1)(4) > CH4_live_y_max_abs Then
                    CH4_live_y_max_abs = dt.Rows(dt.Rows.Count - 1)(4)
                    CH4_live_y_max = CH4_live_y_max_abs
                    If CH4_live_y_max > 0 Then
                        CH4_live_y_max = CH4_live_y_max + System.Math.Abs(CH4_live_y_max * 0.005)
                    Else
                        CH4_live_y_max = CH4_live_y_max + System.Math.Abs(CH4_live_y_max * 0.005)
                    End If
                Else
                    CH4_live_y_max = CH4_live_y_max_abs
                    If CH4_live_y_max > 0 Then
                        CH4_live_y_max = CH4_live_y_max + System.Math.Abs(CH4_live_y_max * 0.005)
                    Else
                        CH4_live_y_max = CH4_live_y_max + System.Math.Abs(CH4_live_y_max * 0.005)
                    End If
                End If
            End If

            If CH4_live_y_min > CH4_live_y_max Then
                temp = CH4_live_y_max
                CH4_live_y_max = CH4_live_y_min
                CH4_live_y_min = temp
            End If
            ' Example, equal limits: typed 5 and 5 become 4 and 6, with an interval of 0.4.
            ' Example, distinct limits with running extremes 20 and 30: 19.9 and 30.15 are used
            ' unpadded, and the interval is 10.25 / 5 = 2.05.
            If CH4_live_y_min = CH4_live_y_max Then
                CH4_live_y_min = CH4_live_y_min - 1
                CH4_live_y_max = CH4_live_y_max + 1
                Chart1.ChartAreas("CHC").AxisY.Interval = System.Math.Round((CH4_live_y_max - CH4_live_y_min) / 5, 2)
            Else
                Chart1.ChartAreas("CHC").AxisY.Interval = System.Math.Round((CH4_live_y_max - CH4_live_y_min) / 5, 2)
            End If

            If (dt.Rows(dt.Rows.Count() - 1)(4) < CH4_live_y_min_abs) Then
                CH4_live_y_min_abs = dt.Rows(dt.Rows.Count() - 1)(4)
            End If
            If (dt.Rows(dt.Rows.Count() - 1)(4) > CH4_live_y_max_abs) Then
                CH4_live_y_max_abs = dt.Rows(dt.Rows.Count() - 1)(4)
            End If

            If CheckBox_CHC.Checked = True Then
                HideLabels()
                ' This channel's readout uses the CHC prefix and a C unit instead of the force
                ' labels used for columns 2 and 3.
                Label_R1.Text = "CHC=" + dt.Rows(dt.Rows.Count - 1)(4).ToString + " C"
                Label_R5.Text = "CHCmin=" + CH4_live_y_min_abs.ToString + " C"
                Label_R9.Text = "CHCmax=" + CH4_live_y_max_abs.ToString + " C"

                Label_R1.Visible = True
                Label_R5.Visible = True
                Label_R9.Visible = True

                Chart1.ChartAreas("CHA").Visible = False
                Chart1.ChartAreas("CHB").Visible = False
                Chart1.ChartAreas("CHT").Visible = False
                Chart1.ChartAreas("CHC").Visible = True

                Chart1.ChartAreas("CHC").AxisY.LabelStyle.Enabled = True
                Chart1.ChartAreas("CHC").AxisX.IntervalAutoMode = CType(-1, DataVisualization.Charting.IntervalAutoMode)
                Chart1.ChartAreas("CHC").CursorX.IsUserEnabled = True
                Chart1.ChartAreas("CHC").CursorX.IsUserSelectionEnabled = True

                Chart1.ChartAreas("CHC").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
                Chart1.ChartAreas("CHC").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            End If

            Chart1.ChartAreas("CHC").AxisY.Minimum = System.Math.Round(CH4_live_y_min, 2)
            Chart1.ChartAreas("CHC").AxisY.Maximum = System.Math.Round(CH4_live_y_max, 2)

            Chart1.Series("CHC").Points.AddXY(dt.Rows(dt.Rows.Count - 1)(1), dt.Rows(dt.Rows.Count - 1)(4))

            Chart1.Series("CHC").ToolTip = "#AXISLABEL : #VALY"

            ' Column 5 follows the same rules as column 4: ±1 padding only when the limits are
            ' equal, and an interval rounded to 2 decimals.
            If IsNumeric(TextBox_Ymin.Text) Then
                CH5_live_y_min = TextBox_Ymin.Text
            Else
                If dt.Rows(dt.Rows.Count - 1)(5) < CH5_live_y_min_abs Then
                    CH5_live_y_min_abs = dt.Rows(dt.Rows.Count - 1)(5)
                    CH5_live_y_min = CH5_live_y_min_abs
                    If CH5_live_y_min > 0 Then
                        CH5_live_y_min = CH5_live_y_min - System.Math.Abs(CH5_live_y_min * 0.005)
                    Else
                        CH5_live_y_min = CH5_live_y_min - System.Math.Abs(CH5_live_y_min * 0.005)
                    End If
                Else
                    CH5_live_y_min = CH5_live_y_min_abs
                    If CH5_live_y_min > 0 Then
                        CH5_live_y_min = CH5_live_y_min - System.Math.Abs(CH5_live_y_min * 0.005)
                    Else
                        CH5_live_y_min = CH5_live_y_min - System.Math.Abs(CH5_live_y_min * 0.005)
                    End If
                End If
            End If
            If IsNumeric(TextBox_Ymax.Text) Then
                CH5_live_y_max = TextBox_Ymax.Text
            Else
                If dt.Rows(dt.Rows.Count - 1)(5) > CH5_live_y_max_abs Then
                    CH5_live_y_max_abs = dt.Rows(dt.Rows.Count - 1)(5)
                    CH5_live_y_max = CH5_live_y_max_abs
                    If CH5_live_y_max > 0 Then
                        CH5_live_y_max = CH5_live_y_max + System.Math.Abs(CH5_live_y_max * 0.005)
                    Else
                        CH5_live_y_max = CH5_live_y_max + System.Math.Abs(CH5_live_y_max * 0.005)
                    End If
                Else
                    CH5_live_y_max = CH5_live_y_max_abs
                    If CH5_live_y_max > 0 Then
                        CH5_live_y_max = CH5_live_y_max + System.Math.Abs(CH5_live_y_max * 0.005)
                    Else
                        CH5_live_y_max = CH5_live_y_max + System.Math.Abs(CH5_live_y_max * 0.005)
                    End If
                End If
            End If

            If CH5_live_y_min > CH5_live_y_max Then
                temp = CH5_live_y_max
                CH5_live_y_max = CH5_live_y_min
                CH5_live_y_min = temp
            End If
            If CH5_live_y_min = CH5_live_y_max Then
                CH5_live_y_min = CH5_live_y_min - 1
                CH5_live_y_max = CH5_live_y_max + 1
                Chart1.ChartAreas("CHT").AxisY.Interval = System.Math.Round((CH5_live_y_max - CH5_live_y_min) / 5, 2)
            Else
                Chart1.ChartAreas("CHT").AxisY.Interval = System.Math.Round((CH5_live_y_max - CH5_live_y_min) / 5, 2)
            End If

            If (dt.Rows(dt.Rows.Count() - 1)(5) < CH5_live_y_min_abs) Then
                CH5_live_y_min_abs = dt.Rows(dt.Rows.Count() - 1)(5)
            End If
            If (dt.Rows(dt.Rows.Count() - 1)(5) > CH5_live_y_max_abs) Then
                CH5_live_y_max_abs = dt.Rows(dt.Rows.Count() - 1)(5)
            End If

            ' This is the last block to run, so when its box is ticked, its area and labels are
            ' what remain visible after the call.
            If CheckBox_CHT.Checked = True Then
                HideLabels()
                ' The readout for this channel carries no unit suffix.
                Label_R1.Text = "T=" + dt.Rows(dt.Rows.Count - 1)(5).ToString
                Label_R5.Text = "Tmin=" + CH5_live_y_min_abs.ToString
                Label_R9.Text = "Tmax=" + CH5_live_y_max_abs.ToString

                Label_R1.Visible = True
                Label_R5.Visible = True
                Label_R9.Visible = True

                Chart1.ChartAreas("CHA").Visible = False
                Chart1.ChartAreas("CHB").Visible = False
                Chart1.ChartAreas("CHC").Visible = False
                Chart1.ChartAreas("CHT").Visible = True

                Chart1.ChartAreas("CHT").AxisY.LabelStyle.Enabled = True
                Chart1.ChartAreas("CHT").AxisX.IntervalAutoMode = CType(-1, DataVisualization.Charting.IntervalAutoMode)
                Chart1.ChartAreas("CHT").CursorX.IsUserEnabled = True
                Chart1.ChartAreas("CHT").CursorX.IsUserSelectionEnabled = True

                Chart1.ChartAreas("CHT").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
                Chart1.ChartAreas("CHT").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            End If

            Chart1.ChartAreas("CHT").AxisY.Minimum = System.Math.Round(CH5_live_y_min, 2)
            Chart1.ChartAreas("CHT").AxisY.Maximum = System.Math.Round(CH5_live_y_max, 2)

            Chart1.Series("CHT").Points.AddXY(dt.Rows(dt.Rows.Count - 1)(1), dt.Rows(dt.Rows.Count - 1)(5))

            Chart1.Series("CHT").ToolTip = "#AXISLABEL : #VALY"
        End If
    End Sub

End Class
