' Reads text lines from a USB HID device, parses the semicolon-separated records into a six-column
' DataTable, and chooses which channel chart area is shown. PortDataReceived runs a small state
' machine on the shared fields counter and info_ok. The first parsed line supplies the four
' channel coefficients and the second supplies the test information. Every later line is logged
' raw to temp.log, scaled with the coefficients, stored in dt and echoed to the output box. Lines
' that begin with an apostrophe are only echoed. PlotRealTime does not touch the parsed data and
' only reconfigures Chart1's areas from the channel check boxes.
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' USB vendor and product identifiers passed to every hidWriteEx call in this file.
    ''' </summary>
    Private Const VendorID1 As Integer = &H1781
    Private Const ProductID1 As Integer = &H7ED
    ''' <summary>
    ''' An upper bound of 64 gives 65 bytes; only byte 0 (set to 0) and byte 1 (set to &amp;HFF) are
    ''' filled here before sending.
    ''' </summary>
    Private BufferOut(64) As Byte
    Dim dt As New DataTable 'Store the temp file as a Datatable
    Dim sw As StreamWriter 'Creates File Writer (Streamwritter) for temp.log
    ''' <summary>
    ''' Raw bytes of one received line; PortDataReceived decodes the whole array as ASCII.
    ''' </summary>
    Private TempBuffer() As Byte
    Private i As Integer
    ''' <summary>
    ''' Fields of the current line after the shift: index 0 holds counter, and indexes 1 to 5 hold
    ''' the device's first five fields.
    ''' </summary>
    Private CH() As String
    Private StringSeparators As String() = {";"}
    Private line As String
    ''' <summary>
    ''' Set to 1 after each parsed, non-apostrophe line and never cleared in this file.
    ''' </summary>
    Private DataReceived As Integer
    ''' <summary>
    ''' While info_ok is 0, counter 0 marks the coefficient line and counter 1 the information line;
    ''' once info_ok is 1, counter numbers the data rows starting from 1.
    ''' </summary>
    Private counter As Integer
    Private info_ok As Integer
    Dim temp As Double
    ''' <summary>
    ''' Channel scale factors, seeded from the coefficient line; on each data line they are replaced
    ''' by any numeric text in the coefficient boxes.
    ''' </summary>
    Dim coefa As Double
    Dim coefb As Double
    Dim coefc As Double
    Dim coeft As Double

    Friend WithEvents TextBox_CoefT As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_CoefC As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_CoefB As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_CoefA As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Mgr As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Tiggering_port As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Test_Number As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Name As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Input As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Output As System.Windows.Forms.TextBox
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents CheckBox_CHC As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHB As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHA As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_CHT As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton_DL_Data As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Real_Time As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Handles the single line held in TempBuffer: it echoes the line, then either treats it as a
    ''' comment or parses it. In download mode, every handled line is followed by a stop request to
    ''' the device.
    ''' </summary>
    Public Sub PortDataReceived()

        TextBox_Input.AppendText(System.Text.Encoding.ASCII.GetString(TempBuffer))
        TextBox_Input.AppendText(vbNewLine)
        line = System.Text.Encoding.ASCII.GetString(TempBuffer)
        ' Lines starting with an apostrophe are not parsed and do not advance counter.
        If Strings.Left(line, 1) = "'" Then
            If RadioButton_DL_Data.Checked Then
                ' The two bytes set here, 0 and then &HFF, form the request the existing comment
                ' describes as stopping the transfer.
                BufferOut(0) = 0 : BufferOut(1) = &HFF : HIDDLLInterface.hidWriteEx(VendorID1, ProductID1, BufferOut(0)) 'Stops the Data transfer from the Tiva
            End If
        Else
            ' The shift below reads CH(4) and writes CH(5), so the split must give at least six
            ' elements. A line such as "t;1;2;3;4;" gives exactly six, and its empty last element
            ' is overwritten; a shorter line throws IndexOutOfRangeException.
            CH = line.Split(StringSeparators, StringSplitOptions.None)
            'Separates the line in five substrings using StringSeparators as separator characters
            For i = 5 To 1 Step -1 : CH(i) = CH(i - 1) : Next i
            ' The row number takes index 0, so the device's first field moves to CH(1) and is
            ' never scaled.
            CH(0) = counter.ToString

            ' This block runs before the header checks below, so the information line, which is
            ' what sets info_ok to 1, is not itself stored as data.
            If info_ok = 1 Then
                If RadioButton_Real_Time.Checked Then
                    Try
                        ' The log gets the raw device fields before scaling. If sw is Nothing or
                        ' the write fails, the exception is caught and only a message box is
                        ' shown.
                        sw.WriteLine(CH(1) & ";" & CH(2) & ";" & CH(3) & ";" & CH(4) & ";" & CH(5) & ";")
                    Catch ex As Exception
                        MsgBox("THE temp.log FILE CAN NOT BE OPENED.", MsgBoxStyle.OkOnly, "TEMP.LOG")
                    End Try
                End If

                ' A box that holds no number, such as one the user is still typing in, keeps the
                ' last coefficient.
                If IsNumeric(TextBox_CoefA.Text) Then coefa = TextBox_CoefA.Text
                If IsNumeric(TextBox_CoefB.Text) Then coefb = TextBox_CoefB.Text
                If IsNumeric(TextBox_CoefC.Text) Then coefc = TextBox_CoefC.Text
                If IsNumeric(TextBox_CoefT.Text) Then coeft = TextBox_CoefT.Text

                'Converts the channel values to forces and preserves two decimal points
                temp = Double.Parse(CH(2)) * coefa * 0.00980665
                ' Math.Round uses round-half-to-even by default, and Double.Parse follows the
                ' current culture's number format.
                CH(2) = Math.Round(temp, 2).ToString
                ' Channels A and B are multiplied by their coefficient and by 0.00980665, standard
                ' gravity divided by 1000. For example, raw 1000 with a coefficient of 2 gives
                ' 19.6133, which is stored as "19.61".
                temp = Double.Parse(CH(3)) * coefb * 0.00980665
                CH(3) = Math.Round(temp, 2).ToString
                ' Channel C is scaled by its coefficient alone, without the gravity factor.
                temp = Double.Parse(CH(4)) * coefc
                CH(4) = Math.Round(temp, 2).ToString
                ' Channel T is divided by its coefficient instead. Because this is Double
                ' division, a coefficient of 0 gives Infinity or NaN rather than throwing.
                temp = Double.Parse(CH(5)) / coeft
                CH(5) = Math.Round(temp, 2).ToString

                ' Rows.Add needs dt to have at least six columns; the values added are the strings
                ' built above.
                dt.Rows.Add(CH(0), CH(1), CH(2), CH(3), CH(4), CH(5))
                ' Echoes the row just added by reading it back from the table's last position.
                TextBox_Output.AppendText(dt.Rows(dt.Rows.Count - 1)(0).ToString() & ";" & dt.Rows(dt.Rows.Count - 1)(1).ToString() & ";" & dt.Rows(dt.Rows.Count - 1)(2).ToString() _
                                                         & ";" & dt.Rows(dt.Rows.Count - 1)(3).ToString() & ";" & dt.Rows(dt.Rows.Count - 1)(4).ToString() & ";" & dt.Rows(dt.Rows.Count - 1)(5).ToString() & Environment.NewLine)
            End If

            ' On the first parsed line, fields 2 to 5 become the starting coefficients. A box is
            ' filled only if it is empty, so values the user typed take precedence.
            If counter = 0 And info_ok = 0 Then
                coefa = Double.Parse(CH(2))
                coefb = Double.Parse(CH(3))
                coefc = Double.Parse(CH(4))
                coeft = Double.Parse(CH(5))
                If TextBox_CoefA.Text = "" Then TextBox_CoefA.Text = coefa.ToString
                If TextBox_CoefB.Text = "" Then TextBox_CoefB.Text = coefb.ToString
                If TextBox_CoefC.Text = "" Then TextBox_CoefC.Text = coefc.ToString
                If TextBox_CoefT.Text = "" Then TextBox_CoefT.Text = coeft.ToString
                If RadioButton_Real_Time.Checked Then
                    Try
                        ' Logs the coefficients as they appear in the boxes, which can differ from
                        ' the values just parsed.
                        sw.WriteLine("CH_Coef" & ";" & TextBox_CoefA.Text & ";" & TextBox_CoefB.Text & ";" & TextBox_CoefC.Text & ";" & TextBox_CoefT.Text & ";")
                    Catch ex As Exception
                        MsgBox("THE temp.log FILE CAN NOT BE OPENED.", MsgBoxStyle.OkOnly, "TEMP.LOG")
                    End Try
                End If
            End If

            ' The second parsed line fills the information boxes. Resetting counter here lets the
            ' increment below number the first data row as 1.
            If counter = 1 And info_ok = 0 Then
                If TextBox_Name.Text = "" Then TextBox_Name.Text = CH(2)
                If TextBox_Test_Number.Text = "" Then TextBox_Test_Number.Text = CH(3)
                If TextBox_Mgr.Text = "" Then TextBox_Mgr.Text = CH(4)
                If TextBox_Tiggering_port.Text = "" Then TextBox_Tiggering_port.Text = CH(5)
                counter = 0
                info_ok = 1
                If RadioButton_Real_Time.Checked Then
                    Try
                        sw.WriteLine("Info" & ";" & TextBox_Name.Text & ";" & TextBox_Test_Number.Text & ";" & TextBox_Mgr.Text & ";" & TextBox_Tiggering_port.Text & ";")
                    Catch ex As Exception
                        MsgBox("THE temp.log FILE CAN NOT BE OPENED.", MsgBoxStyle.OkOnly, "TEMP.LOG")
                    End Try
                End If
            End If
            counter += 1
            DataReceived = 1

            ' In download mode, the stop request is sent after every parsed line, not only after
            ' comment lines.
            If RadioButton_DL_Data.Checked Then
                BufferOut(0) = 0 : BufferOut(1) = &HFF : HIDDLLInterface.hidWriteEx(VendorID1, ProductID1, BufferOut(0)) 'Stops the Data transfer from the Tiva
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows one chart area and sets up its axes, grids, cursor selection and scroll buttons. The
    ''' four checks run in the order A, B, C, T and each hides the other areas, so when several
    ''' boxes are checked the last one wins. When none is checked, the areas are left as they were.
    ''' </summary>
    Public Sub PlotRealTime()

        If CheckBox_CHA.Checked = True Then
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            Chart1.ChartAreas("CHA").Visible = True

            Chart1.ChartAreas("CHA").AxisX.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHA").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHA").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHA").AxisY.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHA").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHA").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHA").AxisY.LabelStyle.Enabled = True

            ' Lets the user select an X range on the visible area with the cursor.
            Chart1.ChartAreas("CHA").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHA").CursorX.IsUserSelectionEnabled = True
            Chart1.ChartAreas("CHA").AxisY.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHA").AxisX.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All

        End If

        If CheckBox_CHB.Checked = True Then
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            Chart1.ChartAreas("CHB").Visible = True

            Chart1.ChartAreas("CHB").AxisX.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHB").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisY.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHB").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHB").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHB").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHB").CursorX.IsUserSelectionEnabled = True
            Chart1.ChartAreas("CHB").AxisY.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHB").AxisX.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All

        End If

        If CheckBox_CHC.Checked = True Then
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHT").Visible = False
            Chart1.ChartAreas("CHC").Visible = True

            Chart1.ChartAreas("CHC").AxisX.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHC").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisY.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHC").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHC").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHC").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHC").CursorX.IsUserSelectionEnabled = True
            Chart1.ChartAreas("CHC").AxisY.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHC").AxisX.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All

        End If

        If CheckBox_CHT.Checked = True Then
            Chart1.ChartAreas("CHA").Visible = False
            Chart1.ChartAreas("CHB").Visible = False
            Chart1.ChartAreas("CHC").Visible = False
            Chart1.ChartAreas("CHT").Visible = True

            Chart1.ChartAreas("CHT").AxisX.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHT").AxisX.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisX.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisY.IntervalAutoMode = CType(-1, IntervalAutoMode)
            Chart1.ChartAreas("CHT").AxisY.MajorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisY.MinorGrid.Enabled = True
            Chart1.ChartAreas("CHT").AxisY.LabelStyle.Enabled = True

            Chart1.ChartAreas("CHT").CursorX.IsUserEnabled = True
            Chart1.ChartAreas("CHT").CursorX.IsUserSelectionEnabled = True
            Chart1.ChartAreas("CHT").AxisY.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All
            Chart1.ChartAreas("CHT").AxisX.ScrollBar.ButtonStyle = ScrollBarButtonStyles.All

        End If


    End Sub

End Class
