' Main window of a thrust-stand application. On load it allows only one running copy and sets the
' en-US culture. It then connects to the HID device, hides the calibration and result controls,
' and builds six-channel tables for the live view and for tests T1 to T8, plus X/Y summary tables.
' It also loads the help text and stamps temp.log. The HID handlers share BufferIn, HID_Connected,
' apply_button and sw. OnChanged takes the device handle and turns on read notification, OnPlugged
' and OnUnplugged mark the device state, and OnRead copies each report through PassBuffer and
' calls PortDataReceived while apply_button is 1.
Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports System.Globalization

Partial Public Class GARVEVEL_APP
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button_ENG_T8 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T7 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T6 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T5 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T4 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T3 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T2 As System.Windows.Forms.Button
    Friend WithEvents Button_ENG_T1 As System.Windows.Forms.Button
    Friend WithEvents TabPage_HELP As System.Windows.Forms.TabPage
    Friend WithEvents RadioButton_CALIBRATION As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox_DL_MEM3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_DL_MEM2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_DL_MEM1 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton_FORMAT As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox_NET As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_GROSS As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_TARE As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_OFFSET As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_CAL_WEIGHT As System.Windows.Forms.TextBox
    Friend WithEvents OvalShape3 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents OvalShape2 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents OvalShape1 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents OvalShape4 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Private WithEvents SerialPort1 As System.IO.Ports.SerialPort
    ' A report is the report-ID byte and 64 data bytes.
    Private BufferIn(64) As Byte
    ''' <summary>
    ''' Only OnChanged writes this field; OnPlugged, OnUnplugged and OnRead take a parameter of the
    ''' same name that hides it.
    ''' </summary>
    Private pHandle1 As Integer
    ''' <summary>
    ''' Set to 1 only when a device with VendorID1 and ProductID1 is plugged; set to 0 at load and
    ''' on unplug.
    ''' </summary>
    Private HID_Connected As Integer
    ''' <summary>
    ''' Kept open for the life of the form, so the named mutex stays owned while this copy runs.
    ''' </summary>
    Private objMutex As Mutex
    Private help_txt As String

    Private Sub GARVEVEL_APP_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' The mutex is named, so every process that opens this name gets the same object.
        ' WaitOne(0) returns at once: if another process already owns it, this copy releases its
        ' handle, shows a message and ends.
        objMutex = New Mutex(False, "MyApplicationName")
        If objMutex.WaitOne(0, False) = False Then
            objMutex.Close()
            objMutex = Nothing
            MessageBox.Show("Another instance is already running!")
            End
        End If

        ' With en-US, numbers are formatted and parsed with a period as the decimal separator,
        ' whatever the machine's regional settings are.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

#Region "HID INIT"
        ConnectToHID(Me)

        ' The calibration, memory and format controls and the four oval indicators start hidden.
        CheckBox_DL_MEM1.Visible = False
        CheckBox_DL_MEM2.Visible = False
        CheckBox_DL_MEM3.Visible = False
        CheckBox_OFFSET.Visible = False
        CheckBox_TARE.Visible = False
        CheckBox_GROSS.Visible = False
        CheckBox_NET.Visible = False
        TextBox_CAL_WEIGHT.Visible = False
        OvalShape1.Visible = False
        OvalShape2.Visible = False
        OvalShape3.Visible = False
        OvalShape4.Visible = False
#End Region

#Region "T1_LIVE GRAPHIC INIT"
        ' Columns.Add with only a name creates String columns, so every channel value is stored as
        ' text.
        dt.Columns.Add("CH0")
        dt.Columns.Add("CH1")
        dt.Columns.Add("CH2")
        dt.Columns.Add("CH3")
        dt.Columns.Add("CH4")
        dt.Columns.Add("CH5")

        ' apply_button at 0 means OnRead does not call PortDataReceived until it is set to 1.
        counter = 0
        info_ok = 0
        HID_Connected = 0
        apply_button = 0
        realtime = 0
        Label_Status.Text = ""

        HideLabels()

        ' Each min starts at 1e10 and each max at -1e10. Any value between them is below the min
        ' and above the max, so the first such value can become both. Example: a first CH2 value
        ' of 3.5 lies under 1e10 and over -1e10. CH0 and CH1 get no such start here.
        CH2_live_y_min = 10000000000
        CH2_live_y_max = -10000000000
        CH2_live_y_min_abs = 10000000000
        CH2_live_y_max_abs = -10000000000
        CH3_live_y_min = 10000000000
        CH3_live_y_max = -10000000000
        CH3_live_y_min_abs = 10000000000
        CH3_live_y_max_abs = -10000000000
        CH4_live_y_min = 10000000000
        CH4_live_y_max = -10000000000
        CH4_live_y_min_abs = 10000000000
        CH4_live_y_max_abs = -10000000000
        CH5_live_y_min = 10000000000
        CH5_live_y_max = -10000000000
        CH5_live_y_min_abs = 10000000000
        CH5_live_y_max_abs = -10000000000

#End Region

#Region "T1_GRAPHIC INIT"

        ' Each of tests T1 to T8 has its own table with the same six channel columns. Its summary
        ' labels stay hidden until they are shown elsewhere.
        dt_T1.Columns.Add("CH0")
        dt_T1.Columns.Add("CH1")
        dt_T1.Columns.Add("CH2")
        dt_T1.Columns.Add("CH3")
        dt_T1.Columns.Add("CH4")
        dt_T1.Columns.Add("CH5")

        HideLabels_T1()
        Label_Fmax_T1_SUMMARY.Visible = False
        Label_Favg_T1_SUMMARY.Visible = False
        Label_Ito_T1_SUMMARY.Visible = False
        Label_Isp_T1_SUMMARY.Visible = False
        Label_Tburn_T1_SUMMARY.Visible = False
        Label_Mgr_T1_SUMMARY.Visible = False

#End Region

#Region "T2_GRAPHIC INIT"

        dt_T2.Columns.Add("CH0")
        dt_T2.Columns.Add("CH1")
        dt_T2.Columns.Add("CH2")
        dt_T2.Columns.Add("CH3")
        dt_T2.Columns.Add("CH4")
        dt_T2.Columns.Add("CH5")

        HideLabels_T2()
        Label_Fmax_T2_SUMMARY.Visible = False
        Label_Favg_T2_SUMMARY.Visible = False
        Label_Ito_T2_SUMMARY.Visible = False
        Label_Isp_T2_SUMMARY.Visible = False
        Label_Tburn_T2_SUMMARY.Visible = False
        Label_Mgr_T2_SUMMARY.Visible = False

#End Region

#Region "T3_GRAPHIC INIT"

        dt_T3.Columns.Add("CH0")
        dt_T3.Columns.Add("CH1")
        dt_T3.Columns.Add("CH2")
        dt_T3.Columns.Add("CH3")
        dt_T3.Columns.Add("CH4")
        dt_T3.Columns.Add("CH5")

        HideLabels_T3()

        Label_Fmax_T3_SUMMARY.Visible = False
        Label_Favg_T3_SUMMARY.Visible = False
        Label_Ito_T3_SUMMARY.Visible = False
        Label_Isp_T3_SUMMARY.Visible = False
        Label_Tburn_T3_SUMMARY.Visible = False
        Label_Mgr_T3_SUMMARY.Visible = False

#End Region

#Region "T4_GRAPHIC INIT"

        dt_T4.Columns.Add("CH0")
        dt_T4.Columns.Add("CH1")
        dt_T4.Columns.Add("CH2")
        dt_T4.Columns.Add("CH3")
        dt_T4.Columns.Add("CH4")
        dt_T4.Columns.Add("CH5")

        HideLabels_T4()

        Label_Fmax_T4_SUMMARY.Visible = False
        Label_Favg_T4_SUMMARY.Visible = False
        Label_Ito_T4_SUMMARY.Visible = False
        Label_Isp_T4_SUMMARY.Visible = False
        Label_Tburn_T4_SUMMARY.Visible = False
        Label_Mgr_T4_SUMMARY.Visible = False

#End Region

#Region "T5_GRAPHIC INIT"

        dt_T5.Columns.Add("CH0")
        dt_T5.Columns.Add("CH1")
        dt_T5.Columns.Add("CH2")
        dt_T5.Columns.Add("CH3")
        dt_T5.Columns.Add("CH4")
        dt_T5.Columns.Add("CH5")

        HideLabels_T5()

        Label_Fmax_T5_SUMMARY.Visible = False
        Label_Favg_T5_SUMMARY.Visible = False
        Label_Ito_T5_SUMMARY.Visible = False
        Label_Isp_T5_SUMMARY.Visible = False
        Label_Tburn_T5_SUMMARY.Visible = False
        Label_Mgr_T5_SUMMARY.Visible = False

#End Region

#Region "T6_GRAPHIC INIT"

        dt_T6.Columns.Add("CH0")
        dt_T6.Columns.Add("CH1")
        dt_T6.Columns.Add("CH2")
        dt_T6.Columns.Add("CH3")
        dt_T6.Columns.Add("CH4")
        dt_T6.Columns.Add("CH5")

        HideLabels_T6()

        Label_Fmax_T6_SUMMARY.Visible = False
        Label_Favg_T6_SUMMARY.Visible = False
        Label_Ito_T6_SUMMARY.Visible = False
        Label_Isp_T6_SUMMARY.Visible = False
        Label_Tburn_T6_SUMMARY.Visible = False
        Label_Mgr_T6_SUMMARY.Visible = False

#End Region

#Region "T7_GRAPHIC INIT"

        dt_T7.Columns.Add("CH0")
        dt_T7.Columns.Add("CH1")
        dt_T7.Columns.Add("CH2")
        dt_T7.Columns.Add("CH3")
        dt_T7.Columns.Add("CH4")
        dt_T7.Columns.Add("CH5")

        HideLabels_T7()

        Label_Fmax_T7_SUMMARY.Visible = False
        Label_Favg_T7_SUMMARY.Visible = False
        Label_Ito_T7_SUMMARY.Visible = False
        Label_Isp_T7_SUMMARY.Visible = False
        Label_Tburn_T7_SUMMARY.Visible = False
        Label_Mgr_T7_SUMMARY.Visible = False

#End Region

#Region "T8_GRAPHIC INIT"

        dt_T8.Columns.Add("CH0")
        dt_T8.Columns.Add("CH1")
        dt_T8.Columns.Add("CH2")
        dt_T8.Columns.Add("CH3")
        dt_T8.Columns.Add("CH4")
        dt_T8.Columns.Add("CH5")

        HideLabels_T8()

        Label_Fmax_T8_SUMMARY.Visible = False
        Label_Favg_T8_SUMMARY.Visible = False
        Label_Ito_T8_SUMMARY.Visible = False
        Label_Isp_T8_SUMMARY.Visible = False
        Label_Tburn_T8_SUMMARY.Visible = False
        Label_Mgr_T8_SUMMARY.Visible = False

#End Region

#Region "SUMMARY INIT"
        ' Each summary table holds X/Y pairs as two String columns.
        dt_T1_SUMMARY.Columns.Add("X")
        dt_T1_SUMMARY.Columns.Add("Y")

        dt_T2_SUMMARY.Columns.Add("X")
        dt_T2_SUMMARY.Columns.Add("Y")

        dt_T3_SUMMARY.Columns.Add("X")
        dt_T3_SUMMARY.Columns.Add("Y")

        dt_T4_SUMMARY.Columns.Add("X")
        dt_T4_SUMMARY.Columns.Add("Y")

        dt_T5_SUMMARY.Columns.Add("X")
        dt_T5_SUMMARY.Columns.Add("Y")

        dt_T6_SUMMARY.Columns.Add("X")
        dt_T6_SUMMARY.Columns.Add("Y")

        dt_T7_SUMMARY.Columns.Add("X")
        dt_T7_SUMMARY.Columns.Add("Y")

        dt_T8_SUMMARY.Columns.Add("X")
        dt_T8_SUMMARY.Columns.Add("Y")
#End Region

#Region "HELP INIT"
        ' The help file is read from the current working directory, which need not be the
        ' executable's folder. It must exist, because this read sits outside the Try below.
        Dim sr As StreamReader = New StreamReader(Directory.GetCurrentDirectory() + "\rtf.txt")
        help_txt = sr.ReadToEnd()
        RichTextBox1.Rtf = help_txt
        sr.Close()
#End Region

#Region "TEMP.LOG is an emergency log file"
        Try
            ' The True argument opens the file in append mode. Each start adds one line: an
            ' apostrophe, then the time in "General Date" format. The writer is closed at once.
            sw = My.Computer.FileSystem.OpenTextFileWriter(Directory.GetCurrentDirectory() + "\temp.log", True)
            sw.WriteLine("'" + Format(Now(), "General Date"))
            sw.Close()
        Catch ex As Exception
            ' Failure only shows a message; loading has already finished everything else.
            MsgBox("THE temp.log FILE CAN NOT BE OPENED." + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "TEMP.LOG")
        End Try

#End Region

    End Sub

    Private Sub GARVEVEL_APP_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed


#Region "HID DEACTIVATION"
        ' Releases the HID connection that ConnectToHID set up at load.
        DisconnectFromHID()
#End Region


    End Sub

    Public Sub OnPlugged(pHandle1 As Integer)

        ' Clears the report-ID byte before any read fills the buffer.
        BufferIn(0) = &H0

        ' In this single-line If, both statements after the colon run only when the vendor and
        ' product IDs match. Because And does not short-circuit, both IDs are always queried.
        If hidGetVendorID(pHandle1) = VendorID1 And hidGetProductID(pHandle1) = ProductID1 Then _
            Button_GLCD_THRUST_STAND.BackColor = Color.Green : HID_Connected = 1

    End Sub

    Public Sub OnUnplugged(pHandle1 As Integer)
        ' Any other unplugged device is ignored.
        If hidGetVendorID(pHandle1) = VendorID1 And hidGetProductID(pHandle1) = ProductID1 Then

            ' Turns off read notification for the device, so OnRead gets no more reports from it.
            hidSetReadNotify(hidGetHandle(VendorID1, ProductID1), False)
            Button_GLCD_THRUST_STAND.BackColor = Color.Brown
            Label_Status.Text = ""
            HID_Connected = 0

            ' A "STOP" caption means an acquisition is running. Clearing apply_button stops OnRead
            ' from calling PortDataReceived, and the writer sw is closed.
            If Button_Apply.Text = "STOP" Then

                apply_button = 0
                Button_Apply.Text = "APPLY"
                sw.Close()

            End If

        End If
    End Sub

    ''' <summary>
    ''' Stores the current handle for VendorID1/ProductID1 and turns on read notification;
    ''' hidGetHandle is called twice.
    ''' </summary>
    Public Sub OnChanged()
        pHandle1 = hidGetHandle(VendorID1, ProductID1)
        hidSetReadNotify(hidGetHandle(VendorID1, ProductID1), True)
    End Sub

    Public Sub OnRead(pHandle1 As Integer)


        ' The read writes into BufferIn from element 0. TempBuffer is refreshed only on a
        ' successful read.
        If hidRead(pHandle1, BufferIn(0)) = True Then
            PassBuffer()

        End If

        ' This runs whether or not the read succeeded, as long as an acquisition is active.
        If apply_button = 1 Then
            PortDataReceived()
        End If

    End Sub

    ''' <summary>
    ''' Hides the live-view result labels until values are ready to show.
    ''' </summary>
    Public Sub HideLabels()

        Label_R1.Visible = False
        Label_R2.Visible = False
        Label_R3.Visible = False
        Label_R5.Visible = False
        Label_R6.Visible = False
        Label_R7.Visible = False
        Label_R9.Visible = False
        Label_R10.Visible = False
        Label_R11.Visible = False

    End Sub

    Public Sub PassBuffer()
        ' UBound(BufferIn) is 64, so ReDim makes TempBuffer 65 elements, 0 to 64. Without
        ' Preserve, every element starts at zero.
        ReDim TempBuffer(UBound(BufferIn))
        ' Shifts the data left by one to drop the report-ID byte. BufferIn(1) goes to
        ' TempBuffer(0) and BufferIn(64) to TempBuffer(63); TempBuffer(64) stays 0.
        For i = 1 To UBound(BufferIn)
            TempBuffer(i - 1) = BufferIn(i)

        Next
    End Sub

End Class
