' Analyzes a recorded run in DataTable dt, where column 1 is each row's time and columns 2 to 5
' feed the chart areas CHA, CHB, CHC and CHT. For CHA and CHB, PlotOffLine finds the burn's start
' and end rows from a rising run, a threshold above row 0's reading, or the Xmin/Xmax boxes. It
' then derives peak, average, trapezoidal impulse, Mgr, Isp and a class from baseline-subtracted
' readings. For CHC and CHT it takes the region from the boxes or the shared position fields and
' reports the raw peak and mean. Positions are written back to the Xmin/Xmax boxes, so later
' blocks and later calls reuse them.
Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Y-axis limits for the four chart areas: CH2_* for CHA, CH3_* for CHB, CH4_* for CHC and
    ''' CH5_* for CHT. As class fields they keep their values between calls. This matters for CHC
    ''' and CHT, where an empty Ymin box leaves the minimum unchanged.
    ''' </summary>
    Dim CH2_y_min_abs, CH2_y_max_abs, CH3_y_min_abs, CH3_y_max_abs As Double
    Dim CH4_y_min_abs, CH4_y_max_abs, CH5_y_min_abs, CH5_y_max_abs As Double
    ''' <summary>
    ''' Row bounds for the scans: x_min is 1, so loops start at x_min - 1 = row 0, and x_max is the
    ''' last row index, Rows.Count - 1.
    ''' </summary>
    Dim x_min, x_max As Integer
    ''' <summary>
    ''' Scratch readings for the rising-run test. A window of N rows refreshes only y1 to yN, so
    ''' higher ones may still hold values from an earlier window size. The end-detection loops also
    ''' reuse y1.
    ''' </summary>
    Dim y1, y2, y3, y4, y5, y6, y7, y8, y9, y10 As Double
    ''' <summary>
    ''' Results of the burn analysis: f_end_time is the elapsed time from the start row to the end
    ''' row, and fmax_value and fmax_time are the peak and its elapsed time. ito is the trapezoidal
    ''' integral and isp the ratio derived from it. mgr, mgr_start and mgr_end give the Mgr figure
    ''' taken from the readings just before and after the burn.
    ''' </summary>
    Dim f_end_time, fmax_value, fmax_time, ito, isp, mgr, mgr_start, mgr_end As Double
    ''' <summary>
    ''' steady_state is the elapsed time that must pass before an end can be accepted, waiver is the
    ''' threshold for the observation method, and tburn is the rounded burn time shown on screen.
    ''' </summary>
    Dim steady_state, waiver, tburn As Double
    ''' <summary>
    ''' Band name paired with motor_class by the ito classification; it is assigned only when ito
    ''' falls inside one of the listed bands.
    ''' </summary>
    Dim motor_level As String

    ''' <summary>
    ''' Runs the analysis and plotting for each checked channel in the fixed order CHA, CHB, CHC,
    ''' CHT. Every block rewrites the same result labels, so with several channels checked the
    ''' labels end up showing the last block to finish. A rejected region makes the whole Sub
    ''' return, so channels after it are not drawn in that call.
    ''' </summary>
    Public Sub PlotOffLine()
        ' All four areas start hidden. Each channel block shows its own area only after its region
        ' passes the start/end check, so unchecked or rejected channels stay hidden.
        Chart1.ChartAreas("CHA").Visible = False
        Chart1.ChartAreas("CHB").Visible = False
        Chart1.ChartAreas("CHC").Visible = False
        Chart1.ChartAreas("CHT").Visible = False
        '---------------
        If CheckBox_CHA.Checked = True Then
            ' Only the start and end marker series are cleared here. The main CHA series is
            ' cleared later, just before plotting, so an early exit leaves its old points in
            ' place.
            Chart1.Series("START_CHA").Points.Clear()
            Chart1.Series("END_CHA").Points.Clear()

            ' With 100 rows, x_min - 1 is row 0 and x_max is 99.
            x_min = 1
            x_max = dt.Rows.Count - 1
            '********************************************
            '****** DETECT BURN REGIONS AUTOMATICALLY ***
            '********************************************
            If CheckBox_incremental.Checked = True Then
                ' Rising-run detection: the increments box gives the run length N and is compared
                ' as a number. At most one of the blocks for N = 2 to 10 can match. Any other
                ' value runs none of them, leaving the start fields as they were.
                If TextBox_increments.Text = 2 Then
                    ' i runs up to x_max - 2 so that i + 1 stays inside the table. In general a
                    ' window of N rows ends at row x_max - 1, so the last row never takes part.
                    For i As Integer = x_min - 1 To x_max - 2
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))

                        ' A single strict increase marks the start. Equal readings do not count,
                        ' so a flat trace never triggers.
                        If (y1 < y2) Then
                            f_start_position = i
                            ' f_start_time holds the absolute time of the start row; every plotted
                            ' and reported time below is measured from it.
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            ' The baseline f_start_value is the reading one row before the start,
                            ' so the first rising reading is already measured above it. At row 0
                            ' there is no earlier row, so the start reading itself is used.
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            ' Exit For keeps the first matching window; without it a later rise
                            ' would overwrite the start.
                            Exit For
                        End If
                    Next
                End If

                ' Example for N = 3 with readings 5, 5, 6, 7, 8 from row 0: i = 0 fails on 5 < 5,
                ' and i = 1 passes with 5 < 6 < 7. The start is row 1, and the baseline is row 0's
                ' reading, 5.
                If TextBox_increments.Text = 3 Then
                    For i As Integer = x_min - 1 To x_max - 3
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))

                        ' And evaluates every comparison rather than stopping early, which does no
                        ' harm because the comparisons have no side effects. All of them must hold
                        ' for the window to be strictly increasing.
                        If (y1 < y2 And y2 < y3) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                If TextBox_increments.Text = 4 Then

                    ' Each larger N shortens the scan by one row, here to x_max - 4, so the window
                    ' top i + 3 stays at most x_max - 1.
                    For i As Integer = x_min - 1 To x_max - 4
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))

                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))

                        ' Longer runs ignore short upticks of noise, since N rows need N - 1
                        ' consecutive increases before a start is accepted.
                        If (y1 < y2 And y2 < y3 And y3 < y4) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 5 needs four consecutive increases among rows i to i + 4.
                If TextBox_increments.Text = 5 Then
                    For i As Integer = x_min - 1 To x_max - 5
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))
                        y5 = CDbl(dt.Rows(i + 4).Item(2))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 6 needs five consecutive increases among rows i to i + 5; the scan stops at
                ' x_max - 6.
                If TextBox_increments.Text = 6 Then
                    For i As Integer = x_min - 1 To x_max - 6
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))
                        y5 = CDbl(dt.Rows(i + 4).Item(2))
                        y6 = CDbl(dt.Rows(i + 5).Item(2))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 7 needs six increases over rows i to i + 6.
                If TextBox_increments.Text = 7 Then
                    For i As Integer = x_min - 1 To x_max - 7
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))
                        y5 = CDbl(dt.Rows(i + 4).Item(2))
                        y6 = CDbl(dt.Rows(i + 5).Item(2))
                        y7 = CDbl(dt.Rows(i + 6).Item(2))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 8 needs seven increases over rows i to i + 7.
                If TextBox_increments.Text = 8 Then
                    For i As Integer = x_min - 1 To x_max - 8
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))
                        y5 = CDbl(dt.Rows(i + 4).Item(2))
                        y6 = CDbl(dt.Rows(i + 5).Item(2))
                        y7 = CDbl(dt.Rows(i + 6).Item(2))
                        y8 = CDbl(dt.Rows(i + 7).Item(2))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7 And y7 < y8) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 9 needs eight increases over rows i to i + 8.
                If TextBox_increments.Text = 9 Then
                    For i As Integer = x_min - 1 To x_max - 9
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))
                        y5 = CDbl(dt.Rows(i + 4).Item(2))
                        y6 = CDbl(dt.Rows(i + 5).Item(2))
                        y7 = CDbl(dt.Rows(i + 6).Item(2))
                        y8 = CDbl(dt.Rows(i + 7).Item(2))
                        y9 = CDbl(dt.Rows(i + 8).Item(2))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7 And y7 < y8 And y8 < y9) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 10, the longest run, needs nine increases over rows i to i + 9. With 100
                ' rows, the last window tried starts at row 89 and covers rows 89 to 98.
                If TextBox_increments.Text = 10 Then
                    For i As Integer = x_min - 1 To x_max - 10
                        y1 = CDbl(dt.Rows(i + 0).Item(2))
                        y2 = CDbl(dt.Rows(i + 1).Item(2))
                        y3 = CDbl(dt.Rows(i + 2).Item(2))
                        y4 = CDbl(dt.Rows(i + 3).Item(2))
                        y5 = CDbl(dt.Rows(i + 4).Item(2))
                        y6 = CDbl(dt.Rows(i + 5).Item(2))
                        y7 = CDbl(dt.Rows(i + 6).Item(2))
                        y8 = CDbl(dt.Rows(i + 7).Item(2))
                        y9 = CDbl(dt.Rows(i + 8).Item(2))

                        y10 = CDbl(dt.Rows(i + 9).Item(2))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7 And y7 < y8 And y8 < y9 And y9 < y10) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(2))
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If

            '********************************************
            '****** DETECT BURN REGIONS BY OBSERVATION***
            '********************************************
            If CheckBox_waiver.Checked = True Then
                ' Observation method: it runs after the rising-run block and assigns the same
                ' fields, so when both boxes are checked its start replaces the rising-run start.
                ' Double.Parse reads the box using the current culture's number format.
                waiver = Double.Parse(TextBox_waiver.Text)
                ' Unlike the rising-run scan, this loop reaches x_max, so every row, including the
                ' last, is tested.
                For i As Integer = x_min - 1 To x_max
                    y1 = CDbl(dt.Rows(i + 0).Item(2))
                    ' The threshold is measured from row 0's reading, not from the previous row.
                    ' With waiver 0.5, row 0 at 2.0 and later readings 2.1, 2.3, 2.6, the start is
                    ' the 2.6 row, and its baseline is 2.3 from the row before.
                    If y1 - dt.Rows(0).Item(2) >= waiver Then
                        f_start_position = i
                        f_start_time = Double.Parse(dt.Rows(i).Item(1))
                        If f_start_position >= 1 Then
                            f_start_value = Double.Parse(dt.Rows(i - 1).Item(2))  'USE VALUE BEFORE REACHING THRUSTVST TO CALCULATE Fmax
                        Else
                            f_start_value = Double.Parse(dt.Rows(i).Item(2))
                        End If
                        Exit For
                    End If
                Next
            End If

            ' A non-empty Xmin box overrides both detection methods. The box is refilled with the
            ' computed start after each analysis, so later blocks and later calls take this branch
            ' until the box is cleared.
            If Not TextBox_Xmin.Text = "" Then
                ' The box may hold a decimal. CInt rounds to the nearest row, with halves going to
                ' the even neighbour, so 12.5 becomes row 12.
                f_start_position = CInt(Double.Parse(TextBox_Xmin.Text))
                f_start_time = Double.Parse(dt.Rows(f_start_position).Item(1))
                If f_start_position >= 1 Then
                    f_start_value = Double.Parse(dt.Rows(f_start_position - 1).Item(2))  'USE VALUE BEFORE REACHING THRUSTVST TO CALCULATE Fmax
                Else
                    f_start_value = Double.Parse(dt.Rows(f_start_position).Item(2))
                End If
            End If

            ' End detection for the rising-run method scans forward from the start row to x_max -
            ' 1. It looks for the first row whose reading has fallen back to the baseline or below
            ' after more than steady_state seconds have passed.
            If CheckBox_incremental.Checked Then
                steady_state = Double.Parse(TextBox_steady_state.Text)
                For i As Integer = f_start_position To x_max - 1
                    y1 = Double.Parse(dt.Rows(i).Item(2))

                    ' f_end_time is refreshed on every row. If no row qualifies, it is left at the
                    ' elapsed time of the last row scanned while f_end_position keeps its earlier
                    ' value.
                    f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                    ' Example with steady_state 0.5 and the start at 2.0 s: a dip to the baseline
                    ' at 2.3 s is skipped (0.3 s elapsed), and one at 2.6 s (0.6 s elapsed)
                    ' becomes the end.
                    If y1 <= f_start_value And f_end_time > steady_state Then
                        f_end_position = i
                        f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                        Exit For
                    End If
                Next
            End If

            ' Observation end detection runs after the rising-run end and assigns the same fields,
            ' so it replaces that end when both boxes are checked.
            If CheckBox_waiver.Checked = True Then
                waiver = Double.Parse(TextBox_waiver.Text)
                steady_state = Double.Parse(TextBox_steady_state.Text)

                For i As Integer = f_start_position To x_max - 1
                    ' Here the reading is taken relative to f_start_value, the row before the
                    ' start, whereas the start test used row 0.
                    y1 = Double.Parse(dt.Rows(i).Item(2)) - f_start_value
                    f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                    ' The end is the first row, after steady_state seconds, whose rise above the
                    ' baseline has dropped to the waiver or less. With baseline 2.3 and waiver
                    ' 0.5, a reading of 2.8 qualifies and 2.9 does not.
                    If y1 <= waiver And f_end_time > steady_state Then
                        f_end_position = i
                        f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                        Exit For
                    End If
                Next
            End If

            ' A non-empty Xmax box overrides the detected end. f_end_time is measured from
            ' f_start_time, so this must come after the start has been settled above.
            If Not TextBox_Xmax.Text = "" Then
                f_end_position = CInt(Double.Parse(TextBox_Xmax.Text))
                f_end_time = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            End If

            ' Rejects a region whose start is not before its end; the averaging, integration and
            ' plotting below need at least two rows.
            If f_start_position = f_end_position Or f_start_position >= f_end_position Then
                ' The dialog carries only an OK button, so acknowledging it leads to Exit Sub.
                ' That exit also skips every channel block after this one.
                If MsgBox("UNABLE TO DETECT START AND/OR END POSITION", vbExclamation, "ERROR") = vbOK Then
                    Exit Sub
                End If
            End If

            '*******************************
            '*** GET Fmax, Favg VALUES    ***
            '*******************************
            fmax_value = -1000000000
            ' Peak search over the inclusive region on baseline-subtracted readings. The starting
            ' value lies far below any expected reading, so the first row takes its place.
            For i As Integer = f_start_position To f_end_position
                ' The strict > keeps the earliest row when the peak value repeats, so fmax_time
                ' reports the first time the peak was reached.
                If Double.Parse(dt.Rows(i).Item(2)) - f_start_value > fmax_value Then
                    fmax_value = Double.Parse(dt.Rows(i).Item(2)) - f_start_value
                    fmax_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                End If
            Next

            ' favg first accumulates the baseline-subtracted readings of every row from start to
            ' end inclusive.
            favg = 0
            For i As Integer = f_start_position To f_end_position
                favg += Double.Parse(dt.Rows(i).Item(2)) - f_start_value
            Next
            ' Because of the check above, end is greater than start, so the divisor is at least 1.
            ' It counts the time steps, not the readings, so Favg is the thrust summed over the
            ' steps divided by the burn time: the impulse over Tburn, as the ENG code takes it.
            favg /= (f_end_position - f_start_position)

            '****************************************
            '*** GET Ito VALUE by TRAPEZOIDAL RULE ***
            '****************************************
            ito = 0
            ' Trapezoidal rule over each pair of neighbouring rows: the mean of the two
            ' baseline-subtracted readings times their time step. Readings 0, 4, 2 at 0.0, 0.1 and
            ' 0.2 s give 2 × 0.1 + 3 × 0.1 = 0.5. Uneven time steps are handled because each step
            ' uses its own two times.
            For i As Integer = f_start_position To f_end_position - 1
                ito += ((Double.Parse(dt.Rows(i + 0).Item(2)) - f_start_value + Double.Parse(dt.Rows(i + 1).Item(2)) - f_start_value) / 2) * (Double.Parse(dt.Rows(i + 1).Item(1)) - Double.Parse(dt.Rows(i + 0).Item(1)))
            Next

            ' A non-empty Mgr box replaces the value derived from the readings; CDbl converts it
            ' using the current culture.
            If Not TextBox_Mgr.Text = "" Then
                mgr = CDbl(TextBox_Mgr.Text)
            Else
                ' mgr_start is the reading just before the burn, from the same row and column as
                ' the baseline.
                If f_start_position >= 1 Then
                    mgr_start = Double.Parse(dt.Rows(f_start_position - 1).Item(2))
                Else
                    mgr_start = Double.Parse(dt.Rows(f_start_position).Item(2))
                End If

                ' The cascade keeps the last test that passes. mgr_end comes from row end + 10
                ' when it exists, otherwise from the furthest of end + 5 down to end + 0 inside
                ' the table; offsets 6 to 9 are never used. With 100 rows and the end at 92, end +
                ' 10 = 102 is past row 99, so row 97 is used.
                If f_end_position + 0 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 0).Item(2))
                End If
                If f_end_position + 1 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 1).Item(2))
                End If
                If f_end_position + 2 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 2).Item(2))
                End If
                If f_end_position + 3 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 3).Item(2))
                End If
                If f_end_position + 4 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 4).Item(2))
                End If
                If f_end_position + 5 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 5).Item(2))
                End If
                If f_end_position + 10 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 10).Item(2))
                End If

                ' The reading drop across the burn is divided by 0.00980665. Isp below multiplies
                ' mgr by 0.00980665002864, nearly the same constant, so for a derived mgr Isp is
                ' close to ito divided by the drop itself. A drop of 0.1 gives mgr of about
                ' 10.197, and ito 5 then gives Isp of about 50. A zero mgr makes Isp Infinity or
                ' NaN rather than raising an error, since these are Double divisions.
                mgr = (mgr_start - mgr_end) / (0.00980665)
            End If

            '**********************************
            '*** CALCULATE Isp, Impulse, Mgr***
            '**********************************
            isp = ito / (mgr * 0.00980665002864)

            ' Class bands on the unrounded ito double in width at each step, with the lower bound
            ' exclusive and the upper bound inclusive: ito = 2.5 falls in A, and 2.51 falls in B.
            ' The Ifs are independent, but the ranges do not overlap, so at most one of them
            ' assigns.
            If 0.0 < ito And ito <= 0.3125 Then
                motor_class = "1/8A"
                motor_level = "Micro"
            End If

            If 0.3125 < ito And ito <= 0.625 Then
                motor_class = "1/4A"
                motor_level = "Low Power"
            End If

            If 0.625 < ito And ito <= 1.25 Then
                motor_class = "1/2A"
                motor_level = "Low Power"
            End If

            If 1.25 < ito And ito <= 2.5 Then
                motor_class = "A"
                motor_level = "Low Power"
            End If

            If 2.5 < ito And ito <= 5 Then
                motor_class = "B"
                motor_level = "Low Power"
            End If

            If 5.0 < ito And ito <= 10 Then
                motor_class = "C"
                motor_level = "Low Power"
            End If

            If 10.0 < ito And ito <= 20 Then
                motor_class = "D"
                motor_level = "Low Power"
            End If

            If 20.0 < ito And ito <= 40 Then
                motor_class = "E"
                motor_level = "Mid Power"
            End If

            If 40.0 < ito And ito <= 80 Then
                motor_class = "F"
                motor_level = "Mid Power"
            End If

            If 80.0 < ito And ito <= 160 Then
                motor_class = "G"
                motor_level = "Mid Power"
            End If

            If 160.0 < ito And ito <= 320 Then
                motor_class = "H"
                motor_level = "Level 1"
            End If

            If 320.0 < ito And ito <= 640 Then
                motor_class = "I"
                motor_level = "Level 1"
            End If

            If 640.0 < ito And ito <= 1280 Then
                motor_class = "J"
                motor_level = "Level 2"
            End If

            If 1280.0 < ito And ito <= 2560 Then
                motor_class = "K"
                motor_level = "Level 2"
            End If

            If 2560.0 < ito And ito <= 5120 Then
                motor_class = "L"
                motor_level = "Level 2"
            End If

            If 5120.0 < ito And ito <= 10240 Then
                motor_class = "M"
                motor_level = "Level 3"
            End If

            If 10240.0 < ito And ito <= 20480 Then
                motor_class = "N"
                motor_level = "Level 3"
            End If

            ' An ito at or below 0, or above 40960, matches no band, so motor_class and
            ' motor_level keep whatever they held from an earlier block or call.
            If 20480.0 < ito And ito <= 40960 Then
                motor_class = "O"
                motor_level = "Level 3"
            End If

            ' HideLabels runs before the labels are refilled and made visible below.
            HideLabels()
            ' Writing the positions back shows them to the user and also turns them into manual
            ' overrides. The CHB, CHC and CHT blocks in this call, and every later call, read
            ' these boxes first.
            TextBox_Xmin.Text = f_start_position.ToString  'DISPLAY ON SCREEN
            TextBox_Xmax.Text = f_end_position.ToString   'DISPLAY ON SCREEN

            ' Rounding happens after classification and Isp, so those used full precision.
            ' fmax_value is rounded before it feeds the default axis maximum below.
            fmax_value = Math.Round(fmax_value, 2)
            fmax_time = Math.Round(fmax_time, 2)
            favg = Math.Round(favg, 2)
            ' tburn is f_end_time rounded to two decimals, the elapsed time from the start row to
            ' the end row.
            tburn = Math.Round(f_end_time, 2)
            isp = Math.Round(isp, 2)
            ito = Math.Round(ito, 2)
            ' Mgr is shown as a whole number.
            mgr = Math.Round(mgr, 0)

            ' Labels R1 to R11 are laid out in three groups; the CHC and CHT blocks reuse R1, R5
            ' and R9 for their own figures.
            Label_R1.Text = "Fmax=" + fmax_value.ToString + " N"
            Label_R5.Text = "Tfmax=" + fmax_time.ToString + " sec"
            Label_R9.Text = "Favg=" + favg.ToString + " N"

            Label_R2.Text = "Tburn=" + tburn.ToString + " sec"
            Label_R6.Text = "Isp=" + isp.ToString + " sec"
            Label_R10.Text = "Ito=" + ito.ToString + " N/sec"

            Label_R3.Text = "Mgr=" + mgr.ToString + " gr"
            Label_R7.Text = "CLASS " + motor_class
            Label_R11.Text = motor_level

            ' All nine result labels are made visible together once every figure has been set.
            Label_R1.Visible = True
            Label_R5.Visible = True
            Label_R9.Visible = True

            Label_R2.Visible = True
            Label_R6.Visible = True
            Label_R10.Visible = True

            Label_R3.Visible = True
            Label_R7.Visible = True
            Label_R11.Visible = True


            '********************************************************************************
            'PLOTTING
            '********************************************************************************
            If Not TextBox_Ymin.Text = "" Then
                ' A typed Ymin fixes the lower axis limit. Otherwise the limit defaults to 0, the
                ' baseline level, since the plotted readings are baseline-subtracted.
                CH2_y_min_abs = CDbl(TextBox_Ymin.Text)
            Else
                CH2_y_min_abs = 0
            End If

            If Not TextBox_Ymax.Text = "" Then
                CH2_y_max_abs = CDbl(TextBox_Ymax.Text)
            Else
                ' The default top is the rounded peak plus 1, then 5% headroom: a peak of 20 gives
                ' 21 × 1.05 = 22.05.
                CH2_y_max_abs = fmax_value + 1
                CH2_y_max_abs = CH2_y_max_abs + (CH2_y_max_abs * 0.05)
            End If

            ' Swapping keeps the minimum below the maximum when the boxes are entered the wrong
            ' way round or a typed Ymin exceeds the default top.
            If CH2_y_min_abs > CH2_y_max_abs Then
                temp = CH2_y_max_abs
                CH2_y_max_abs = CH2_y_min_abs
                CH2_y_min_abs = temp
            End If

            ' The main series is cleared only now, after the region was accepted. It is refilled
            ' in time order: pre-burn rows, burn region, then post-burn rows.
            Chart1.Series("CHA").Points.Clear()
            ' Axis limits are rounded to 2 decimals, and the marker lines below use the same
            ' limits, so they reach from the bottom to the top of the plot.
            Chart1.ChartAreas("CHA").AxisY.Minimum = Math.Round(CH2_y_min_abs, 2)
            Chart1.ChartAreas("CHA").AxisY.Maximum = Math.Round(CH2_y_max_abs, 2)
            ' Five intervals between the limits: 0 to 22.05 gives 4.41.
            Chart1.ChartAreas("CHA").AxisY.Interval = Math.Round((CH2_y_max_abs - CH2_y_min_abs) / 5, 3)

            Chart1.ChartAreas("CHA").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHA").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHA").AxisX.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHA").AxisY.IntervalAutoMode = True
            Chart1.ChartAreas("CHA").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHA").AxisY.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHA").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHA").AxisX.IntervalAutoMode = True
            ' Enables the X cursor and lets the user drag-select a time range on the chart.
            Chart1.ChartAreas("CHA").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHA").CursorX.IsUserSelectionEnabled = True

            Chart1.ChartAreas("CHA").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHA").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All

            Chart1.ChartAreas("CHA").Visible = True

            '***************
            '** PLOT Fmax **
            '***************
            For i = 15 To 1 Step -1
                ' Up to 15 rows before the start are drawn with negative x, relative to the start
                ' time. With the start at row 3, i = 15 to 4 have no row and are padded, and i = 3
                ' to 1 plot rows 0 to 2.
                If f_start_position - i >= 0 Then
                    x = Double.Parse(dt.Rows(f_start_position - i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_start_position - i).Item(2)) - f_start_value
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHA").Points.AddXY(x, y)
                    ' #VALX and #VALY are chart keywords that the tooltip replaces with each
                    ' point's own X and Y.
                    Chart1.Series("CHA").ToolTip = "#VALX : #VALY"
                Else
                    ' Padding points are spaced by the time step between the start row and the
                    ' next row, at height 0, the baseline level. For a 0.01 s step, i = 15 lands
                    ' at -0.15.
                    x = -i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    y = 0
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHA").Points.AddXY(x, y)
                    Chart1.Series("CHA").ToolTip = "#VALX : #VALY"
                End If
            Next

            '*********************************************
            '** PLOT LINE REPRESENTING BurnStart/Tburn  **
            '*********************************************
            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            ' Start marker: two points at the start row's time, from the Y minimum to the Y
            ' maximum, draw a vertical line. Wherever the start position is set, f_start_time is
            ' read from the same row, so the line sits at x = 0.
            y = CH2_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHA").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            y = CH2_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHA").Points.AddXY(x, y)

            '**********************
            '* PLOT BURN REGION   *
            '**********************
            For i As Integer = f_start_position To f_end_position
                ' The burn region is plotted row by row, both ends inclusive, with the same
                ' baseline subtraction used for Fmax, Favg and Ito.
                x = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                y = Double.Parse(dt.Rows(i).Item(2)) - f_start_value
                x = Math.Round(x, 3)
                y = Math.Round(y, 3)
                Chart1.Series("CHA").Points.AddXY(x, y)
                Chart1.Series("CHA").ToolTip = "#VALX : #VALY"
            Next
            'END FOR

            '*********************************************
            '** PLOT LINE REPRESENTING BurnEnd/Tburn **
            '*********************************************
            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            ' End marker: a vertical line at the end row's time measured from the start, spanning
            ' the same Y limits.
            y = CH2_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHA").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            y = CH2_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHA").Points.AddXY(x, y)

            '**************************
            '*** PLOT AFTER BURN REGION
            '**************************
            For i = 1 To 15
                ' Up to 15 rows after the end follow, each one plotted while it exists in the
                ' table.
                If f_end_position + i <= dt.Rows.Count - 1 Then
                    x = Double.Parse(dt.Rows(f_end_position + i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_end_position + i).Item(2)) - f_start_value
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHA").Points.AddXY(x, y)
                    Chart1.Series("CHA").ToolTip = "#VALX : #VALY"
                Else
                    ' Past the last row, padding continues at height 0 from the end time, spaced
                    ' by the start row's time step. An end at 4.00 s with a 0.01 s step puts i = 3
                    ' at 4.03 s.
                    x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time + i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    y = 0
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHA").Points.AddXY(x, y)
                    Chart1.Series("CHA").ToolTip = "#VALX : #VALY"
                End If
            Next
        End If

        ' Same analysis as CHA, applied to column 3 with the CHB chart area and the CH3 axis
        ' limits.
        If CheckBox_CHB.Checked = True Then
            Chart1.Series("START_CHB").Points.Clear()
            Chart1.Series("END_CHB").Points.Clear()

            x_min = 1
            x_max = dt.Rows.Count - 1

            '********************************************
            '****** DETECT BURN REGIONS AUTOMATICALLY ***
            '********************************************
            If CheckBox_incremental.Checked = True Then
                ' The rising-run test now reads column 3; the window sizes, loop bounds and
                ' baseline rule match the CHA block.
                If TextBox_increments.Text = 2 Then
                    For i As Integer = x_min - 1 To x_max - 2
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))

                        If (y1 < y2) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' Example for N = 3 with column 3 readings 1.0, 1.2, 1.1, 1.3, 1.4, 1.6: i = 0
                ' fails on 1.2 < 1.1, and i = 1 fails too. i = 2 passes with 1.1 < 1.3 < 1.4, so
                ' the start is row 2 with baseline 1.2.
                If TextBox_increments.Text = 3 Then
                    For i As Integer = x_min - 1 To x_max - 3
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))

                        If (y1 < y2 And y2 < y3) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' For N = 4 the scan stops at x_max - 4, so the fourth row of a window is never
                ' the table's last row.
                If TextBox_increments.Text = 4 Then

                    For i As Integer = x_min - 1 To x_max - 4
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' N = 5 requires rows i to i + 4 of column 3 to increase strictly.
                If TextBox_increments.Text = 5 Then
                    For i As Integer = x_min - 1 To x_max - 5
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))
                        y5 = CDbl(dt.Rows(i + 4).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                If TextBox_increments.Text = 6 Then
                    For i As Integer = x_min - 1 To x_max - 6
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))
                        y5 = CDbl(dt.Rows(i + 4).Item(3))
                        y6 = CDbl(dt.Rows(i + 5).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                If TextBox_increments.Text = 7 Then
                    For i As Integer = x_min - 1 To x_max - 7
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))
                        y5 = CDbl(dt.Rows(i + 4).Item(3))
                        y6 = CDbl(dt.Rows(i + 5).Item(3))
                        y7 = CDbl(dt.Rows(i + 6).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                If TextBox_increments.Text = 8 Then
                    For i As Integer = x_min - 1 To x_max - 8
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))
                        y5 = CDbl(dt.Rows(i + 4).Item(3))
                        y6 = CDbl(dt.Rows(i + 5).Item(3))
                        y7 = CDbl(dt.Rows(i + 6).Item(3))
                        y8 = CDbl(dt.Rows(i + 7).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7 And y7 < y8) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                If TextBox_increments.Text = 9 Then
                    For i As Integer = x_min - 1 To x_max - 9
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))
                        y5 = CDbl(dt.Rows(i + 4).Item(3))
                        y6 = CDbl(dt.Rows(i + 5).Item(3))
                        y7 = CDbl(dt.Rows(i + 6).Item(3))
                        y8 = CDbl(dt.Rows(i + 7).Item(3))
                        y9 = CDbl(dt.Rows(i + 8).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7 And y7 < y8 And y8 < y9) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' With N = 10, a table shorter than 11 rows leaves this loop empty, since x_max -
                ' 10 is then below 0.
                If TextBox_increments.Text = 10 Then
                    For i As Integer = x_min - 1 To x_max - 10
                        y1 = CDbl(dt.Rows(i + 0).Item(3))
                        y2 = CDbl(dt.Rows(i + 1).Item(3))
                        y3 = CDbl(dt.Rows(i + 2).Item(3))
                        y4 = CDbl(dt.Rows(i + 3).Item(3))
                        y5 = CDbl(dt.Rows(i + 4).Item(3))
                        y6 = CDbl(dt.Rows(i + 5).Item(3))
                        y7 = CDbl(dt.Rows(i + 6).Item(3))
                        y8 = CDbl(dt.Rows(i + 7).Item(3))
                        y9 = CDbl(dt.Rows(i + 8).Item(3))

                        y10 = CDbl(dt.Rows(i + 9).Item(3))

                        If (y1 < y2 And y2 < y3 And y3 < y4 And y4 < y5 And y5 < y6 And y6 < y7 And y7 < y8 And y8 < y9 And y9 < y10) Then
                            f_start_position = i
                            f_start_time = Double.Parse(dt.Rows(i).Item(1))
                            If f_start_position >= 1 Then
                                f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))
                            Else
                                f_start_value = Double.Parse(dt.Rows(i).Item(3))
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If

            '********************************************
            '****** DETECT BURN REGIONS BY OBSERVATION***
            '********************************************
            If CheckBox_waiver.Checked = True Then
                ' Observation start test on column 3, again measured from row 0's reading.
                waiver = Double.Parse(TextBox_waiver.Text)
                For i As Integer = x_min - 1 To x_max
                    y1 = CDbl(dt.Rows(i + 0).Item(3))
                    ' Example: row 0 reads 0.8 and the waiver is 0.3, so the first row reading 1.1
                    ' or more becomes the start.
                    If y1 - dt.Rows(0).Item(3) >= waiver Then
                        f_start_position = i
                        f_start_time = Double.Parse(dt.Rows(i).Item(1))
                        If f_start_position >= 1 Then
                            f_start_value = Double.Parse(dt.Rows(i - 1).Item(3))   'USE VALUE BEFORE REACHING THRUSTVST TO CALCULATE Fmax
                        Else
                            f_start_value = Double.Parse(dt.Rows(i).Item(3))
                        End If
                        Exit For
                    End If
                Next
            End If

            ' When CHA ran in this call, it has already written its positions into the Xmin and
            ' Xmax boxes. CHB then takes CHA's rows here, while its baseline is read from column
            ' 3.
            If Not TextBox_Xmin.Text = "" Then
                f_start_position = CInt(Double.Parse(TextBox_Xmin.Text))
                f_start_time = Double.Parse(dt.Rows(f_start_position).Item(1))
                If f_start_position >= 1 Then
                    f_start_value = Double.Parse(dt.Rows(f_start_position - 1).Item(3))  'USE VALUE BEFORE REACHING THRUSTVST TO CALCULATE Fmax
                Else
                    f_start_value = Double.Parse(dt.Rows(f_start_position).Item(3))
                End If
            End If

            ' End test on column 3: the first row at or below the column 3 baseline once
            ' steady_state seconds have passed.
            If CheckBox_incremental.Checked Then
                steady_state = Double.Parse(TextBox_steady_state.Text)
                For i As Integer = f_start_position To x_max - 1
                    y1 = Double.Parse(dt.Rows(i).Item(3))

                    f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                    If y1 <= f_start_value And f_end_time > steady_state Then
                        f_end_position = i
                        f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                        Exit For
                    End If
                Next
            End If

            ' As in CHA, this runs after the rising-run end and overrides it when both boxes are
            ' checked.
            If CheckBox_waiver.Checked = True Then
                waiver = Double.Parse(TextBox_waiver.Text)
                steady_state = Double.Parse(TextBox_steady_state.Text)
                For i As Integer = f_start_position To x_max - 1
                    y1 = Double.Parse(dt.Rows(i).Item(3)) - f_start_value
                    f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                    ' Example with baseline 1.2 and waiver 0.3: a reading of 1.4 after the
                    ' steady-state time ends the burn, since 0.2 ≤ 0.3.
                    If y1 <= waiver And f_end_time > steady_state Then
                        f_end_position = i
                        f_end_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                        Exit For
                    End If
                Next
            End If

            ' Xmax from the box takes precedence over both detected ends, as in CHA.
            If Not TextBox_Xmax.Text = "" Then
                f_end_position = CInt(Double.Parse(TextBox_Xmax.Text))
                f_end_time = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            End If


            ' Same rejection as CHA; Exit Sub also leaves CHC and CHT undrawn.
            If f_start_position = f_end_position Or f_start_position >= f_end_position Then
                If MsgBox("UNABLE TO DETECT START AND/OR END POSITION", vbExclamation, "ERROR") = vbOK Then
                    Exit Sub
                End If
            End If

            '*******************************
            '*** GET Fmax, Favg VALUES    ***
            '*******************************
            fmax_value = -1000000000
            ' Peak of the column 3 readings above the baseline, with the earliest row winning
            ' ties.
            For i As Integer = f_start_position To f_end_position
                If Double.Parse(dt.Rows(i).Item(3)) - f_start_value > fmax_value Then
                    fmax_value = Double.Parse(dt.Rows(i).Item(3)) - f_start_value
                    fmax_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                End If
            Next

            favg = 0
            For i As Integer = f_start_position To f_end_position
                favg += Double.Parse(dt.Rows(i).Item(3)) - f_start_value
            Next
            ' Worked example: start 10 and end 14 sum five readings and divide by 4. Readings 0,
            ' 2, 4, 2, 0 give Favg 2, while their plain mean would be 1.6.
            favg /= (f_end_position - f_start_position)

            '****************************************
            '*** GET Ito VALUE by TRAPEZOIDAL RULE ***
            '****************************************
            ito = 0
            ' Trapezoidal integral of column 3 over the same rows. With steps of 0.05 s and
            ' readings 0, 2, 0, the result is (1 + 1) × 0.05 = 0.1.
            For i As Integer = f_start_position To f_end_position - 1
                ito += ((Double.Parse(dt.Rows(i + 0).Item(3)) - f_start_value + Double.Parse(dt.Rows(i + 1).Item(3)) - f_start_value) / 2) * (Double.Parse(dt.Rows(i + 1).Item(1)) - Double.Parse(dt.Rows(i + 0).Item(1)))
            Next

            ' A typed Mgr takes precedence here too; otherwise the value is derived from column 3
            ' before and after the burn.
            If Not TextBox_Mgr.Text = "" Then
                mgr = CDbl(TextBox_Mgr.Text)
            Else
                If f_start_position >= 1 Then
                    mgr_start = Double.Parse(dt.Rows(f_start_position - 1).Item(3))
                Else
                    mgr_start = Double.Parse(dt.Rows(f_start_position).Item(3))
                End If

                ' Same furthest-offset cascade as CHA: with 50 rows and the end at 45, end + 5 is
                ' past row 49, so end + 4 = 49 is the last that passes.
                If f_end_position + 0 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 0).Item(3))
                End If
                If f_end_position + 1 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 1).Item(3))
                End If
                If f_end_position + 2 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 2).Item(3))
                End If
                If f_end_position + 3 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 3).Item(3))
                End If
                If f_end_position + 4 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 4).Item(3))
                End If
                If f_end_position + 5 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 5).Item(3))
                End If
                If f_end_position + 10 <= dt.Rows.Count - 1 Then
                    mgr_end = Double.Parse(dt.Rows(f_end_position + 10).Item(3))
                End If

                ' Same conversion as CHA: a drop of 0.2 in column 3 gives mgr of about 20.39.
                mgr = (mgr_start - mgr_end) / (0.00980665)
            End If

            '**********************************
            '*** CALCULATE Isp, Impulse, Mgr***
            '**********************************
            isp = ito / (mgr * 0.00980665002864)

            ' The band table matches CHA's and is applied to the column 3 impulse.
            If 0.0 < ito And ito <= 0.3125 Then
                motor_class = "1/8A"
                motor_level = "Micro"
            End If

            If 0.3125 < ito And ito <= 0.625 Then
                motor_class = "1/4A"
                motor_level = "Low Power"
            End If

            If 0.625 < ito And ito <= 1.25 Then
                motor_class = "1/2A"
                motor_level = "Low Power"
            End If

            If 1.25 < ito And ito <= 2.5 Then
                motor_class = "A"
                motor_level = "Low Power"
            End If

            If 2.5 < ito And ito <= 5 Then
                motor_class = "B"
                motor_level = "Low Power"
            End If

            If 5.0 < ito And ito <= 10 Then
                motor_class = "C"
                motor_level = "Low Power"
            End If

            If 10.0 < ito And ito <= 20 Then
                motor_class = "D"
                motor_level = "Low Power"
            End If

            If 20.0 < ito And ito <= 40 Then
                motor_class = "E"
                motor_level = "Mid Power"
            End If

            If 40.0 < ito And ito <= 80 Then
                motor_class = "F"
                motor_level = "Mid Power"
            End If

            If 80.0 < ito And ito <= 160 Then
                motor_class = "G"
                motor_level = "Mid Power"
            End If

            If 160.0 < ito And ito <= 320 Then
                motor_class = "H"
                motor_level = "Level 1"
            End If

            If 320.0 < ito And ito <= 640 Then
                motor_class = "I"
                motor_level = "Level 1"
            End If

            If 640.0 < ito And ito <= 1280 Then
                motor_class = "J"
                motor_level = "Level 2"
            End If

            If 1280.0 < ito And ito <= 2560 Then
                motor_class = "K"
                motor_level = "Level 2"
            End If

            If 2560.0 < ito And ito <= 5120 Then
                motor_class = "L"
                motor_level = "Level 2"
            End If

            If 5120.0 < ito And ito <= 10240 Then
                motor_class = "M"
                motor_level = "Level 3"
            End If

            If 10240.0 < ito And ito <= 20480 Then
                motor_class = "N"
                motor_level = "Level 3"
            End If

            If 20480.0 < ito And ito <= 40960 Then
                motor_class = "O"
                motor_level = "Level 3"
            End If

            HideLabels()
            ' Writing back CHB's positions means CHC and CHT, and the next call, read them from
            ' the boxes.
            TextBox_Xmin.Text = f_start_position.ToString  'DISPLAY ON SCREEN
            TextBox_Xmax.Text = f_end_position.ToString   'DISPLAY ON SCREEN

            ' Same rounding order as CHA: classification and Isp already used the unrounded
            ' values.
            fmax_value = Math.Round(fmax_value, 2)
            fmax_time = Math.Round(fmax_time, 2)
            favg = Math.Round(favg, 2)
            tburn = Math.Round(f_end_time, 2)
            isp = Math.Round(isp, 2)
            ito = Math.Round(ito, 2)
            mgr = Math.Round(mgr, 0)

            ' These overwrite CHA's labels, so with both channels checked only CHB's figures
            ' remain on screen.
            Label_R1.Text = "Fmax=" + fmax_value.ToString + " N"
            Label_R5.Text = "Tfmax=" + fmax_time.ToString + " sec"
            Label_R9.Text = "Favg=" + favg.ToString + " N"

            Label_R2.Text = "Tburn=" + tburn.ToString + " sec"
            Label_R6.Text = "Isp=" + isp.ToString + " sec"
            Label_R10.Text = "Ito=" + ito.ToString + " N/sec"

            Label_R3.Text = "Mgr=" + mgr.ToString + " gr"
            Label_R7.Text = "CLASS " + motor_class
            Label_R11.Text = motor_level

            Label_R1.Visible = True
            Label_R5.Visible = True
            Label_R9.Visible = True

            Label_R2.Visible = True
            Label_R6.Visible = True
            Label_R10.Visible = True

            Label_R3.Visible = True
            Label_R7.Visible = True
            Label_R11.Visible = True


            '*************************************************************************************
            '*****                           PLOTTING                               **************
            '*************************************************************************************
            If Not TextBox_Ymin.Text = "" Then
                ' The Ymin and Ymax boxes are shared by all channels, so a typed range applies to
                ' each plotted area alike.
                CH3_y_min_abs = CDbl(TextBox_Ymin.Text)
            Else
                CH3_y_min_abs = 0
            End If

            If Not TextBox_Ymax.Text = "" Then
                CH3_y_max_abs = CDbl(TextBox_Ymax.Text)
            Else
                ' The default top comes from CHB's rounded peak: a peak of 3.5 gives 4.5 × 1.05 =
                ' 4.725.
                CH3_y_max_abs = fmax_value + 1
                CH3_y_max_abs = CH3_y_max_abs + (CH3_y_max_abs * 0.05)
            End If

            If CH3_y_min_abs > CH3_y_max_abs Then
                temp = CH3_y_max_abs
                CH3_y_max_abs = CH3_y_min_abs
                CH3_y_min_abs = temp
            End If

            ' Cleared only after the region passed the check, then refilled with the rows before,
            ' during and after the burn in time order.
            Chart1.Series("CHB").Points.Clear()
            Chart1.ChartAreas("CHB").AxisY.Minimum = Math.Round(CH3_y_min_abs, 2)
            Chart1.ChartAreas("CHB").AxisY.Maximum = Math.Round(CH3_y_max_abs, 2)
            ' Interval example: limits 0 and 4.725 give 0.945.
            Chart1.ChartAreas("CHB").AxisY.Interval = Math.Round((CH3_y_max_abs - CH3_y_min_abs) / 5, 3)

            Chart1.ChartAreas("CHB").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHB").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisX.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHB").AxisY.IntervalAutoMode = True
            Chart1.ChartAreas("CHB").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisY.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHB").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHB").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHB").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHB").CursorX.IsUserSelectionEnabled = True

            Chart1.ChartAreas("CHB").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHB").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All

            Chart1.ChartAreas("CHB").Visible = True

            '***************
            '** PLOT Fmax **
            '***************
            For i = 15 To 1 Step -1
                ' Pre-burn rows of column 3 use the same 15-row window and padding rule as CHA.
                If f_start_position - i >= 0 Then
                    x = Double.Parse(dt.Rows(f_start_position - i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_start_position - i).Item(3)) - f_start_value
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHB").Points.AddXY(x, y)
                    Chart1.Series("CHB").ToolTip = "#VALX : #VALY"
                Else
                    ' Padding uses the start row's time step at height 0, the baseline; a start at
                    ' row 0 pads all 15 points.
                    x = -i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    y = 0
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHB").Points.AddXY(x, y)
                    Chart1.Series("CHB").ToolTip = "#VALX : #VALY"
                End If
            Next
            'END FOR

            '*********************************************
            '** PLOT LINE REPRESENTING BurnStart/Tburn  **
            '*********************************************
            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            ' Start marker built from the CH3 limits at the start row's elapsed time.
            y = CH3_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHB").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            y = CH3_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHB").Points.AddXY(x, y)


            ' Burn region of column 3, baseline-subtracted, with the start and end rows included.
            For i As Integer = f_start_position To f_end_position
                x = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                y = Double.Parse(dt.Rows(i).Item(3)) - f_start_value
                x = Math.Round(x, 3)
                y = Math.Round(y, 3)
                Chart1.Series("CHB").Points.AddXY(x, y)
                Chart1.Series("CHB").ToolTip = "#VALX : #VALY"
            Next
            'END FOR

            '*********************************************
            '** PLOT LINE REPRESENTING BurnEnd/Tburn **
            '*********************************************
            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            ' End marker spanning the CH3 limits at the end row's time relative to the start.
            y = CH3_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHB").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            y = CH3_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHB").Points.AddXY(x, y)

            '*********************************************
            '** PLOT AFTER BURN REGION  **
            '*********************************************
            For i = 1 To 15
                ' Post-burn rows are plotted while they exist, then padding at height 0 spaced by
                ' the start row's step.
                If f_end_position + i <= dt.Rows.Count - 1 Then
                    x = Double.Parse(dt.Rows(f_end_position + i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_end_position + i).Item(3)) - f_start_value
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHB").Points.AddXY(x, y)
                    Chart1.Series("CHB").ToolTip = "#VALX : #VALY"
                Else
                    ' Example: with the end 3 rows before the last row, i = 1 to 3 are real rows
                    ' and i = 4 to 15 are padded.
                    x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time + i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    y = 0
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHB").Points.AddXY(x, y)
                    Chart1.Series("CHB").ToolTip = "#VALX : #VALY"
                End If
            Next

        End If ' End if CheckBox_CHB.Checked = True

        ' CHC runs no detection of its own. Its region comes from the Xmin and Xmax boxes or, when
        ' they are empty, from the start and end fields as left by earlier blocks or calls. Its
        ' figures use the raw column 4 readings.
        If CheckBox_CHC.Checked = True Then
            Chart1.Series("START_CHC").Points.Clear()
            Chart1.Series("END_CHC").Points.Clear()

            x_min = 1
            x_max = dt.Rows.Count - 1

            '********************************************
            '****** DETECT BURN REGIONS ***
            '********************************************
            If Not TextBox_Xmin.Text = "" Then
                f_start_position = CInt(Double.Parse(TextBox_Xmin.Text))
                f_start_time = Double.Parse(dt.Rows(f_start_position).Item(1))
                If f_start_position >= 1 Then
                    f_start_value = Double.Parse(dt.Rows(f_start_position - 1).Item(4))  'USE VALUE BEFORE REACHING THRUSTVST TO CALCULATE Fmax
                Else
                    f_start_value = Double.Parse(dt.Rows(f_start_position).Item(4))
                End If
            End If

            ' Start and end are both read from the boxes; CInt rounds decimal entries to the
            ' nearest row.
            If Not TextBox_Xmax.Text = "" Then
                f_end_position = CInt(Double.Parse(TextBox_Xmax.Text))
                f_end_time = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            End If

            ' Same rejection as CHA; exiting here also skips CHT.
            If f_start_position = f_end_position Or f_start_position >= f_end_position Then
                If MsgBox("UNABLE TO DETECT START AND/OR END POSITION", vbExclamation, "ERROR") = vbOK Then
                    Exit Sub
                End If
            End If

            '*******************************
            '*** GET Fmax, Favg VALUES    ***
            '*******************************
            fmax_value = -1000000000
            For i As Integer = f_start_position To f_end_position
                ' Peak of the raw column 4 readings, with no baseline subtracted; the strict >
                ' keeps the earliest peak time.
                If Double.Parse(dt.Rows(i).Item(4)) > fmax_value Then
                    fmax_value = Double.Parse(dt.Rows(i).Item(4))
                    fmax_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                End If
            Next

            ' Sum of the raw readings over the inclusive region.
            favg = 0
            For i As Integer = f_start_position To f_end_position
                favg += Double.Parse(dt.Rows(i).Item(4))
            Next
            ' A plain mean: the divisor counts the readings summed, end - start + 1.
            favg /= (f_end_position - f_start_position + 1)

            ' HideLabels is called before R1, R5 and R9 are refilled and shown. This block does
            ' not set R2, R3, R6, R7, R10 or R11.
            HideLabels()

            fmax_value = Math.Round(fmax_value, 2)
            fmax_time = Math.Round(fmax_time, 2)
            favg = Math.Round(favg, 2)

            ' Example: readings 10, 14, 12 give CHCmax 14 and CHCavg 12, with TCHCmax the time of
            ' the 14 measured from the start.
            Label_R1.Text = "CHCmax=" + fmax_value.ToString
            Label_R5.Text = "TCHCmax=" + fmax_time.ToString + " sec"
            Label_R9.Text = "CHCavg=" + favg.ToString

            Label_R1.Visible = True
            Label_R5.Visible = True
            Label_R9.Visible = True

            '********************************************************************************
            'PLOTTING
            '********************************************************************************
            If Not TextBox_Ymin.Text = "" Then
                ' With an empty Ymin, CH4_y_min_abs keeps its value from the previous call, which
                ' is zero on the first call since Double fields start at 0. That value feeds the
                ' swap and the marker lines.
                CH4_y_min_abs = CDbl(TextBox_Ymin.Text)
            Else
            End If

            If Not TextBox_Ymax.Text = "" Then
                CH4_y_max_abs = CDbl(TextBox_Ymax.Text)
            Else
                ' Default top from the raw peak: a peak of 30 gives 31 × 1.05 = 32.55.
                CH4_y_max_abs = fmax_value + 1
                CH4_y_max_abs = CH4_y_max_abs + (CH4_y_max_abs * 0.05)
            End If

            If CH4_y_min_abs > CH4_y_max_abs Then
                temp = CH4_y_max_abs
                CH4_y_max_abs = CH4_y_min_abs
                CH4_y_min_abs = temp
            End If

            Chart1.Series("CHC").Points.Clear()
            ' Only the maximum is set for CHC; the axis minimum and interval are left as the area
            ' already had them.
            Chart1.ChartAreas("CHC").AxisY.Maximum = Math.Round(CH4_y_max_abs, 2)

            Chart1.ChartAreas("CHC").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHC").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisX.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHC").AxisY.IntervalAutoMode = True
            Chart1.ChartAreas("CHC").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisY.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHC").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHC").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHC").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHC").CursorX.IsUserSelectionEnabled = True

            Chart1.ChartAreas("CHC").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHC").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All

            Chart1.ChartAreas("CHC").Visible = True

            '***************
            '** PLOT START of BURN region **
            '***************
            For i = 15 To 1 Step -1
                ' Pre-burn rows are plotted raw, with x relative to the start time.
                If f_start_position - i >= 0 Then
                    x = Double.Parse(dt.Rows(f_start_position - i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_start_position - i).Item(4))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHC").Points.AddXY(x, y)
                    Chart1.Series("CHC").ToolTip = "#VALX : #VALY"
                Else
                    ' Padding is spaced by the start row's time step, as in CHA.
                    x = -i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    ' Padding repeats the start reading rather than 0, since these raw values have
                    ' no baseline at 0. The padded stretch draws as a flat line at the start
                    ' level.
                    y = Double.Parse(dt.Rows(f_start_position - 0).Item(4))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHC").Points.AddXY(x, y)
                    Chart1.Series("CHC").ToolTip = "#VALX : #VALY"
                End If
            Next

            ' Start marker spanning CH4_y_min_abs to CH4_y_max_abs at x = 0.
            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            y = CH4_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHC").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            y = CH4_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHC").Points.AddXY(x, y)


            '**********************
            '* PLOT BURN REGION   *
            '**********************
            For i As Integer = f_start_position To f_end_position
                ' Burn region plotted from the raw column 4 values.
                x = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                y = Double.Parse(dt.Rows(i).Item(4))
                x = Math.Round(x, 3)
                y = Math.Round(y, 3)
                Chart1.Series("CHC").Points.AddXY(x, y)
                Chart1.Series("CHC").ToolTip = "#VALX : #VALY"
            Next
            'END FOR


            '*********************************************
            '** PLOT LINE REPRESENTING BurnEnd/Tburn **
            '*********************************************
            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            ' End marker at the end row's elapsed time from the start.
            y = CH4_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHC").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            y = CH4_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHC").Points.AddXY(x, y)

            '*********************************************
            '** PLOT AFTER BURN REGION  **
            '*********************************************
            For i = 1 To 15
                ' Up to 15 real rows after the end are plotted, then padding.
                If f_end_position + i <= dt.Rows.Count - 1 Then
                    x = Double.Parse(dt.Rows(f_end_position + i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_end_position + i).Item(4))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHC").Points.AddXY(x, y)
                    Chart1.Series("CHC").ToolTip = "#VALX : #VALY"
                Else
                    x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time + i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    ' Padding past the table repeats the end row's reading, a flat line at the
                    ' final level.
                    y = Double.Parse(dt.Rows(f_end_position + 0).Item(4))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHC").Points.AddXY(x, y)
                    Chart1.Series("CHC").ToolTip = "#VALX : #VALY"
                End If
            Next

        End If ' End if CheckBox_CHC.Checked = True

        ' CHT mirrors CHC on column 5, reporting the peak, its time and the mean with a C unit on
        ' the labels. Its region likewise comes only from the boxes or from the fields left by
        ' earlier blocks.
        If CheckBox_CHT.Checked = True Then
            Chart1.Series("START_CHT").Points.Clear()
            Chart1.Series("END_CHT").Points.Clear()

            x_min = 1
            x_max = dt.Rows.Count - 1

            '********************************************
            '****** DETECT BURN REGIONS ***
            '********************************************

            If Not TextBox_Xmin.Text = "" Then
                ' Start row from the Xmin box, rounded to the nearest row by CInt.
                f_start_position = CInt(Double.Parse(TextBox_Xmin.Text))
                f_start_time = Double.Parse(dt.Rows(f_start_position).Item(1))
                If f_start_position >= 1 Then
                    f_start_value = Double.Parse(dt.Rows(f_start_position - 1).Item(5))  'USE VALUE BEFORE REACHING THRUSTVST TO CALCULATE Fmax
                Else
                    f_start_value = Double.Parse(dt.Rows(f_start_position).Item(5))
                End If
            End If

            ' End row from the Xmax box; f_end_time is measured from the start time set just
            ' above.
            If Not TextBox_Xmax.Text = "" Then
                f_end_position = CInt(Double.Parse(TextBox_Xmax.Text))
                f_end_time = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            End If

            ' The start must come before the end; otherwise the dialog is shown and the Sub
            ' returns.
            If f_start_position = f_end_position Or f_start_position >= f_end_position Then
                If MsgBox("UNABLE TO DETECT START AND/OR END POSITION", vbExclamation, "ERROR") = vbOK Then
                    Exit Sub
                End If
            End If

            '*******************************
            '*** GET Fmax, Favg VALUES    ***
            '*******************************
            fmax_value = -1000000000
            ' Highest raw column 5 reading and its time from the start; equal highs keep the
            ' earlier time.
            For i As Integer = f_start_position To f_end_position
                If Double.Parse(dt.Rows(i).Item(5)) > fmax_value Then
                    fmax_value = Double.Parse(dt.Rows(i).Item(5))
                    fmax_time = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                End If
            Next

            ' Raw column 5 sum over the inclusive region; readings 20, 25, 30 average to 25.
            favg = 0
            For i As Integer = f_start_position To f_end_position
                favg += Double.Parse(dt.Rows(i).Item(5))
            Next
            ' A plain mean: the divisor counts the readings summed, end - start + 1.
            favg /= (f_end_position - f_start_position + 1)

            ' As in CHC, only R1, R5 and R9 are refilled after HideLabels.
            HideLabels()

            fmax_value = Math.Round(fmax_value, 2)
            fmax_time = Math.Round(fmax_time, 2)
            favg = Math.Round(favg, 2)

            ' Tmax, TTmax and Tavg reuse the slots that CHA, CHB and CHC write, so the last
            ' checked block's figures are the ones shown.
            Label_R1.Text = "Tmax=" + fmax_value.ToString + " C"
            Label_R5.Text = "TTmax=" + fmax_time.ToString + " sec"
            Label_R9.Text = "Tavg=" + favg.ToString + " C"

            Label_R1.Visible = True
            Label_R5.Visible = True
            Label_R9.Visible = True

            '********************************************************************************
            'PLOTTING
            '********************************************************************************
            If Not TextBox_Ymin.Text = "" Then
                ' An empty Ymin leaves CH5_y_min_abs at its previous value, which is zero on the
                ' first call.
                CH5_y_min_abs = CDbl(TextBox_Ymin.Text)
            Else
            End If

            If Not TextBox_Ymax.Text = "" Then
                CH5_y_max_abs = CDbl(TextBox_Ymax.Text)
            Else
                ' Default top: a peak of 59 gives 60 × 1.05 = 63.
                CH5_y_max_abs = fmax_value + 1
                CH5_y_max_abs = CH5_y_max_abs + (CH5_y_max_abs * 0.05)
            End If

            If CH5_y_min_abs > CH5_y_max_abs Then
                temp = CH5_y_max_abs
                CH5_y_max_abs = CH5_y_min_abs
                CH5_y_min_abs = temp
            End If

            Chart1.Series("CHT").Points.Clear()
            ' As for CHC, only the Y maximum is set here.
            Chart1.ChartAreas("CHT").AxisY.Maximum = Math.Round(CH5_y_max_abs, 2)

            Chart1.ChartAreas("CHT").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHT").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisX.MinorGrid.Enabled = True

            Chart1.ChartAreas("CHT").AxisY.IntervalAutoMode = True
            Chart1.ChartAreas("CHT").AxisY.MajorGrid.Enabled = True

            Chart1.ChartAreas("CHT").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHT").AxisX.IntervalAutoMode = True
            Chart1.ChartAreas("CHT").AxisY.IntervalAutoMode = True
            Chart1.ChartAreas("CHT").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHT").CursorX.IsUserSelectionEnabled = True

            Chart1.ChartAreas("CHT").AxisY.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHT").AxisX.ScrollBar.ButtonStyle = DataVisualization.Charting.ScrollBarButtonStyles.All

            Chart1.ChartAreas("CHT").Visible = True

            '***************
            '** PLOT Fmax **
            '***************
            For i = 15 To 1 Step -1
                ' Pre-burn rows of column 5 are plotted raw; positions before row 0 become
                ' padding.
                If f_start_position - i >= 0 Then
                    x = Double.Parse(dt.Rows(f_start_position - i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_start_position - i).Item(5))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHT").Points.AddXY(x, y)
                    Chart1.Series("CHT").ToolTip = "#VALX : #VALY"
                Else
                    x = -i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    ' Padding holds the start reading, so the trace stays level before the first
                    ' row.
                    y = Double.Parse(dt.Rows(f_start_position - 0).Item(5))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHT").Points.AddXY(x, y)
                    Chart1.Series("CHT").ToolTip = "#VALX : #VALY"
                End If
            Next

            '*****************************************************
            '** PLOT LINE REPRESENTING BurnStart/Tburn4thrust  **
            '*****************************************************
            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            ' Start marker at x = 0 spanning the CH5 limits.
            y = CH5_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHT").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_start_position).Item(1)) - f_start_time
            y = CH5_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("START_CHT").Points.AddXY(x, y)


            '**********************
            '* PLOT BURN REGION   *
            '**********************
            For i As Integer = f_start_position To f_end_position
                ' Raw column 5 readings across the burn region, with both end rows included.
                x = Double.Parse(dt.Rows(i).Item(1)) - f_start_time
                y = Double.Parse(dt.Rows(i).Item(5))
                x = Math.Round(x, 3)
                y = Math.Round(y, 3)
                Chart1.Series("CHT").Points.AddXY(x, y)
                Chart1.Series("CHT").ToolTip = "#VALX : #VALY"
            Next
            'END FOR

            '**********************
            '* PLOT BurnEnd/Tburn *
            '**********************
            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            ' End marker at the end row's elapsed time, spanning the CH5 limits.
            y = CH5_y_min_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHT").Points.AddXY(x, y)

            x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time
            y = CH5_y_max_abs
            x = Math.Round(x, 3)
            y = Math.Round(y, 3)
            Chart1.Series("END_CHT").Points.AddXY(x, y)


            '*********************************************
            '** PLOT AFTER BURN REGION  **
            '*********************************************
            For i = 1 To 15
                ' Post-burn rows are plotted while the table lasts.
                If f_end_position + i <= dt.Rows.Count - 1 Then
                    x = Double.Parse(dt.Rows(f_end_position + i).Item(1)) - f_start_time
                    y = Double.Parse(dt.Rows(f_end_position + i).Item(5))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHT").Points.AddXY(x, y)
                    Chart1.Series("CHT").ToolTip = "#VALX : #VALY"
                Else
                    x = Double.Parse(dt.Rows(f_end_position).Item(1)) - f_start_time + i * (Double.Parse(dt.Rows(f_start_position + 1).Item(1)) - Double.Parse(dt.Rows(f_start_position + 0).Item(1)))
                    ' Beyond the last row, padding repeats the end row's reading at times spaced
                    ' by the start row's step.
                    y = Double.Parse(dt.Rows(f_end_position + 0).Item(5))
                    x = Math.Round(x, 3)
                    y = Math.Round(y, 3)
                    Chart1.Series("CHT").Points.AddXY(x, y)
                    Chart1.Series("CHT").ToolTip = "#VALX : #VALY"
                End If
            Next

        End If ' End if CheckBox_CHT = True
    End Sub
End Class
