' Stand-in for the thrust stand's USB HID library (a Windows DLL) and for the stand itself.
' The stand is a data file named by the THRUST_STAND_FILE setting (an environment variable), in the
' format the program saves: CH_Coef, Info, then time;A;B;C;T; lines. While the file exists the
' stand is plugged in; it answers the program's commands with the file's lines, one report each.
Imports System.IO
Imports System.Runtime.InteropServices

Public Module HIDDLLInterface

    Private Const StandHandle As Integer = 1
    Private Const StandVendorID As Integer = &H1781
    Private Const StandProductID As Integer = &H7ED
    ' A report is the report-ID byte and 64 data bytes.
    Private Const ReportLength As Integer = 65

    Private Owner As Object
    Private StandFile As String
    Private Plugged As Boolean
    Private ReadNotify As Boolean
    Private Lines As New List(Of String)
    Private NextLine As Integer
    Private Streaming As Boolean
    Private Downloading As Boolean
    Private AwaitWeight As Boolean
    Private ReadOnly Report(ReportLength - 1) As Byte
    Private WithEvents StandTimer As Timer

    ' The library takes the first element of the caller's buffer ByRef and reads or fills the whole
    ' report from there.
    <DllImport("libc", EntryPoint:="memcpy")>
    Private Function CopyReport(ByRef destination As Byte, source As Byte(), count As IntPtr) As IntPtr
    End Function

    <DllImport("libc", EntryPoint:="memcpy")>
    Private Function CopyReport(destination As Byte(), ByRef source As Byte, count As IntPtr) As IntPtr
    End Function

    Public Sub ConnectToHID(form As Object)
        Owner = form
        StandFile = Environment.GetEnvironmentVariable("THRUST_STAND_FILE")
        Plugged = Not String.IsNullOrEmpty(StandFile) AndAlso File.Exists(StandFile)
        ReadNotify = False
        Streaming = False
        Downloading = False
        AwaitWeight = False
        StandTimer = New Timer With {.Interval = 100}
        StandTimer.Start()
        If Plugged Then
            Owner.OnPlugged(StandHandle)
            Owner.OnChanged()
        End If
    End Sub

    Public Sub DisconnectFromHID()
        If StandTimer IsNot Nothing Then StandTimer.Stop()
    End Sub

    Public Function hidGetHandle(vendorID As Integer, productID As Integer) As Integer
        If Plugged And vendorID = StandVendorID And productID = StandProductID Then Return StandHandle
        Return 0
    End Function

    Public Function hidGetVendorID(handle As Integer) As Integer
        If handle = StandHandle Then Return StandVendorID
        Return 0
    End Function

    Public Function hidGetProductID(handle As Integer) As Integer
        If handle = StandHandle Then Return StandProductID
        Return 0
    End Function

    Public Sub hidSetReadNotify(handle As Integer, value As Boolean)
        If handle = StandHandle Then ReadNotify = value
    End Sub

    Public Function hidRead(handle As Integer, ByRef buffer As Byte) As Boolean
        If handle <> StandHandle Or Not Plugged Then Return False
        CopyReport(buffer, Report, New IntPtr(ReportLength))
        Return True
    End Function

    Public Function hidWriteEx(vendorID As Integer, productID As Integer, ByRef buffer As Byte) As Boolean
        If Not Plugged Or vendorID <> StandVendorID Or productID <> StandProductID Then Return False
        Dim command(ReportLength - 1) As Byte
        CopyReport(command, buffer, New IntPtr(ReportLength))
        If AwaitWeight Then
            ' The calibration weight that follows &H9 is taken without reply.
            AwaitWeight = False
            Return True
        End If
        Select Case command(1)
            Case &H5
                LoadLines()
                Streaming = True
            Case &H2, &H3, &H4
                LoadLines()
                Downloading = True
                SendLater()
            Case &HFF
                If Downloading Then SendLater()
            Case &HFE
                Streaming = False
                Downloading = False
            Case &H9
                AwaitWeight = True
        End Select
        Return True
    End Function

    ' The stand's lines: every line of the file but the comments.
    Private Sub LoadLines()
        Lines.Clear()
        For Each fileLine In File.ReadAllLines(StandFile)
            If fileLine <> "" And Not fileLine.StartsWith("'") Then Lines.Add(fileLine)
        Next
        NextLine = 0
    End Sub

    Private Sub SendLater()
        DirectCast(Owner, Control).BeginInvoke(New MethodInvoker(AddressOf SendDownloadLine))
    End Sub

    ' A download ends with a line starting with an apostrophe.
    Private Sub SendDownloadLine()
        If Not Downloading Then Return
        If NextLine < Lines.Count Then
            Send(Lines(NextLine))
            NextLine += 1
        Else
            Downloading = False
            Send("'END OF MEMORY")
        End If
    End Sub

    Private Sub Send(text As String)
        Array.Clear(Report, 0, ReportLength)
        Dim bytes = System.Text.Encoding.ASCII.GetBytes(text)
        Array.Copy(bytes, 0, Report, 1, Math.Min(bytes.Length, ReportLength - 1))
        If ReadNotify Then Owner.OnRead(StandHandle)
    End Sub

    Private Sub StandTimer_Tick(sender As Object, e As EventArgs) Handles StandTimer.Tick
        If Plugged And Not File.Exists(StandFile) Then
            Plugged = False
            Streaming = False
            Downloading = False
            Owner.OnUnplugged(StandHandle)
        ElseIf Streaming And NextLine < Lines.Count Then
            Send(Lines(NextLine))
            NextLine += 1
        End If
    End Sub

End Module
