Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend WithEvents Button_Apply, Button_GLCD_THRUST_STAND, Button_Save, Button_Open, Button_Clear_Input_output As System.Windows.Forms.Button
    Friend WithEvents Button_Image, Button_Reset, Button_Plot, Button_IMG_SUMMARY, Button_Reset_ENG, Button_Create_ENG As System.Windows.Forms.Button
    Friend WithEvents Button_OPEN_T1, Button_PLOT_T1, Button_IMG_T1, Button_RESET_T1 As System.Windows.Forms.Button
    Friend WithEvents RadioButton_Off_Line As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox_Notes, TextBox_Xmin, TextBox_Xmax, TextBox_increments, TextBox_steady_state, TextBox_waiver As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox_X_MagorGrid, CheckBox_X_MinorGrid, CheckBox_Y_MagorGrid, CheckBox_Y_MinorGrid As System.Windows.Forms.CheckBox
    Friend WithEvents Label_Status, Label_R2, Label_R3, Label_R6, Label_R7, Label_R10, Label_R11 As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T1_SUMMARY, Label_Favg_T1_SUMMARY, Label_Ito_T1_SUMMARY, Label_Isp_T1_SUMMARY, Label_Tburn_T1_SUMMARY, Label_Mgr_T1_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T2_SUMMARY, Label_Favg_T2_SUMMARY, Label_Ito_T2_SUMMARY, Label_Isp_T2_SUMMARY, Label_Tburn_T2_SUMMARY, Label_Mgr_T2_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T3_SUMMARY, Label_Favg_T3_SUMMARY, Label_Ito_T3_SUMMARY, Label_Isp_T3_SUMMARY, Label_Tburn_T3_SUMMARY, Label_Mgr_T3_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T4_SUMMARY, Label_Favg_T4_SUMMARY, Label_Ito_T4_SUMMARY, Label_Isp_T4_SUMMARY, Label_Tburn_T4_SUMMARY, Label_Mgr_T4_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T5_SUMMARY, Label_Favg_T5_SUMMARY, Label_Ito_T5_SUMMARY, Label_Isp_T5_SUMMARY, Label_Tburn_T5_SUMMARY, Label_Mgr_T5_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T6_SUMMARY, Label_Favg_T6_SUMMARY, Label_Ito_T6_SUMMARY, Label_Isp_T6_SUMMARY, Label_Tburn_T6_SUMMARY, Label_Mgr_T6_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T7_SUMMARY, Label_Favg_T7_SUMMARY, Label_Ito_T7_SUMMARY, Label_Isp_T7_SUMMARY, Label_Tburn_T7_SUMMARY, Label_Mgr_T7_SUMMARY As System.Windows.Forms.Label
    Friend WithEvents Label_Fmax_T8_SUMMARY, Label_Favg_T8_SUMMARY, Label_Ito_T8_SUMMARY, Label_Isp_T8_SUMMARY, Label_Tburn_T8_SUMMARY, Label_Mgr_T8_SUMMARY As System.Windows.Forms.Label

    ' The controls are laid out at fixed positions; each named control is then handed to the form's
    ' WithEvents member of the same name, which joins its Handles clauses.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim tabs As New TabControl With {.Name = "TabControl1", .Dock = DockStyle.Fill}
        Dim live As New TabPage("LIVE") With {.Name = "TabPage_LIVE"}
        tabs.TabPages.Add(live)
        For n = 1 To 8
            Dim page As New TabPage("T" & n) With {.Name = "TabPage_T" & n}
            tabs.TabPages.Add(page)
            AddTestPage(page, n)
        Next
        Dim summary As New TabPage("SUMMARY") With {.Name = "TabPage_SUMMARY"}
        Dim help As New TabPage("HELP") With {.Name = "TabPage_HELP"}
        Dim eng As New TabPage("ENG") With {.Name = "TabPage_ENG"}
        tabs.TabPages.AddRange({summary, help, eng})

        ' LIVE: the stand, its modes, the test's boxes and the live or off line plot.
        Add(Of Button)(live, "Button_GLCD_THRUST_STAND", "THRUST STAND", 8, 8, 110, 23)
        Add(Of Label)(live, "Label_Status", "", 122, 12, 90, 18)
        Add(Of RadioButton)(live, "RadioButton_Off_Line", "Off Line", 215, 8, 75, 23).Checked = True
        Add(Of RadioButton)(live, "RadioButton_Real_Time", "Real Time", 290, 8, 85, 23)
        Add(Of RadioButton)(live, "RadioButton_DL_Data", "DL Data", 375, 8, 75, 23)
        Add(Of RadioButton)(live, "RadioButton_FORMAT", "Format", 450, 8, 70, 23)
        Add(Of RadioButton)(live, "RadioButton_CALIBRATION", "Calibration", 520, 8, 95, 23)
        Add(Of Button)(live, "Button_Apply", "APPLY", 620, 8, 80, 23)
        For m = 1 To 3
            Add(Of CheckBox)(live, "CheckBox_DL_MEM" & m, "MEM " & m, 8 + (m - 1) * 70, 36, 65, 23)
        Next
        Dim steps = {"OFFSET", "TARE", "GROSS", "NET"}
        For k = 0 To 3
            Add(Of CheckBox)(live, "CheckBox_" & steps(k), steps(k), 225 + k * 95, 36, 70, 23)
            Add(Of PowerPacks.OvalShape)(live, "OvalShape" & (k + 1), "", 297 + k * 95, 40, 14, 14)
        Next
        Add(Of TextBox)(live, "TextBox_CAL_WEIGHT", "", 605, 36, 50, 20)
        Box(live, "TextBox_Name", "Name", 0, 62)
        Box(live, "TextBox_Test_Number", "Test number", 1, 62)
        Box(live, "TextBox_Mgr", "Mgr (gr)", 2, 62)
        Box(live, "TextBox_Tiggering_port", "Trig. port", 3, 62)
        Box(live, "TextBox_CoefA", "Coef A", 4, 62)
        Box(live, "TextBox_CoefB", "Coef B", 5, 62)
        Box(live, "TextBox_CoefC", "Coef C", 6, 62)
        Box(live, "TextBox_CoefT", "Coef T", 7, 62)
        Box(live, "TextBox_increments", "Increments", 0, 104).Text = "3"
        Box(live, "TextBox_waiver", "Waiver", 1, 104).Text = "0.5"
        Box(live, "TextBox_steady_state", "Steady state", 2, 104).Text = "0.25"
        Box(live, "TextBox_Xmin", "Xmin", 3, 104)
        Box(live, "TextBox_Xmax", "Xmax", 4, 104)
        Box(live, "TextBox_Ymin", "Ymin", 5, 104)
        Box(live, "TextBox_Ymax", "Ymax", 6, 104)
        Add(Of CheckBox)(live, "CheckBox_incremental", "Incremental", 664, 117, 90, 23).Checked = True
        Add(Of CheckBox)(live, "CheckBox_waiver", "Waiver", 756, 117, 70, 23)
        Dim channels = {"CHA", "CHB", "CHC", "CHT"}
        For k = 0 To 3
            Add(Of CheckBox)(live, "CheckBox_" & channels(k), channels(k), 8 + k * 55, 146, 52, 23)
        Next
        Dim grids = {"X_MagorGrid", "X_MinorGrid", "Y_MagorGrid", "Y_MinorGrid"}
        For k = 0 To 3
            Add(Of CheckBox)(live, "CheckBox_" & grids(k), grids(k).Replace("_", " "), 240 + k * 105, 146, 100, 23)
        Next
        Dim buttons = {"Button_Open", "Button_Save", "Button_Clear_Input_output", "Button_Reset", "Button_Plot", "Button_Image"}
        Dim captions = {"OPEN", "SAVE", "CLEAR", "RESET", "PLOT", "IMAGE"}
        For k = 0 To 5
            Add(Of Button)(live, buttons(k), captions(k), 8 + k * 82, 174, 76, 23)
        Next
        Add(Of Label)(live, "", "Input", 8, 202, 300, 15)
        Add(Of TextBox)(live, "TextBox_Input", "", 8, 217, 300, 150)
        Add(Of Label)(live, "", "Output", 8, 370, 300, 15)
        Add(Of TextBox)(live, "TextBox_Output", "", 8, 385, 300, 150)
        Add(Of Label)(live, "", "Notes", 8, 538, 300, 15)
        Add(Of TextBox)(live, "TextBox_Notes", "", 8, 553, 300, 100)
        For Each r In {1, 2, 3, 5, 6, 7, 9, 10, 11}
            Add(Of Label)(live, "Label_R" & r, "", 320 + ((r - 1) \ 4) * 200, 202 + ((r - 1) Mod 4) * 18, 195, 17)
        Next
        Dim chart1 = Add(Of Chart)(live, "Chart1", "", 320, 260, 670, 395)
        For Each channel In channels
            AddArea(chart1, channel, channel, "START_" & channel, "END_" & channel)
        Next

        ' SUMMARY: the burns of the eight tests on one chart, and their results.
        Dim summaryChart = Add(Of Chart)(summary, "Chart_SUMMARY", "", 8, 8, 640, 600)
        AddArea(summaryChart, "SUMMARY", "T1_SUMMARY", "T2_SUMMARY", "T3_SUMMARY", "T4_SUMMARY", "T5_SUMMARY", "T6_SUMMARY", "T7_SUMMARY", "T8_SUMMARY")
        Dim results = {"Fmax", "Favg", "Ito", "Isp", "Tburn", "Mgr"}
        For n = 1 To 8
            Add(Of CheckBox)(summary, "CheckBox_T" & n & "_SUMMARY", "T" & n, 660, 8 + (n - 1) * 72, 60, 20)
            For k = 0 To 5
                Add(Of Label)(summary, "Label_" & results(k) & "_T" & n & "_SUMMARY", "", 660 + (k Mod 3) * 110, 30 + (n - 1) * 72 + (k \ 3) * 18, 105, 17)
            Next
        Next
        Add(Of Button)(summary, "Button_IMG_SUMMARY", "IMAGE", 8, 615, 76, 23)

        ' HELP
        Add(Of RichTextBox)(help, "RichTextBox1", "", 0, 0, 100, 100).Dock = DockStyle.Fill

        ' ENG: the engine file of a test.
        AddArea(Add(Of Chart)(eng, "Chart_ENG", "", 8, 8, 600, 400), "ENG", "ENG")
        Add(Of Label)(eng, "", "Data", 620, 8, 200, 15)
        Add(Of TextBox)(eng, "TextBox_ENG_DATA", "", 620, 23, 360, 385)
        Box(eng, "TextBox_ENG_CODE", "Code", 0, 420)
        Box(eng, "TextBox_ENG_DIAMETER", "Diameter (mm)", 1, 420)
        Box(eng, "TextBox_ENG_LENGTH", "Length (mm)", 2, 420)
        Box(eng, "TextBox_ENG_DELAYS", "Delays", 3, 420).Text = "100"
        Box(eng, "TextBox_ENG_MGR", "Mgr (gr)", 4, 420)
        Box(eng, "TextBox_ENG_MMO", "Motor mass (gr)", 5, 420)
        Box(eng, "TextBox_ENG_MAN", "Manufacturer", 6, 420).Text = "GARVEVEL"
        Add(Of Label)(eng, "", "Notes", 8, 462, 200, 15)
        Add(Of TextBox)(eng, "TextBox_ENG_NOTES", "", 8, 477, 600, 80)
        Add(Of Button)(eng, "Button_Reset_ENG", "RESET", 620, 477, 90, 23)
        Add(Of Button)(eng, "Button_Create_ENG", "CREATE ENG", 720, 477, 90, 23)

        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(tabs)
        Me.Name = "GARVEVEL_APP"
        Me.Text = "GARVEVEL APP"
        JoinControls(Me)
    End Sub

    ''' <summary>
    ''' One test page: every control of T1, named with the page's suffix _Tn.
    ''' </summary>
    Private Sub AddTestPage(page As TabPage, n As Integer)
        Dim t = "_T" & n
        Dim buttons = {"OPEN", "PLOT", "IMG", "RESET", "ENG"}
        For k = 0 To 4
            Add(Of Button)(page, "Button_" & buttons(k) & t, buttons(k), 8 + k * 82, 8, 76, 23)
        Next
        Dim channels = {"CHA", "CHB", "CHC", "CHT"}
        For k = 0 To 3
            Add(Of CheckBox)(page, "CheckBox_" & channels(k) & t, channels(k), 430 + k * 55, 8, 52, 23)
        Next
        Box(page, "TextBox_TEST_NAME" & t, "Name", 0, 36)
        Box(page, "TextBox_TEST_N" & t, "Test number", 1, 36)
        Box(page, "TextBox_MGR" & t, "Mgr (gr)", 2, 36)
        Box(page, "TextBox_TRIG_PORT" & t, "Trig. port", 3, 36)
        Box(page, "TextBox_COEF_A" & t, "Coef A", 4, 36)
        Box(page, "TextBox_COEF_B" & t, "Coef B", 5, 36)
        Box(page, "TextBox_COEF_C" & t, "Coef C", 6, 36)
        Box(page, "TextBox_COEF_T" & t, "Coef T", 7, 36)
        Box(page, "TextBox_INCREMENTS" & t, "Increments", 0, 78).Text = "3"
        Box(page, "TextBox_WAIVER" & t, "Waiver", 1, 78).Text = "0.5"
        Box(page, "TextBox_STEADY_STATE" & t, "Steady state", 2, 78).Text = "0.25"
        Box(page, "TextBox_Xmin" & t, "Xmin", 3, 78)
        Box(page, "TextBox_Xmax" & t, "Xmax", 4, 78)
        Box(page, "TextBox_Ymin" & t, "Ymin", 5, 78)
        Box(page, "TextBox_Ymax" & t, "Ymax", 6, 78)
        Add(Of CheckBox)(page, "CheckBox_INCREMENTAL" & t, "Incremental", 664, 91, 90, 23).Checked = True
        Add(Of CheckBox)(page, "CheckBox_WAIVER" & t, "Waiver", 756, 91, 70, 23)
        Dim grids = {"X_Mg", "Xmg", "Y_Mg", "Ymg"}
        Dim captions = {"X major grid", "X minor grid", "Y major grid", "Y minor grid"}
        For k = 0 To 3
            Add(Of CheckBox)(page, "CheckBox_" & grids(k) & t, captions(k), 8 + k * 105, 118, 100, 23)
        Next
        Add(Of Label)(page, "", "Input", 8, 146, 240, 15)
        Add(Of TextBox)(page, "TextBox_INPUT" & t, "", 8, 161, 240, 160)
        Add(Of Label)(page, "", "Output", 8, 324, 240, 15)
        Add(Of TextBox)(page, "TextBox_OUTPUT" & t, "", 8, 339, 240, 160)
        Add(Of Label)(page, "", "Notes", 8, 502, 240, 15)
        Add(Of TextBox)(page, "TextBox_NOTES" & t, "", 8, 517, 240, 130)
        Dim results = {"Fmax", "TFmax", "Favg", "Tburn", "Isp", "Ito", "Mgr", "CLASS", "M_LEVEL"}
        For k = 0 To 8
            Add(Of Label)(page, "Label_" & results(k) & t, "", 260 + (k Mod 5) * 145, 146 + (k \ 5) * 18, 140, 17)
        Next
        AddArea(Add(Of Chart)(page, "Chart" & t, "", 260, 186, 725, 465), "ChartArea" & t, "T" & n & "_CHA", "T" & n & "_CHB", "T" & n & "_CHC", "T" & n & "_CHT")
        ' T1 joins its own handlers through its WithEvents members; T2 to T8 share these.
        If n = 1 Then Return
        For Each c As Control In page.Controls
            Select Case Strings.Left(c.Name, c.Name.LastIndexOf("_T") + 1)
                Case "CheckBox_CHA_", "CheckBox_CHB_", "CheckBox_CHC_", "CheckBox_CHT_" : AddHandler DirectCast(c, CheckBox).CheckedChanged, AddressOf CheckBox_CH_Tn_CheckedChanged
                Case "CheckBox_X_Mg_", "CheckBox_Xmg_", "CheckBox_Y_Mg_", "CheckBox_Ymg_" : AddHandler DirectCast(c, CheckBox).CheckedChanged, AddressOf CheckBox_Grid_Tn_CheckedChanged
                Case "TextBox_Ymin_", "TextBox_Ymax_" : AddHandler c.TextChanged, AddressOf TextBox_Y_Tn_TextChanged
                Case "Button_OPEN_" : AddHandler c.Click, AddressOf Button_OPEN_Tn_Click
                Case "Button_PLOT_" : AddHandler c.Click, AddressOf Button_PLOT_Tn_Click
                Case "Button_IMG_" : AddHandler c.Click, AddressOf Button_IMG_Tn_Click
                Case "Button_RESET_" : AddHandler c.Click, AddressOf Button_RESET_Tn_Click
            End Select
        Next
    End Sub

    Private Function Add(Of T As {Control, New})(parent As Control, name As String, text As String, x As Integer, y As Integer, width As Integer, height As Integer) As T
        Dim c As New T With {.Name = name, .Text = text, .Bounds = New Rectangle(x, y, width, height)}
        Dim box = TryCast(c, TextBox)
        If box IsNot Nothing AndAlso height > 30 Then
            box.Multiline = True
            box.ScrollBars = ScrollBars.Vertical
        End If
        parent.Controls.Add(c)
        Return c
    End Function

    ''' <summary>A text box with its caption above it, in column k of a row of eight.</summary>
    Private Function Box(parent As Control, name As String, caption As String, k As Integer, y As Integer) As TextBox
        Add(Of Label)(parent, "", caption, 8 + k * 82, y, 80, 15)
        Return Add(Of TextBox)(parent, name, "", 8 + k * 82, y + 15, 76, 20)
    End Function

    Private Sub AddArea(chart As Chart, area As String, ParamArray series As String())
        chart.ChartAreas.Add(New ChartArea(area))
        For Each seriesName In series
            chart.Series.Add(New Series(seriesName) With {.ChartArea = area})
        Next
    End Sub

    Private Sub JoinControls(parent As Control)
        For Each c As Control In parent.Controls
            Dim member = Me.GetType().GetProperty(c.Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If c.Name <> "" AndAlso member IsNot Nothing Then member.SetValue(Me, c, Nothing)
            JoinControls(c)
        Next
    End Sub

End Class
