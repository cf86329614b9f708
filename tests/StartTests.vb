''' <summary>
''' Starts the form with no stand attached and checks its first state: help loaded, the calibration,
''' download and light controls hidden, the stand button not green, twelve tabs, and temp.log
''' holding one apostrophe line. Tab 9 is selected first, since controls on an unselected tab report
''' Visible as false.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartLoadsHelpLogsTheStartAndHidesTheStepsWithNoStand()
        Dim form = StartForm()
        Try
            Run(Sub()
                    Assert.Contains("THRUST STAND HELP", form.RichTextBox1.Text)
                    Assert.False(form.CheckBox_OFFSET.Visible)
                    Assert.False(form.CheckBox_DL_MEM1.Visible)
                    Assert.False(form.OvalShape1.Visible)
                    Assert.NotEqual(Color.Green, form.Button_GLCD_THRUST_STAND.BackColor)
                    Assert.Equal(12, form.TabControl1.TabPages.Count)
                    form.TabControl1.SelectedIndex = 9
                    Assert.True(form.CheckBox_T5_SUMMARY.Visible)
                    Assert.False(form.Label_Fmax_T5_SUMMARY.Visible)
                End Sub)
            Dim log = File.ReadAllLines("temp.log")
            Assert.Single(log)
            Assert.StartsWith("'", log(0))
        Finally
            Close(form)
        End Try
    End Sub

End Class
