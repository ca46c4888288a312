Imports System.IO.Ports                         'serial comms: rs232
Imports System.Net.Sockets                      'sockets, for ethernet comms
Imports NationalInstruments.NI4882              ' GPIB Comms

''' <summary>
''' Main window that sends commands to an instrument over one of four links and shows the replies.
''' overall_status records the one open link, and every send path branches on it.
''' </summary>
Public Class Form1

    'overall status variable
    Dim overall_status As Integer                                                 'which interface selected = 0=none,1=rs232,2=enet,3=gpib,4=usb

    'constants for status
    Const NOT_CONNECTED_STATUS As Integer = 0                   'interface select constants
    Const RS232_CONNECTED_STATUS As Integer = 1
    Const ENET_CONNECTED_STATUS As Integer = 2
    Const GPIB_CONNECTED_STATUS As Integer = 3
    Const USB_CONNECTED_STATUS As Integer = 4

    Dim enet_socket As System.Net.Sockets.TcpClient             'interface variables for Ethernet
    Dim gpib_device As NationalInstruments.NI4882.Device       'GPIB interface established using Windows NI-488.2 library
    Dim usbdevice As IntPtr

    ''' <summary>
    ''' This can be called in any state. When nothing is open it only resets the UI, which is why
    ''' every settings handler can call it unconditionally.
    ''' </summary>
    Private Sub disconnect()

        If (overall_status = RS232_CONNECTED_STATUS) Then               'if RS232 then break down connection
            SerialPort1.Close()
        ElseIf (overall_status = ENET_CONNECTED_STATUS) Then            'if ethernet then break down connection
            ConnectStatusText.Text = "Disconnecting"
            ConnectStatusText.ForeColor = Color.Orange
            enet_socket.Close()
            EnetTimer.Enabled = False
        ElseIf (overall_status = GPIB_CONNECTED_STATUS) Then            'if GPIB then break down connection
            gpib_device.Dispose()
        ElseIf (overall_status = USB_CONNECTED_STATUS) Then
            SLAB_CP2110.HidUart_Close(usbdevice)
        End If

        overall_status = NOT_CONNECTED_STATUS                           'reset status
        ConnectButton.Text = "CONNECT"                                  'set button text and label
        ConnectStatusText.Text = ""
        ' Disconnecting also clears the responses, including after a send error, so they must be
        ' saved before a disconnect.
        ResponseTextBox.Text = ""
        SendFileBar.Visible = False                                     'hide file send bar

    End Sub


    Private Sub send_rs232_line(ByVal cmd_string As String)

        Dim c As Char

        Dim str_index As Integer

        Try
            For str_index = 0 To cmd_string.Length - 1                  'look at each character in the string
                c = cmd_string.Chars(str_index)
                If Not Char.IsControl(c) Then                           'unless it is a control character (ie a line feed \n)
                    ' Each printable character is written on its own and control characters are
                    ' dropped. A CR or LF inside the text never reaches the port, and only the LF
                    ' below ends the line.
                    SerialPort1.Write(cmd_string, str_index, 1)
                End If
            Next
            ' Writing to BaseStream skips the port's Encoding and NewLine, so the terminator is
            ' always one LF byte. An empty command still sends this LF.
            SerialPort1.BaseStream.WriteByte(&HA)                       'write a line feed to mark the end of the string
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)    'pop up error dialog and disconnect
            disconnect()

        End Try

    End Sub

    Private Sub send_usb_line(ByVal cmd_string As String)
        Dim length_counter, bytes_written As Integer
        Dim bytearray() As Byte
        length_counter = cmd_string.Length

        ' An empty command sends nothing, not even the LF.
        If (length_counter = 0) Then
            Exit Sub
        End If

        ' ASCII encoding turns any non-ASCII character into '?'.
        bytearray = System.Text.Encoding.ASCII.GetBytes(cmd_string + ControlChars.Lf) ' convert the string to a bytearray
        Try                                                        'attempt to send the byte array to the USB device
            SLAB_CP2110.HidUart_Write(usbdevice, bytearray, bytearray.Length, bytes_written)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            disconnect()
        End Try

    End Sub

    Private Sub send_command()

        Dim length_counter As Integer           'hold the number of bytes sent
        Dim bytearray() As Byte                 'hold the stream of bytes that comprise the string to be sent
        Dim gpib_response As String         'hold the response from the gpib device

        Dim end_of_response As Boolean


        If (overall_status = NOT_CONNECTED_STATUS) Then
            MessageBox.Show("Not Connected", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)  'check to make sure the interface is not connected
        ElseIf (SendFileBar.Visible) Then
            MessageBox.Show("Sending File", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)  'check to see if there is already a file being send not being sent
        ElseIf (overall_status = RS232_CONNECTED_STATUS) Then   'send the text and read the stream
            ResponseTextBox.Text = ""                           'clear the textbox before sending a command

            send_rs232_line(CommandTextBox.Text)               'send the string over the serial port; send_rs232 will put a LF at the end
            Try
                Do                                                      'read the response until it times out
                    ' This loop has no normal exit. With ReadTimeout at 100 ms, ReadLine throws
                    ' once the instrument has been silent for 100 ms, and the empty Catch ends the
                    ' read. A reply is complete only when there is a 100 ms gap.
                    ResponseTextBox.Text += SerialPort1.ReadLine + SerialPort1.NewLine     'exception will be thrown after time-out exits the loop
                Loop While (True)

            Catch ex As Exception

            End Try
        ElseIf (overall_status = ENET_CONNECTED_STATUS) Then                        'if Ethernet, write the command and exit without waiting for a response
            ' Nothing is read here. Ethernet replies arrive through EnetTimer_Tick.
            length_counter = CommandTextBox.Text.Length
            If (length_counter = 0) Then
                Exit Sub
            End If
            bytearray = System.Text.Encoding.ASCII.GetBytes(CommandTextBox.Text + ControlChars.Lf) ' convert the string to a bytearray for the socket
            Try                                                        'attempt to send the byte array to the socket
                ' The count is the text length plus one for the appended LF. ASCII encoding gives
                ' one byte per character, so "*IDN?" (5 characters) sends 6 bytes.
                enet_socket.GetStream.Write(bytearray, 0, length_counter + 1)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                disconnect()
            End Try
        ElseIf (overall_status = GPIB_CONNECTED_STATUS) Then            'if GPIB, write the command
            If (CommandTextBox.Text.Length = 0) Then
                Exit Sub
            End If
            Try
                gpib_device.Write(CommandTextBox.Text)
                ' ReadString(20000) reads at most 20000 bytes. Unlike the other links, this write
                ' adds no LF of its own.
                gpib_response = gpib_device.ReadString(20000)       'attempt to read 
                ResponseTextBox.Text = gpib_response
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                disconnect()
            End Try

        ElseIf (overall_status = USB_CONNECTED_STATUS) Then   'send the text and read the stream
            ResponseTextBox.Text = ""                           'clear the textbox before sending a command

            send_usb_line(CommandTextBox.Text)               'send the string over USB; send_usb_line will put a LF at the end
            Try
                end_of_response = False

                ' The loop ends on the first empty read. A new zeroed buffer is made on each pass.
                Do                                                      'read the response until nothing more is received
                    Dim data_array(10000) As Byte
                    Dim response_length As Integer
                    SLAB_CP2110.HidUart_Read(usbdevice, data_array, 10000, response_length)
                    If response_length > 0 Then
                        ResponseTextBox.Text += System.Text.Encoding.ASCII.GetChars(data_array, 0, response_length) + SerialPort1.NewLine
                    Else
                        end_of_response = True
                    End If
                Loop Until end_of_response
            Catch ex As Exception

            End Try

        End If
    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ports() As String                                                         'to hold a list of serial ports

        ports = SerialPort.GetPortNames                                               'get a list of all serial ports connected to the computer

        For Each port In ports                                                        'loop through and add the COM ports to the RS232 port menu
            RS232PortBox.Items.Add(port)
        Next

        RS232RadioButton.Select()                                                     'set the RS232 as the preselected link type
        If (ports.Length > 0) Then
            RS232PortBox.SelectedIndex = 0                                            'select the 1st COM port
        End If
        ' Index 3 is "115200baud", and index 0 of HandshakeBox is "CTS/RTS", which maps to
        ' RequestToSend in ConnectButton_Click.
        RS232BaudBox.SelectedIndex = 3                                                'set the baud rate box to 115200baud
        HandshakeBox.SelectedIndex = 0                                                'set handshaking to CTS/RTS
        ConnectButton.Text = "CONNECT"                                                'always begin the program in disconnected state
        ConnectStatusText.Text = ""
        overall_status = NOT_CONNECTED_STATUS
        SendFileBar.Visible = False                                                   'make sure the progress bar is hidden during start

    End Sub

    Private Sub RS232RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles RS232RadioButton.CheckedChanged
        disconnect()
    End Sub

    Private Sub RS232PortBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RS232PortBox.SelectedIndexChanged

        disconnect()                                                            'disconnect from a connection prior to changing the settings
        ' Setting Checked may raise RS232RadioButton_CheckedChanged, which calls disconnect again.
        ' That second call only resets the UI, since the status is already NOT_CONNECTED.
        RS232RadioButton.Checked = True                                         'check the appropriate radio button
    End Sub

    Private Sub RS232BaudBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RS232BaudBox.SelectedIndexChanged

        disconnect()                                                            'disconnect from a connection prior to changing the settings
        RS232RadioButton.Checked = True                                         'check the appropriate radio button
    End Sub

    Private Sub EnetIPAddrBox_TextChanged(sender As Object, e As EventArgs) Handles EnetIPAddrBox.TextChanged
        disconnect()
        EnetRadioButton.Checked = True

    End Sub

    Private Sub GPIBAddrBox_ValueChanged(sender As Object, e As EventArgs) Handles GPIBAddrBox.ValueChanged
        disconnect()
        GPIBRadioButton.Checked = True
    End Sub

    Private Sub EnetRadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles EnetRadioButton.CheckedChanged
        disconnect()
    End Sub

    Private Sub GPIBRadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles GPIBRadioButton.CheckedChanged
        disconnect()
    End Sub

    Private Sub ConnectButton_Click(sender As Object, e As EventArgs) Handles ConnectButton.Click

        Dim old_cursor As System.Windows.Forms.Cursor
        Dim enet_ipstring As String

        If (overall_status = NOT_CONNECTED_STATUS) Then                     'if we are not connected then try to open a connection
            If (RS232RadioButton.Checked) Then

                ' All port settings must be assigned before Open, because the port is configured
                ' as it opens.
                overall_status = RS232_CONNECTED_STATUS
                Try
                    ' The number is cut from the item text up to "baud". For example, "115200baud":
                    ' InStr finds "baud" at position 7, and Mid(s, 1, 6) gives "115200". New baud
                    ' items must keep this "<digits>baud" form.
                    SerialPort1.BaudRate = Int32.Parse(Mid(RS232BaudBox.SelectedItem, 1, InStr(RS232BaudBox.SelectedItem, "baud") - 1))    'set the baud rate in the serial port
                    SerialPort1.PortName = RS232PortBox.SelectedItem            'set the port name in the serial port
                    If (HandshakeBox.SelectedIndex = 0) Then                    'set up handshaking in the serial port
                        SerialPort1.Handshake = System.IO.Ports.Handshake.RequestToSend
                    ElseIf (HandshakeBox.SelectedIndex = 1) Then
                        SerialPort1.Handshake = System.IO.Ports.Handshake.XOnXOff
                    Else
                        SerialPort1.Handshake = System.IO.Ports.Handshake.None
                    End If
                    SerialPort1.ReadTimeout = 100                               'set the read and write timeouts
                    ' The 100 ms read timeout is also the silence gap that ends the RS232 reply loop
                    ' in send_command.
                    SerialPort1.WriteTimeout = 100                              'open the port and set DTR to high
                    SerialPort1.DtrEnable = True
                    SerialPort1.Open()

                    ConnectButton.Text = "DISCONNECT"                           'set button text and label
                    ConnectStatusText.Text = "Connected"
                    ConnectStatusText.ForeColor = Color.Green
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'pop up dialog with connection error message
                    overall_status = NOT_CONNECTED_STATUS
                    ConnectButton.Text = "CONNECT"
                    ConnectStatusText.Text = "Connection Failed"
                    ConnectStatusText.ForeColor = Color.Red
                End Try

            ElseIf (EnetRadioButton.Checked) Then                           'attempt to establish the ethernet connection

                old_cursor = System.Windows.Forms.Cursor.Current            'save the current cursor
                Try
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor 'set the cursor to the busy cursor
                    ConnectStatusText.Text = "Connecting"
                    ConnectStatusText.ForeColor = Color.Orange

                    enet_ipstring = EnetIPAddrBox.Text.ToUpper                'get the address string
                    ' The text is uppercased first so the case-sensitive IndexOf still finds
                    ' ".LOCAL". A name starting with a letter gets the suffix, e.g. "SCOPE1"
                    ' becomes "SCOPE1.LOCAL", while numeric addresses pass through unchanged. An
                    ' empty box makes Chars(0) throw, which lands in the Catch as "Connection
                    ' Failed".
                    If (enet_ipstring.Chars(0) >= "A"c And enet_ipstring.Chars(0) <= "Z"c) Then 'if the 1st char is a letter then it is a DNS name
                        If (enet_ipstring.IndexOf(".LOCAL") < 0) Then         'if it isn't an extended name, then add it
                            enet_ipstring = enet_ipstring + ".LOCAL"
                        End If
                    End If
                    enet_socket = New System.Net.Sockets.TcpClient
                    enet_socket.Connect(enet_ipstring, 10733)        'attempt to establish connectioh, port number = 10733

                    ConnectButton.Text = "DISCONNECT"                            'if we get here, then no exception was thrown and connection was made
                    ConnectStatusText.Text = "Connected"
                    ConnectStatusText.ForeColor = Color.Green
                    overall_status = ENET_CONNECTED_STATUS
                    ' Polling starts only after Connect has returned without an exception.
                    EnetTimer.Enabled = True                                     'Begin polling enet socket

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'pop up dialog with connection error message
                    If (enet_socket IsNot Nothing) Then enet_socket.Close()    'release the socket of the failed attempt
                    overall_status = NOT_CONNECTED_STATUS
                    ConnectButton.Text = "CONNECT"
                    ConnectStatusText.Text = "Connection Failed"
                    ConnectStatusText.ForeColor = Color.Red
                End Try
                ' The cursor is restored on both the success and the failure path.
                System.Windows.Forms.Cursor.Current = old_cursor            'set the cursor to the old cursor

            ElseIf (GPIBRadioButton.Checked) Then                           'attempt to establish the GPIB connection

                old_cursor = System.Windows.Forms.Cursor.Current            'save the current cursor
                Try
                    ' Board 0 is used, with the primary address from GPIBAddrBox. That box is
                    ' limited to 1-29, so ToByte cannot overflow.
                    gpib_device = New Device(0, Convert.ToByte(GPIBAddrBox.Value)) 'create a new device
                    overall_status = GPIB_CONNECTED_STATUS
                    ConnectButton.Text = "DISCONNECT"                            'if we get here, then no exception was thrown and connection was made
                    ConnectStatusText.Text = "Connected"
                    ConnectStatusText.ForeColor = Color.Green

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) 'pop up dialog with connection error message
                    overall_status = NOT_CONNECTED_STATUS
                    ConnectButton.Text = "CONNECT"
                    ConnectStatusText.Text = "Connection Failed"
                    ConnectStatusText.ForeColor = Color.Red
                End Try
                System.Windows.Forms.Cursor.Current = old_cursor            'set the cursor to the old cursor

            ElseIf (RadioButtonUSB.Checked) Then

                overall_status = USB_CONNECTED_STATUS

                ConnectButton.Text = "DISCONNECT"
                ConnectStatusText.Text = "Connected"
                ConnectStatusText.ForeColor = Color.Green

                ' These two ID values must match the ones used in RadioButtonUSB_CheckedChanged,
                ' so that ComboBoxUSB.SelectedIndex refers to the same device list.
                If (SLAB_CP2110.HidUart_Open(usbdevice, ComboBoxUSB.SelectedIndex, &H10C4, &H8835) <> 0) Then 'a status other than 0 means the device did not open
                    overall_status = NOT_CONNECTED_STATUS
                    ConnectButton.Text = "CONNECT"
                    ConnectStatusText.Text = "Connection Failed"
                    ConnectStatusText.ForeColor = Color.Red
                    Exit Sub
                End If
                SLAB_CP2110.HidUart_SetUartConfig(usbdevice, 115200, 3, 0, 0, 1)
                ' The USB read loop in send_command stops on the first read that returns no bytes,
                ' so these timeouts set how long it waits for a reply.
                SLAB_CP2110.HidUart_SetTimeouts(usbdevice, 100, 1000)

            End If
        Else
            disconnect()
        End If
    End Sub

    Private Sub CommandSendButton_Click(sender As Object, e As EventArgs) Handles CommandSendButton.Click
        send_command()

    End Sub

    Private Sub SaveResponseButton_Click(sender As Object, e As EventArgs) Handles SaveResponseButton.Click
        ' Saving is allowed only while connected. Disconnecting clears the box anyway.
        If (overall_status <> NOT_CONNECTED_STATUS) Then
            OpenFileDialogSave.ShowDialog()
        End If
    End Sub

    Private Sub CommandTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles CommandTextBox.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            send_command()
            ' Suppressing the key press stops the Enter key from reaching the text box.
            e.SuppressKeyPress = True
        End If

    End Sub

    Private Sub OpenFileDialogSend_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialogSend.FileOk
        SendFileNameBox.Text = OpenFileDialogSend.FileName                  'put the file name in the text box when selected
    End Sub

    Private Sub SendFileNameButton_Click(sender As Object, e As EventArgs) Handles SendFileNameButton.Click
        OpenFileDialogSend.ShowDialog()                                     'open the dialog box to select a file

    End Sub

    Private Sub SendFileButton_Click(sender As Object, e As EventArgs) Handles SendFileButton.Click
        Dim tr As System.IO.StreamReader
        Dim readln As String                                    'read a line from the file
        Dim length_counter As Integer                           'length read from file
        Dim bytearray() As Byte                               'byte array containing the string read from the file

        ' Visible doubles as the "file send in progress" flag. send_command checks it too, and the
        ' bar is hidden again on completion and in disconnect.
        If (SendFileBar.Visible) Then
            MessageBox.Show("Already Sending File", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)  'check to see if there is already a file being send not being sent
            Exit Sub
        End If

        If (overall_status = NOT_CONNECTED_STATUS) Then
            MessageBox.Show("Not Connected", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)  'check to make sure the interface is connected
            Exit Sub
        End If

        Try
            tr = My.Computer.FileSystem.OpenTextFileReader(SendFileNameBox.Text)    'open the file
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)  'pop up error dialog when the file can't be opened
            Exit Sub
        End Try
        SendFileBar.Minimum = 0                                                     'set the file bar parameters; 0->filesize
        SendFileBar.Maximum = My.Computer.FileSystem.GetFileInfo(SendFileNameBox.Text).Length
        SendFileBar.Value = 0
        SendFileBar.Visible = True                                                  'make the file bar visible

        ConnectStatusText.Text = "Sending File"                                     'change the connection status label
        Try
            Do                                                                      'loop while end of file not reached
                readln = tr.ReadLine
                length_counter = Len(readln)                                        'an empty file gives Nothing, which is 0 long

                ' The Integer length is tested as a Boolean, so blank lines are skipped and do not
                ' move the bar.
                If (length_counter) Then                                            'if non-zero

                    If (overall_status = RS232_CONNECTED_STATUS) Then               'write the entire string to the connection
                        send_rs232_line(readln)
                    ElseIf (overall_status = ENET_CONNECTED_STATUS) Then            'Ethernet case
                        bytearray = System.Text.Encoding.ASCII.GetBytes(readln + ControlChars.Lf) ' convert the string to a bytearray for the socket
                        enet_socket.Client.Send(bytearray)                          'send the string to the socket

                    ElseIf (overall_status = GPIB_CONNECTED_STATUS) Then            'GPIB case
                        ' Lines sent over GPIB during a file send are written without reading any
                        ' reply.
                        gpib_device.Write(readln)

                    ElseIf (overall_status = USB_CONNECTED_STATUS) Then             'USB case

                        send_usb_line(readln)

                    End If

                    ' One is added for the line end. For example, "VOLT 5" advances the bar by 7,
                    ' so a file with single-byte line ends fills the bar to exactly the file size.
                    ' A last line without a line end would pass the file size, so the bar stops there.
                    SendFileBar.Value = Math.Min(SendFileBar.Value + length_counter + 1, SendFileBar.Maximum) 'increment the file bar according the total characters sent including the line end

                End If
            Loop While tr.EndOfStream = False

            ConnectStatusText.Text = "Connected"                                    'reset the connection status label
            SendFileBar.Visible = False                                             'make the file not visible
            tr.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)  'pop up error dialog in case of an exception
            tr.Close()
            disconnect()                                                            'break the connection

        End Try


    End Sub

    Private Sub OpenFileDialogSave_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialogSave.FileOk
        ' False overwrites the file rather than appending to it.
        My.Computer.FileSystem.WriteAllText(OpenFileDialogSave.FileName, ResponseTextBox.Text, False)

    End Sub

    Private Sub EnetTimer_Tick(sender As Object, e As EventArgs) Handles EnetTimer.Tick
        ' And evaluates both sides. The timer runs only while Ethernet is connected (enabled on
        ' connect, disabled in disconnect), so enet_socket is set whenever this runs.
        If (overall_status = ENET_CONNECTED_STATUS) And enet_socket.Client.Available Then   'if data is waiting on the ethernet socket
            Dim ethernet_data_array(5000) As Byte                                       'set array to read response streaming from interfaces
            Dim response_length As Integer = enet_socket.Client.Receive(ethernet_data_array)
            ' The box is replaced rather than appended to, so it shows only the latest chunk
            ' received (up to 5001 bytes).
            ResponseTextBox.Text = System.Text.Encoding.ASCII.GetChars(ethernet_data_array, 0, response_length)
        End If


    End Sub

    Private Sub RadioButtonUSB_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonUSB.CheckedChanged
        Dim numdevices As Integer 'hold number of devices available on usb
        Dim index As Integer 'use as index on devices
        ComboBoxUSB.Items.Clear()

        SLAB_CP2110.HidUart_GetNumDevices(numdevices, &H10C4, &H8835) 'get the number of USB HID devices

        If (numdevices > 0) Then
            ' The loop counts from 1, but the library's device index starts at 0, hence index - 1.
            For index = 1 To numdevices 'step through each device
                Dim list_data As New System.Text.StringBuilder(300)
                SLAB_CP2110.HidUart_GetString(index - 1, &H10C4, &H8835, list_data, 4) 'Get a string description of the devices.
                ComboBoxUSB.Items.Add(list_data) 'add the string descriptor to the combo list
            Next

            ' The first device is selected so that ConnectButton_Click gets an index of 0 or more.
            ' When no devices are found, SelectedIndex stays -1.
            ComboBoxUSB.SelectedIndex = 0 'default to first device in list
        End If


    End Sub

    Private Sub Button_GPIB_SDC_Click(sender As Object, e As EventArgs) Handles Button_GPIB_SDC.Click
        ' Clear is called only on an open GPIB device, because gpib_device is disposed on
        ' disconnect.
        If (overall_status = GPIB_CONNECTED_STATUS) Then
            gpib_device.Clear()
        End If

    End Sub
End Class
