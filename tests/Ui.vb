''' <summary>
''' Runs the program as a user starts it: the stand-in data server on a free port of this machine,
''' EldaDor.ini beside the program pointing DataServer at it, and Form1's default instance shown on
''' one thread with a message loop. Every test works on the form through Run, on that thread.
''' </summary>
Friend Class Ui
    Friend Shared ReadOnly Address As String
    Friend Shared ReadOnly Files As Dictionary(Of String, String)
    Friend Shared ReadOnly IniFile As String = Application.StartupPath & "\EldaDor.ini"
    Private Shared Host As Control

    Shared Sub New()
        ' The threads below get locals: a Shared field would make them wait for this constructor.
        Dim serverAddress As String = "http://127.0.0.1:" & FreePort() & "/"
        Address = serverAddress
        Dim server As New Threading.Thread(Sub() RawFileServer.RawFileServer.Serve(serverAddress)) With {.IsBackground = True}
        server.Start()
        Files = RawFileServer.RawFileServer.Files()
        ' The form downloads as it loads, so the server must be listening first.
        For attempt = 1 To 300
            Try
                Using New Net.WebClient().OpenRead(serverAddress)
                End Using
            Catch ex As Net.WebException When ex.Response Is Nothing
                Threading.Thread.Sleep(100)
                Continue For
            Catch ex As Net.WebException
            End Try
            Exit For
        Next
        Dim ready As New Threading.ManualResetEvent(False)
        Dim loopHost As Control = Nothing
        Dim loopThread As New Threading.Thread(
            Sub()
                loopHost = New Control
                loopHost.CreateControl()
                ready.Set()
                Application.Run()
            End Sub) With {.IsBackground = True}
        loopThread.SetApartmentState(Threading.ApartmentState.STA)
        loopThread.Start()
        ready.WaitOne()
        Host = loopHost
        ' Beside the program is beside the test host here; the file goes once the form has read it.
        IO.File.WriteAllText(IniFile, "DataServer=" & Address & vbCrLf)
        Run(Sub() EldaDor.My.MyProject.Forms.Form1.Show())
        IO.File.Delete(IniFile)
    End Sub

    ''' <summary>A port of this machine where nothing listens.</summary>
    Friend Shared Function FreePort() As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
    End Function

    Friend Shared Sub Run(action As Action)
        Dim failure As Exception = Nothing
        Host.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Friend Shared ReadOnly Property Form As Form1
        Get
            Return EldaDor.My.MyProject.Forms.Form1
        End Get
    End Property

    ''' <summary>The stand-in's file whose path ends with name, one array of fields a row.</summary>
    Friend Shared Function Csv(name As String) As List(Of String())
        Dim rows As New List(Of String())
        Using parser As New FileIO.TextFieldParser(New IO.StringReader(Files.First(Function(f) f.Key.EndsWith(name)).Value))
            parser.SetDelimiters(",")
            Do Until parser.EndOfData
                rows.Add(parser.ReadFields())
            Loop
        End Using
        Return rows
    End Function

    ''' <summary>Raises a control's event the way a user's action does.</summary>
    Friend Shared Sub Raise(target As Control, onEvent As String, e As EventArgs)
        GetType(Control).GetMethod(onEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ''' <summary>The list's lines, without the empty one after the last.</summary>
    Friend Shared Function ListLines() As String()
        Return Form.txt_DataList.Lines.Where(Function(l) l <> "").ToArray
    End Function
End Class
