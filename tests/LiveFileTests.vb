''' <summary>
''' The live page's file and analysis jobs, through its own handlers, with the dialogs answered.
''' </summary>
Public Class LiveFileTests

    ''' <summary>
    ''' The file name goes with the OK answer to the dialog that Button_Open shows, so the page
    ''' reads that file.
    ''' </summary>
    Private Shared Sub Open(form As GARVEVEL_APP, fileName As String)
        Answering(DialogResult.OK, Sub() form.Button_Open.PerformClick(), fileName)
    End Sub

    ''' <summary>Opens the file and plots channel A, after the setup sets the boxes.</summary>
    Private Shared Function Plotted(fileName As String, Optional setup As Action(Of GARVEVEL_APP) = Nothing) As GARVEVEL_APP
        ' CHA is ticked before the setup runs, so a setup that ticks another channel box leaves
        ' only that one ticked, because the channel boxes clear each other. The setup also runs
        ' after Open, so anything it types replaces what the file filled in.
        Dim form = StartForm()
        Open(form, fileName)
        Run(Sub()
                form.CheckBox_CHA.Checked = True
                If setup IsNot Nothing Then setup(form)
            End Sub)
        Answering(DialogResult.OK, Sub() form.Button_Plot.PerformClick())
        Return form
    End Function

    ''' <summary>
    ''' Builds one string for a single assert: the nine result labels in the order R1, R5, R9, R2,
    ''' R6, R10, R3, R7, R11, each followed by "|", then Xmin and Xmax joined by "-". For a plot of
    ''' channel A this reads Fmax, Tfmax, Favg, Tburn, Isp, Ito, Mgr, class and power level, then
    ''' the rows, such as "...|Low Power|3-16".
    ''' </summary>
    Private Shared Function Results(form As GARVEVEL_APP) As String
        Dim texts As String = ""
        Run(Sub()
                ' A hidden label counts as "-" whatever text it still holds, so a failed analysis
                ' cannot pass on stale text.
                For Each label In {form.Label_R1, form.Label_R5, form.Label_R9, form.Label_R2, form.Label_R6, form.Label_R10, form.Label_R3, form.Label_R7, form.Label_R11}
                    texts &= If(label.Visible, label.Text, "-") & "|"
                Next
                texts &= form.TextBox_Xmin.Text & "-" & form.TextBox_Xmax.Text
            End Sub)
        Return texts
    End Function

    <Fact>
    Public Sub OpenFillsTheBoxesAndANonEmptyInputRefusesTheNext()
        Dim form = StartForm()
        Try
            Open(form, BurnTest())
            Dim lines As Integer
            Run(Sub()
                    ' The raw rows go to the input box and the converted rows go to the output
                    ' box. Row 9's 3000, 208, 25000 and 1080 become 3000 × 0.00980665 = 29.42 N,
                    ' 208 × 0.00980665 = 2.04 N, 25000 × 0.001 = 25 and 1080 / 1000 = 1.08.
                    Assert.Contains("0.80;3000;208;25000;1080;", form.TextBox_Input.Lines)
                    Assert.Contains("9;0.80;29.42;2.04;25;1.08", form.TextBox_Output.Lines)
                    Assert.Equal("MOTOR1", form.TextBox_Name.Text)
                    Assert.Equal("0.001", form.TextBox_CoefC.Text)
                    lines = form.TextBox_Input.Lines.Length
                End Sub)
            ' No file name goes with this answer. While the input box holds rows, Open answers
            ' with a message instead of reading, and the line count stays the same.
            Answering(DialogResult.OK, Sub() form.Button_Open.PerformClick())
            Assert.Equal("MESSAGE", LastAnswered)
            Run(Sub() Assert.Equal(lines, form.TextBox_Input.Lines.Length))
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub SaveWritesTheTestThatOpensAgain()
        Dim form = StartForm()
        ' A unique temporary path, so repeated runs never read each other's saved file.
        Dim saved = Path.Combine(Path.GetTempPath(), "ralnolin_" & Guid.NewGuid().ToString("N") & ".txt")
        Try
            Open(form, BurnTest())
            Dim output As String = Nothing
            Run(Sub()
                    form.TextBox_Notes.Text = "first note" & vbCrLf & "second note"
                    form.TextBox_Mgr.Text = "20"
                    output = form.TextBox_Output.Text
                End Sub)
            ' Save writes each notes line behind an apostrophe, then the coefficient line, then
            ' the Info line with the typed mass 20 in the field that the file left empty. The raw
            ' rows follow, and an apostrophe END OF DATA line comes after the last row.
            Answering(DialogResult.OK, Sub() form.Button_Save.PerformClick(), saved)
            Dim text = File.ReadAllText(saved)
            Assert.Contains("'first note" & vbCrLf & "'second note" & vbCrLf & "CH_Coef;1;1;0.001;1000;" & vbCrLf & "Info;MOTOR1;7;20;1;" & vbCrLf & "0.00;500;200;25000;1000;", text)
            Assert.Contains("2.10;480;221;25000;1210;" & vbCrLf & "'*********************************** END OF DATA", text)

            ' Answering Yes to Reset leaves the input empty, which the reopen needs, since the
            ' first test shows Open refusing while the input holds rows.
            Answering(DialogResult.Yes, Sub() form.Button_Reset.PerformClick())
            Open(form, saved)
            Run(Sub()
                    ' The saved file gives back the same output text and puts 20 from its Info
                    ' line into Mgr, so Open reads the layout that Save writes.
                    Assert.Equal(output, form.TextBox_Output.Text)
                    Assert.Equal("20", form.TextBox_Mgr.Text)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub PlotFindsTheBurnAndShowsItsResultsAndTrace()
        Dim form = Plotted(BurnTest())
        Try
            ' With nothing typed, the default search finds rows 3 to 16. Mgr=19 comes from the
            ' data, because the file's Info line carries no mass.
            Assert.Equal("Fmax=24.52 N|Tfmax=0.5 sec|Favg=12 N|Tburn=1.3 sec|Isp=82.14 sec|Ito=15.61 N/sec|Mgr=19 gr|CLASS D|Low Power|3-16", Results(form))
            Run(Sub()
                    Assert.True(form.Chart1.ChartAreas("CHA").Visible)
                    Assert.False(form.Chart1.ChartAreas("CHB").Visible)
                    Assert.Equal(15 + 14 + 15, form.Chart1.Series("CHA").Points.Count)
                    Assert.Equal(2, form.Chart1.Series("END_CHA").Points.Count)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub PlotWithNoRiseShowsUnableToDetect()
        ' Twenty rows with A fixed at 500 and the time equal to the row index, so no window ever
        ' rises and the start search fails.
        Dim flat = TestFile("CH_Coef;1;1;0.001;1000;" & vbCrLf & "Info;FLAT;8;;1;" & vbCrLf & String.Concat(Enumerable.Range(0, 20).Select(Function(i) i & ";500;200;25000;1000;" & vbCrLf)))
        Dim form = Plotted(flat)
        Try
            Assert.Equal("ERROR", LastAnswered)
            Run(Sub() Assert.False(form.Label_R1.Visible))
        Finally
            Close(form)
        End Try
    End Sub

    ' The start: the first window of N rising samples (N from 2 to 10), or the first reading waiver
    ' above row 0, which also ends the burn within waiver of the baseline.
    <Theory>
    <InlineData("2", False, "3-16")>
    <InlineData("10", False, "-")>
    <InlineData("3", True, "6-13")>
    Public Sub BurnStartByIncrementsOrWaiverThreshold(increments As String, byWaiver As Boolean, rows As String)
        ' The threshold of 10 counts only when the waiver box is ticked. In the first two cases
        ' the start comes from the increments alone.
        Dim form = Plotted(BurnTest(), Sub(f)
                                           f.TextBox_increments.Text = increments
                                           f.CheckBox_waiver.Checked = byWaiver
                                           f.TextBox_waiver.Text = "10"
                                       End Sub)
        Try
            ' Only the row range at the end is compared. With both boxes empty it is "" & "-" &
            ' "", so "|-" means no burn was found, and only then is the ERROR dialog checked.
            Assert.EndsWith("|" & rows, Results(form))
            If rows = "-" Then Assert.Equal("ERROR", LastAnswered)
        Finally
            Close(form)
        End Try
    End Sub

    ' The end is the first row back at the baseline after the steady-state time; with none, the
    ' start row itself ends the burn and no burn is left.
    <Theory>
    <InlineData("1.5", "3-19")>
    <InlineData("-1", "-")>
    Public Sub BurnEndAfterTheSteadyStateTime(steadyState As String, rows As String)
        Dim form = Plotted(BurnTest(), Sub(f) f.TextBox_steady_state.Text = steadyState)
        Try
            Assert.EndsWith("|" & rows, Results(form))
            If rows = "-" Then Assert.Equal("ERROR", LastAnswered)
        Finally
            Close(form)
        End Try
    End Sub

    ' Typed rows override the searches; a typed mass overrides the weight drop in Isp.
    <Fact>
    Public Sub TypedRowsAndMassOverrideTheDetection()
        ' Isp=47.5 sec agrees, to the label's rounding, with 9.32 N·s divided by the typed 0.020
        ' kg × 9.80665.
        Dim form = Plotted(BurnTest(), Sub(f)
                                           f.TextBox_Xmin.Text = "5"
                                           f.TextBox_Xmax.Text = "10"
                                           f.TextBox_Mgr.Text = "20"
                                       End Sub)
        Try
            Assert.Equal("Fmax=24.32 N|Tfmax=0.3 sec|Favg=21.14 N|Tburn=0.5 sec|Isp=47.5 sec|Ito=9.32 N/sec|Mgr=20 gr|CLASS C|Low Power|5-10", Results(form))
        Finally
            Close(form)
        End Try
    End Sub

    ' C and T are plain readings, so their average is the mean of the rows from Xmin to Xmax.
    <Theory>
    <InlineData("CHC", "CHCavg=25")>
    <InlineData("CHT", "Tavg=1.1 C")>
    Public Sub PlotOfCOrTShowsTheMeanOfTheTypedRows(channel As String, average As String)
        Dim form = Plotted(BurnTest(), Sub(f)
                                           ' Ticking C or T unticks the CHA box that Plotted
                                           ' ticked, so only the chosen channel is plotted, and
                                           ' Label_R9 holds its average instead of Favg.
                                           DirectCast(f.Controls.Find("CheckBox_" & channel, True)(0), CheckBox).Checked = True
                                           f.TextBox_Xmin.Text = "3"
                                           f.TextBox_Xmax.Text = "16"
                                       End Sub)
        Try
            Run(Sub() Assert.Equal(average, form.Label_R9.Text))
        Finally
            Close(form)
        End Try
    End Sub

    ' A steady 4 N for 2.5 s is 10 N·s, class C at its top; half a step more is D.
    <Theory>
    <InlineData("12", "CLASS C")>
    <InlineData("13", "CLASS D")>
    Public Sub MotorClassIncludesItsUpperBound(lastRow As String, motorClass As String)
        ' Seventeen rows 0.25 s apart, written with the invariant culture so the decimal separator
        ' is a dot. A reads 408 on rows 2 to 12 and 0 elsewhere, and 408 × 0.00980665 ≈ 4.0 N. Row
        ' 2 sits at 0.5 s and row 12 at 3.0 s, which gives the 2.5 s.
        Dim thrust = String.Concat(Enumerable.Range(0, 17).Select(Function(i) (i * 0.25).ToString(Globalization.CultureInfo.InvariantCulture) & ";" & If(i >= 2 And i <= 12, 408, 0) & ";0;0;1000;" & vbCrLf))
        Dim form = Plotted(TestFile("CH_Coef;1;1;1;1000;" & vbCrLf & "Info;STEADY;1;10;1;" & vbCrLf & thrust), Sub(f)
                                                                                                               f.TextBox_Xmin.Text = "2"
                                                                                                               f.TextBox_Xmax.Text = lastRow
                                                                                                           End Sub)
        Try
            ' The bars on both sides make the match hit the class label alone.
            Assert.Contains("|" & motorClass & "|", Results(form))
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheDataAndResetEverything()
        Dim form = Plotted(BurnTest())
        Try
            ' Clear empties input and output and hides the results but keeps the name the file
            ' filled in. Reset then empties the boxes, unticks the channel and empties the chart
            ' series, start markers included.
            Answering(DialogResult.Yes, Sub() form.Button_Clear_Input_output.PerformClick())
            Run(Sub()
                    Assert.Equal("", form.TextBox_Input.Text & form.TextBox_Output.Text)
                    Assert.False(form.Label_R1.Visible)
                    Assert.Equal("MOTOR1", form.TextBox_Name.Text)
                End Sub)
            Answering(DialogResult.Yes, Sub() form.Button_Reset.PerformClick())
            Run(Sub()
                    Assert.Equal("", form.TextBox_Name.Text & form.TextBox_CoefA.Text & form.TextBox_Xmin.Text)
                    Assert.False(form.CheckBox_CHA.Checked)
                    Assert.Equal(0, form.Chart1.Series("CHA").Points.Count)
                    Assert.Equal(0, form.Chart1.Series("START_CHA").Points.Count)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub ImageSavesThePictureInTheWorkingFolder()
        Dim form = StartForm()
        Try
            Run(Sub()
                    form.Location = New Point(0, 0)
                    form.Button_Image.PerformClick()
                End Sub)
            ' Single needs exactly one matching picture in the working folder, so a file left
            ' there by an earlier run makes this fail.
            Assert.Single(Directory.GetFiles(".", "GLCD_THRUST_STAND_*.png"))
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub GridBoxesSwitchTheGridsAndChannelBoxesStayOneAtATime()
        Dim form = StartForm()
        Try
            Run(Sub()
                    ' Each box gets its state through Checked, then its MouseClick is raised by
                    ' calling the protected OnMouseClick through reflection. OnMouseClick does not
                    ' toggle Checked, so the handler sees the state that was set.
                    Dim click = GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    form.CheckBox_X_MagorGrid.Checked = False
                    click.Invoke(form.CheckBox_X_MagorGrid, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                    form.CheckBox_Y_MinorGrid.Checked = True
                    click.Invoke(form.CheckBox_Y_MinorGrid, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                    ' One click switches that grid on all four channel areas.
                    For Each area In {"CHA", "CHB", "CHC", "CHT"}
                        Assert.False(form.Chart1.ChartAreas(area).AxisX.MajorGrid.Enabled)
                        Assert.True(form.Chart1.ChartAreas(area).AxisY.MinorGrid.Enabled)
                    Next
                    ' Ticking T after A leaves A unticked, because the channel boxes hold one
                    ' choice at a time.
                    form.CheckBox_CHA.Checked = True
                    form.CheckBox_CHT.Checked = True
                    Assert.False(form.CheckBox_CHA.Checked)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

End Class
