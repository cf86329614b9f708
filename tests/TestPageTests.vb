''' <summary>
''' The test pages T1 to T8 (T5 stands for T2 to T8, which share their code), the summary page and
''' the ENG page, through the form's own handlers.
''' </summary>
Public Class TestPageTests

    ''' <summary>
    ''' Finds the control named name &amp; "_T" &amp; n anywhere on the form and takes the first
    ''' match; a name with no match fails at the (0) index. The Object return lets callers use
    ''' PerformClick, Checked, Text or ChartAreas through late binding.
    ''' </summary>
    Private Shared Function Page(form As GARVEVEL_APP, name As String, n As Integer) As Object
        Return form.Controls.Find(name & "_T" & n, True)(0)
    End Function

    ''' <summary>Opens the file on page n and plots channel A.</summary>
    Private Shared Function Plotted(n As Integer, fileName As String) As GARVEVEL_APP
        ' Tab n is selected first, so the page's controls are showing while the file is opened and
        ' plotted.
        Dim form = StartForm()
        Run(Sub() form.TabControl1.SelectedIndex = n)
        Answering(DialogResult.OK, Sub() Page(form, "Button_OPEN", n).PerformClick(), fileName)
        Run(Sub() Page(form, "CheckBox_CHA", n).Checked = True)
        Answering(DialogResult.OK, Sub() Page(form, "Button_PLOT", n).PerformClick())
        Return form
    End Function

    ''' <summary>
    ''' Same shape as the live page's string: the page's nine result labels, the six summary labels
    ''' for test n, then the page's rows. The summary labels sit on tab 9, and a control on an
    ''' unselected tab reports Visible as false, so the tab switches there and back to n.
    ''' </summary>
    Private Shared Function Results(form As GARVEVEL_APP, n As Integer) As String
        Dim texts As String = ""
        Run(Sub()
                For Each result In {"Fmax", "TFmax", "Favg", "Tburn", "Isp", "Ito", "Mgr", "CLASS", "M_LEVEL"}
                    texts &= If(Page(form, "Label_" & result, n).Visible, Page(form, "Label_" & result, n).Text, "-") & "|"
                Next
                form.TabControl1.SelectedIndex = 9
                For Each result In {"Fmax", "Favg", "Ito", "Isp", "Tburn", "Mgr"}
                    Dim label = form.Controls.Find("Label_" & result & "_T" & n & "_SUMMARY", True)(0)
                    texts &= If(label.Visible, label.Text, "-") & "|"
                Next
                form.TabControl1.SelectedIndex = n
                texts &= Page(form, "TextBox_Xmin", n).Text & "-" & Page(form, "TextBox_Xmax", n).Text
            End Sub)
        Return texts
    End Function

    ' The analysis, its labels and summary labels, the trace, and the burn that the summary box draws.
    <Theory>
    <InlineData(1)>
    <InlineData(5)>
    Public Sub PlotOnATestPageShowsTheBurnAndItsSummary(n As Integer)
        Dim form = Plotted(n, BurnTest())
        Try
            ' Both pages give the live page's figures for the same file, and the summary repeats
            ' Fmax, Favg, Ito, Isp, Tburn and Mgr in that order.
            Assert.Equal("Fmax=24.52 N|Tfmax=0.5 sec|Favg=12 N|Tburn=1.3 sec|Isp=82.14 sec|Ito=15.61 N/sec|Mgr=19 gr|CLASS D|Low Power|" &
                         "Fmax=24.52 N|Favg=12 N|Ito=15.61 N/sec|Isp=82.14 sec|Tburn=1.3 sec|Mgr=19 gr|3-16", Results(form, n))
            Run(Sub()
                    Dim chart = Page(form, "Chart", n)
                    Assert.True(chart.ChartAreas("ChartArea_T" & n).Visible)
                    Assert.Equal(15 + 14 + 15, chart.Series("T" & n & "_CHA").Points.Count)
                    Dim summary As CheckBox = form.Controls.Find("CheckBox_T" & n & "_SUMMARY", True)(0)
                    ' Ticking the summary box draws the burn's 14 rows, 3 to 16, on the summary
                    ' chart; unticking removes them.
                    summary.Checked = True
                    Assert.Equal(14, form.Chart_SUMMARY.Series("T" & n & "_SUMMARY").Points.Count)
                    summary.Checked = False
                    Assert.Equal(0, form.Chart_SUMMARY.Series("T" & n & "_SUMMARY").Points.Count)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub PlotOnATestPageWithNoRiseShowsUnableToDetect()
        Dim flat = TestFile("CH_Coef;1;1;0.001;1000;" & vbCrLf & "Info;FLAT;8;;1;" & vbCrLf & String.Concat(Enumerable.Range(0, 20).Select(Function(i) i & ";500;200;25000;1000;" & vbCrLf)))
        Dim form = Plotted(5, flat)
        Try
            Assert.Equal("ERROR", LastAnswered)
            ' Nothing is found, so the nine page labels and the six summary labels all give "-",
            ' and the empty row boxes give "" & "-" & "".
            Assert.Equal("-|-|-|-|-|-|-|-|-|-|-|-|-|-|-|-", Results(form, 5))
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub ResetEmptiesTheTestPage()
        Dim form = Plotted(5, BurnTest())
        Try
            Run(Sub()
                    ' STEADY_STATE is changed first, so the check after Reset shows that the
                    ' default 0.25 is put back.
                    Page(form, "TextBox_STEADY_STATE", 5).Text = "1"
                    Page(form, "Button_RESET", 5).PerformClick()
                    Assert.Equal("", Page(form, "TextBox_INPUT", 5).Text & Page(form, "TextBox_TEST_NAME", 5).Text & Page(form, "TextBox_COEF_A", 5).Text)
                    Assert.Equal("0.25", Page(form, "TextBox_STEADY_STATE", 5).Text)
                    Assert.False(Page(form, "CheckBox_CHA", 5).Checked)
                    Assert.False(Page(form, "Label_Fmax", 5).Visible)
                    Assert.False(Page(form, "Chart", 5).ChartAreas("ChartArea_T5").Visible)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    ' The channel boxes stay one at a time, the grid boxes switch the page's grids, an empty Ymin
    ' box falls back to the plot's range; T8's waiver and incremental exclude each other.
    <Fact>
    Public Sub TestPageBoxesSwitchChannelsGridsAndRange()
        Dim form = Plotted(5, BurnTest())
        Try
            Run(Sub()
                    Dim area = Page(form, "Chart", 5).ChartAreas("ChartArea_T5")
                    Page(form, "CheckBox_CHB", 5).Checked = True
                    Assert.False(Page(form, "CheckBox_CHA", 5).Checked)
                    Page(form, "CheckBox_X_Mg", 5).Checked = True
                    Page(form, "CheckBox_Ymg", 5).Checked = True
                    Assert.True(area.AxisX.MajorGrid.Enabled And area.AxisY.MinorGrid.Enabled)
                    Page(form, "CheckBox_X_Mg", 5).Checked = False
                    Assert.False(area.AxisX.MajorGrid.Enabled)
                    ' A typed Ymin sets the axis minimum at once; clearing the box goes back to 0
                    ' for this plot.
                    Page(form, "TextBox_Ymin", 5).Text = "-5"
                    Assert.Equal(-5.0, area.AxisY.Minimum)
                    Page(form, "TextBox_Ymin", 5).Text = ""
                    Assert.Equal(0.0, area.AxisY.Minimum)
                    form.CheckBox_WAIVER_T8.Checked = True
                    Assert.False(form.CheckBox_INCREMENTAL_T8.Checked)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    ' The ENG lines: times and thrusts from the start row on, a closing zero point one step past the
    ' end, and both masses / 1000 in the header of the file Create ENG writes.
    <Fact>
    Public Sub EngOnATestPageFillsTheEngPageAndCreateWritesTheFile()
        Dim form = Plotted(5, BurnTest())
        Dim engine = Path.Combine(Directory.GetCurrentDirectory(), "ENGINES", "motor.eng")
        Try
            Run(Sub()
                    ' The ENG button fills the ENG page from this page's burn and switches to it.
                    ' The code D12 matches the CLASS D and Favg=12 N found by the plot.
                    form.Button_ENG_T5.PerformClick()
                    Assert.Same(form.TabPage_ENG, form.TabControl1.SelectedTab)
                    Assert.Equal("D12", form.TextBox_ENG_CODE.Text)
                    Assert.Equal(13, form.Chart_ENG.Series("ENG").Points.Count)
                    form.TextBox_ENG_DIAMETER.Text = "29"
                    form.TextBox_ENG_LENGTH.Text = "124"
                    form.TextBox_ENG_NOTES.Text = "test note"
                End Sub)
            ' Create refuses with ERROR while the two mass boxes are empty, and writes no file.
            Answering(DialogResult.OK, Sub() form.Button_Create_ENG.PerformClick())
            Assert.Equal("ERROR", LastAnswered)
            Assert.False(File.Exists(engine))
            Run(Sub()
                    form.TextBox_ENG_MGR.Text = "120"
                    form.TextBox_ENG_MMO.Text = "40"
                End Sub)
            Answering(DialogResult.OK, Sub() form.Button_Create_ENG.PerformClick(), engine)
            Dim lines = File.ReadAllLines(engine)
            ' The file opens with a bare ";" line and each notes line behind ";". The header
            ' follows: code, diameter, length, delays, both masses divided by 1000 (120 → 0.12, 40
            ' → 0.04), then GARVEVEL.
            Assert.Equal({";", ";test note", "D12 29 124 100 0.12 0.04 GARVEVEL", "0.1 0.2", "0.2 3.93"}, lines.Take(5))
            ' The file ends with the last burn point, the closing zero 0.1 s later, and a bare
            ' ";".
            Assert.Equal({"1.3 -0.19", "1.4 0", ";"}, lines.Skip(lines.Length - 3))
            Run(Sub()
                    ' Reset ENG empties the data and code, puts the delays back to 100 and clears
                    ' the ENG chart.
                    form.Button_Reset_ENG.PerformClick()
                    Assert.Equal("", form.TextBox_ENG_DATA.Text & form.TextBox_ENG_CODE.Text)
                    Assert.Equal("100", form.TextBox_ENG_DELAYS.Text)
                    Assert.Equal(0, form.Chart_ENG.Series("ENG").Points.Count)
                End Sub)
        Finally
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub SummaryImageSavesThePictureInTheWorkingFolder()
        Dim form = StartForm()
        Try
            Run(Sub()
                    form.Location = New Point(0, 0)
                    form.TabControl1.SelectedIndex = 9
                    form.Button_IMG_SUMMARY.PerformClick()
                End Sub)
            ' Single needs exactly one matching summary picture, so a file left in the working
            ' folder by an earlier run makes this fail.
            Assert.Single(Directory.GetFiles(".", "GLCD_THRUST_STAND_SUMMARY_*.png"))
        Finally
            Close(form)
        End Try
    End Sub

End Class
