Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests' forms on one thread with a message loop, as the program runs its form: the
''' form's single-instance mutex belongs to that thread.
''' </summary>
Public Module Ui

    Private ReadOnly Host As Control = StartHost()

    Private Function StartHost() As Control
        Dim created As Control = Nothing
        Dim failure As Exception = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim loopThread As New Thread(Sub()
                                         Try
                                             created = New Control()
                                             Dim handle = created.Handle
                                         Catch ex As Exception
                                             failure = ex
                                         End Try
                                         ready.Set()
                                         If failure Is Nothing Then Application.Run()
                                     End Sub)
        loopThread.IsBackground = True
        loopThread.SetApartmentState(ApartmentState.STA)
        loopThread.Start()
        ready.WaitOne()
        If failure IsNot Nothing Then Throw New InvalidOperationException("The forms' thread could not start", failure)
        Return created
    End Function

    Public Sub Run(action As Action)
        Host.Invoke(action)
    End Sub

    ''' <summary>
    ''' Starts the form as the program does, in a new working folder holding rtf.txt; standFile is
    ''' the stand stand-in's data file.
    ''' </summary>
    Public Function StartForm(Optional standFile As String = Nothing) As GARVEVEL_APP
        Dim folder = Path.Combine(Path.GetTempPath(), "ralnolin_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "rtf.txt"), Path.Combine(folder, "rtf.txt"))
        Directory.SetCurrentDirectory(folder)
        Environment.SetEnvironmentVariable("THRUST_STAND_FILE", standFile)
        Dim form As GARVEVEL_APP = Nothing
        Run(Sub()
                form = New GARVEVEL_APP()
                form.Show()
            End Sub)
        Return form
    End Function

    ''' <summary>Waits, with the form's message loop running, until the condition holds.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Dim met As Boolean
        Do
            Threading.Thread.Sleep(50)
            Run(Sub() met = condition())
        Loop Until met Or DateTime.Now > deadline
        Assert.True(met, "timed out")
    End Sub

    ''' <summary>
    ''' A file in the saved format with a burn on channel A: flat at 500, a rise to 3000 at 0.8 s, a
    ''' fall to 480 (the propellant burnt) from 1.6 s; B counts up, C is 25000, T 1000 plus 10 a row.
    ''' </summary>
    Public Function BurnTest(Optional header As String = "CH_Coef;1;1;0.001;1000;" & vbCrLf & "Info;MOTOR1;7;;1;") As String
        Dim a = {500, 500, 500, 500, 520, 900, 1800, 2600, 3000, 2900, 2700, 2400, 2000, 1500, 1000, 600, 480, 480, 480, 480, 480, 480}
        Dim text = "'saved test" & vbCrLf & header & vbCrLf
        For i = 0 To a.Length - 1
            text &= String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00};{1};{2};25000;{3};", i * 0.1, a(i), 200 + i, 1000 + i * 10) & vbCrLf
        Next
        Return TestFile(text)
    End Function

    Public Sub Close(form As GARVEVEL_APP)
        Run(Sub() form.Close())
    End Sub

    ''' <summary>The title of the last message box or dialog that Answering answered.</summary>
    Public LastAnswered As String

    ''' <summary>
    ''' Runs the action on the form's thread and answers the first message box or dialog it shows
    ''' with the given result, as a person would: a file dialog gets the file name typed and its
    ''' Open or Save button.
    ''' </summary>
    Public Sub Answering(result As DialogResult, action As Action, Optional fileName As String = Nothing)
        LastAnswered = Nothing
        Run(Sub()
                Dim timer As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub()
                                           For Each open As Form In Application.OpenForms
                                               If open.Modal Then
                                                   timer.Stop()
                                                   LastAnswered = open.Text
                                                   If fileName Is Nothing Then
                                                       open.DialogResult = result
                                                   Else
                                                       For Each box In open.Controls.OfType(Of ComboBox).Where(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                                           box.Text = fileName
                                                       Next
                                                       open.Controls.OfType(Of Button).First(Function(c) c.Text = "Open" Or c.Text = "Save").PerformClick()
                                                   End If
                                                   Exit For
                                               End If
                                           Next
                                       End Sub
                timer.Start()
                Try
                    action()
                Finally
                    timer.Dispose()
                End Try
            End Sub)
    End Sub

    ''' <summary>A file of the given text in the temporary folder.</summary>
    Public Function TestFile(text As String) As String
        Dim name = Path.Combine(Path.GetTempPath(), "ralnolin_" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(name, text)
        Return name
    End Function

End Module
