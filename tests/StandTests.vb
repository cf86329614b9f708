''' <summary>
''' The live page's device jobs, with the stand stand-in answering from a data file.
''' </summary>
Public Class StandTests

    ''' <summary>Starts a live run as a user does: Real Time, the channel ticked, PLOT, APPLY.</summary>
    Private Shared Sub StartRealTime(form As GARVEVEL_APP, channel As CheckBox)
        ' The steps follow the user's order: mode and channel first, PLOT before APPLY. APPLY
        ' starts the run, and its text then turns to STOP.
        Run(Sub()
                form.RadioButton_Real_Time.Checked = True
                channel.Checked = True
                form.Button_Plot.PerformClick()
                form.Button_Apply.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub StandPluggedInTurnsTheButtonGreenAndItsClickShowsConnected()
        ' Started with the data file, the stand is found, so the button is green before any click.
        Dim form = StartForm(BurnTest())
        Try
            Run(Sub()
                    Assert.Equal(Color.Green, form.Button_GLCD_THRUST_STAND.BackColor)
                    form.Button_GLCD_THRUST_STAND.PerformClick()
                    Assert.Equal("CONNECTED", form.Label_Status.Text)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub RealTimePlotsAndLogsTheReadingsUntilStop()
        Dim form = StartForm(BurnTest())
        Try
            StartRealTime(form, form.CheckBox_CHA)
            Run(Sub() Assert.Equal("STOP", form.Button_Apply.Text))
            ' The data has 22 rows, the last numbered 22 at 2.10 s, so this waits until every
            ' reading has been converted.
            WaitFor(Function() form.TextBox_Output.Text.Contains("22;2.10;"))
            Run(Sub()
                    Assert.Contains("0.80;3000;208;25000;1080;", form.TextBox_Input.Text)
                    ' One chart point per received row. In a live run Label_R9 shows Fmax: 29.42 N
                    ' is row 9's 3000 × 0.00980665.
                    Assert.Equal(22, form.Chart1.Series("CHA").Points.Count)
                    Assert.Equal("Fmax=29.42 N", form.Label_R9.Text)
                    Assert.True(form.Label_R1.Visible)
                    ' STOP ends the run, turns the button back to APPLY and moves the mode to Off
                    ' Line.
                    form.Button_Apply.PerformClick()
                    Assert.Equal("APPLY", form.Button_Apply.Text)
                    Assert.True(form.RadioButton_Off_Line.Checked)
                End Sub)
            ' temp.log in the working folder keeps the coefficient and Info lines as received,
            ' mass field still empty, together with the raw rows.
            Dim log = File.ReadAllText("temp.log")
            Assert.Contains("CH_Coef;1;1;0.001;1000;", log)
            Assert.Contains("Info;MOTOR1;7;;1;", log)
            Assert.Contains("2.10;480;221;25000;1210;", log)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub DownloadOfMemoryOneFillsTheInputAndOutput()
        Dim form = StartForm(BurnTest())
        Try
            Run(Sub()
                    form.RadioButton_DL_Data.Checked = True
                    Assert.True(form.CheckBox_DL_MEM3.Visible)
                    form.CheckBox_DL_MEM1.Checked = True
                    form.Button_Apply.PerformClick()
                End Sub)
            ' Waits until an apostrophe line, which the page only echoes, has reached the input
            ' box, before the last row is checked.
            WaitFor(Function() form.TextBox_Input.Text.Contains("'"))
            Run(Sub() Assert.Contains("22;2.10;4.71;2.17;25;1.21", form.TextBox_Output.Text))
        Finally
            Close(form)
        End Try
    End Sub

    ' The coefficient and info lines fill only empty boxes; an apostrophe line is only echoed; A and
    ' B are coefficient x 0.00980665 newtons, C is times its coefficient, T divided by its own.
    <Fact>
    Public Sub ReceivedLinesKeepTypedBoxesAndConvertEachChannel()
        ' The coefficient line the stand sends gives B a coefficient of 3, while A's stays 1.
        Dim form = StartForm(BurnTest("CH_Coef;1;3;0.001;1000;" & vbCrLf & "Info;MOTOR1;7;;1;"))
        Try
            Run(Sub()
                    ' These are typed before the download, so the received lines find CoefA and
                    ' Name filled and leave them as they are.
                    form.TextBox_CoefA.Text = "2"
                    form.TextBox_Name.Text = "KEPT"
                    form.RadioButton_DL_Data.Checked = True
                    form.CheckBox_DL_MEM2.Checked = True
                    form.Button_Apply.PerformClick()
                End Sub)
            WaitFor(Function() form.TextBox_Input.Text.Contains("'"))
            Run(Sub()
                    Assert.Equal("2", form.TextBox_CoefA.Text)
                    Assert.Equal("3", form.TextBox_CoefB.Text)
                    Assert.Equal("KEPT", form.TextBox_Name.Text)
                    Assert.Equal("7", form.TextBox_Test_Number.Text)
                    ' Row 9 with A's typed 2 and B's received 3: 3000 × 2 × 0.00980665 = 58.84 and
                    ' 208 × 3 × 0.00980665 = 6.12, while C and T give 25 and 1.08 as before.
                    Assert.Contains("9;0.80;58.84;6.12;25;1.08", form.TextBox_Output.Lines)
                    ' 22 converted rows, one per data row; the apostrophe line adds none.
                    Assert.Equal(22, form.TextBox_Output.Lines.Count(Function(row) row <> ""))
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub FormatAfterYesShowsTheCountdownThatClosesItself()
        Dim form = StartForm(BurnTest())
        Try
            Run(Sub() form.RadioButton_FORMAT.Checked = True)
            ' FORMAT asks first, and Yes lets it go ahead. By the time Answering returns, the
            ' countdown form, reached through its default instance, has counted to 0 and hidden
            ' itself.
            Answering(DialogResult.Yes, Sub() form.Button_Apply.PerformClick())
            Run(Sub()
                    Dim box = Global.RALNOLIN.My.MyProject.Forms.Form_MSG
                    Assert.Equal("0", box.Label2.Text)
                    Assert.False(box.Visible)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub CalibrationStepsTurnEachLightGreenAndShowTheNext()
        Dim form = StartForm(BurnTest())
        Try
            Run(Sub()
                    form.RadioButton_CALIBRATION.Checked = True
                    ' Calibration shows only its first step, OFFSET with a red light. TARE appears
                    ' only once OFFSET is ticked.
                    form.Button_Apply.PerformClick()
                    Assert.True(form.CheckBox_OFFSET.Visible)
                    Assert.Equal(Color.Red, form.OvalShape1.BackColor)
                    Assert.False(form.CheckBox_TARE.Visible)
                    form.CheckBox_OFFSET.Checked = True
                    Assert.Equal(Color.Green, form.OvalShape1.BackColor)
                    Assert.True(form.CheckBox_TARE.Visible)
                    form.CheckBox_TARE.Checked = True
                    form.CheckBox_GROSS.Checked = True
                    ' The weight box comes preset to 100 before the NET step.
                    Assert.Equal("100", form.TextBox_CAL_WEIGHT.Text)
                    Assert.Equal(Color.Red, form.OvalShape4.BackColor)
                    form.TextBox_CAL_WEIGHT.Text = ""
                End Sub)
            ' With the weight box empty, ticking NET raises an ERROR dialog, is undone and leaves
            ' the fourth light red.
            Answering(DialogResult.OK, Sub() form.CheckBox_NET.Checked = True)
            Assert.Equal("ERROR", LastAnswered)
            Run(Sub()
                    Assert.False(form.CheckBox_NET.Checked)
                    Assert.Equal(Color.Red, form.OvalShape4.BackColor)
                    form.TextBox_CAL_WEIGHT.Text = "100"
                    form.CheckBox_NET.Checked = True
                    Assert.Equal(Color.Green, form.OvalShape4.BackColor)
                    Assert.Equal("APPLY", form.Button_Apply.Text)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    ' A box that holds no number while the readings arrive, such as a half-typed "-": the
    ' coefficient box keeps the stand's coefficient and the limit box counts as empty.
    <Fact>
    Public Sub RealTimeGoesOnWhileBoxesAreHalfTyped()
        Dim form = StartForm(BurnTest())
        Try
            Run(Sub()
                    form.TextBox_CoefA.Text = "-"
                    form.TextBox_Ymin.Text = "-"
                End Sub)
            StartRealTime(form, form.CheckBox_CHA)
            WaitFor(Function() form.TextBox_Output.Text.Contains("22;2.10;"))
            Run(Sub()
                    ' Row 9 converts exactly as with an untouched box, 29.42 N for A.
                    Assert.Contains("9;0.80;29.42;2.04;25;1.08", form.TextBox_Output.Lines)
                    Assert.Equal(2.69, form.Chart1.ChartAreas("CHA").AxisY.Minimum)
                    form.Button_Apply.PerformClick()
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    ' Readings below zero on every channel, with no limits typed: each axis still spans them all.
    <Fact>
    Public Sub RealTimeAxesSpanNegativeReadings()
        ' Twenty rows 0.1 s apart, written with the invariant culture. A falls from -100000, B
        ' rises from -100000 to -81000, C runs from -20000 to -39000 and T from -5000 to -6900, so
        ' every converted value is below zero.
        Dim rows = String.Concat(Enumerable.Range(0, 20).Select(Function(i) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00};{1};{2};{3};{4};", i * 0.1, -100000 - 1000 * i, -100000 + 1000 * i, -20000 - 1000 * i, -5000 - 100 * i) & vbCrLf))
        Dim form = StartForm(TestFile("CH_Coef;1;1;0.001;1000;" & vbCrLf & "Info;COLD;3;;1;" & vbCrLf & rows))
        Try
            ' Only C is ticked, yet all four axes are checked, so each area's range must cover its
            ' readings during the run.
            StartRealTime(form, form.CheckBox_CHC)
            ' Row i + 1 carries time i × 0.1, so the last row is numbered 20 at 1.90 s.
            WaitFor(Function() form.TextBox_Output.Text.Contains("20;1.90;"))
            Run(Sub()
                    form.Button_Apply.PerformClick()
                    ' Output columns are row number, time, then A, B, C and T, so columns 2 to 5
                    ' line up with CHA to CHT in that order.
                    Dim readings = form.TextBox_Output.Lines.Where(Function(row) row <> "").Select(Function(row) row.Split(";"c)).ToList()
                    For column = 2 To 5
                        Dim axis = form.Chart1.ChartAreas({"CHA", "CHB", "CHC", "CHT"}(column - 2)).AxisY
                        For Each reading In readings
                            Assert.InRange(Double.Parse(reading(column)), axis.Minimum, axis.Maximum)
                        Next
                    Next
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub UnpluggingTurnsTheButtonBrownAndStopsTheRun()
        Dim stand = BurnTest()
        Dim form = StartForm(stand)
        Try
            Run(Sub()
                    form.RadioButton_Real_Time.Checked = True
                    form.Button_Apply.PerformClick()
                End Sub)
            ' Deleting the file the form was started with unplugs the stand. The run then stops on
            ' its own, without a STOP press.
            File.Delete(stand)
            WaitFor(Function() form.Button_GLCD_THRUST_STAND.BackColor = Color.Brown)
            Run(Sub() Assert.Equal("APPLY", form.Button_Apply.Text))
        Finally
            Close(form)
        End Try
    End Sub

End Class
