Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Drives a shown Form1 through its controls as a person would, and plays the Ethernet
''' instrument with a listener of its own on 127.0.0.1:10733.
''' </summary>
Module FormDriver

    Function ShownForm() As Form1
        Dim form As New Form1
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Runs the message loop, so that timers tick, until the condition holds or 5 s pass.</summary>
    Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim watch = Stopwatch.StartNew()
        Do Until condition() OrElse watch.ElapsedMilliseconds > 5000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Sub Connect(ByVal form As Form1, ByVal link As RadioButton)
        link.Checked = True
        form.ConnectButton.PerformClick()
    End Sub

    Sub Send(ByVal form As Form1, ByVal command As String)
        form.CommandTextBox.Text = command
        form.CommandSendButton.PerformClick()
    End Sub

    Sub SendFile(ByVal form As Form1, ByVal text As String)
        Dim path = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, text)
        form.SendFileNameBox.Text = path
        form.SendFileButton.PerformClick()
        IO.File.Delete(path)
    End Sub

    ''' <summary>Runs the action and closes the message box that it shows; returns its caption, or Nothing.</summary>
    Function MessageShownBy(ByVal action As Action) As String
        Dim caption As String = Nothing
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms
                                            If Not TypeOf box Is Form1 Then
                                                caption = box.Text
                                                box.Close()
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        Return caption
    End Function

    ''' <summary>Types 127.0.0.1 in the address box, connects, and returns the instrument's end.</summary>
    Function ConnectEthernet(ByVal form As Form1) As TcpClient
        Dim listener As New TcpListener(IPAddress.Loopback, 10733)
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Try
            form.EnetIPAddrBox.Text = "127.0.0.1"
            form.ConnectButton.PerformClick()
            ConnectEthernet = listener.AcceptTcpClient()
            ConnectEthernet.ReceiveTimeout = 5000
        Finally
            listener.Stop()
        End Try
    End Function

    ''' <summary>Reads count bytes that the program sent to the instrument.</summary>
    Function Received(ByVal instrument As TcpClient, ByVal count As Integer) As String
        Dim data(count - 1) As Byte
        Dim length As Integer
        Do While length < count
            Dim read = instrument.GetStream.Read(data, length, count - length)
            If read = 0 Then Exit Do
            length += read
        Loop
        Return Text.Encoding.ASCII.GetString(data, 0, length)
    End Function
End Module
