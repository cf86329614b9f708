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
        Dim ready As New ManualResetEvent(False)
        Dim loopThread As New Thread(Sub()
                                         created = New Control()
                                         Dim handle = created.Handle
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
        loopThread.IsBackground = True
        loopThread.SetApartmentState(ApartmentState.STA)
        loopThread.Start()
        ready.WaitOne()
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

    Public Sub Close(form As GARVEVEL_APP)
        Run(Sub() form.Close())
    End Sub

    ''' <summary>
    ''' Answers the next message box or dialog with the given result, as a person would.
    ''' </summary>
    Public Sub Answer(result As DialogResult)
        Run(Sub()
                Dim timer As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub()
                                           For Each open As Form In Application.OpenForms
                                               If open.Modal Then
                                                   timer.Stop()
                                                   open.DialogResult = result
                                                   Exit For
                                               End If
                                           Next
                                       End Sub
                timer.Start()
            End Sub)
    End Sub

End Module
