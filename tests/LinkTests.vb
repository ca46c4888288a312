Imports System.Reflection

Public Class LinkTests

    <Fact>
    Sub StartShowsRs232AtDefaults()
        Using form = ShownForm()
            Assert.True(form.RS232RadioButton.Checked)
            Assert.Equal("115200baud", form.RS232BaudBox.Text)
            Assert.Equal("CTS/RTS", form.HandshakeBox.Text)
            Assert.Equal("CONNECT", form.ConnectButton.Text)
            Assert.Equal("", form.ConnectStatusText.Text)
            Assert.Equal(0, form.RS232PortBox.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Sub Rs232SendsOnEnterAndShowsReply()
        Using form = ShownForm()
            form.RS232PortBox.SelectedItem = "/dev/ttyUSB0"
            form.ConnectButton.PerformClick()
            form.CommandTextBox.Text = "*IDN?"
            ' Calling the protected OnKeyDown by reflection stands in for pressing Enter, so no
            ' focus or keyboard is needed.
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form.CommandTextBox, {New KeyEventArgs(Keys.Enter)})
            ' The expected reply is the command plus LF, so this test needs a port on /dev/ttyUSB0
            ' that returns what is written to it.
            Assert.Equal("*IDN?" & vbLf, form.ResponseTextBox.Text)
            ' A second click disconnects and turns the caption back to CONNECT.
            form.ConnectButton.PerformClick()
            Assert.Equal("CONNECT", form.ConnectButton.Text)
        End Using
    End Sub

    <Fact>
    Sub Rs232FailedOpenSaysConnectionFailed()
        Using form = ShownForm()
            ' With no port selected the open cannot succeed, so an Error box and "Connection
            ' Failed" are expected.
            form.RS232PortBox.SelectedIndex = -1
            Assert.Equal("Error", MessageShownBy(AddressOf form.ConnectButton.PerformClick))
            Assert.Equal("Connection Failed", form.ConnectStatusText.Text)
            Assert.Equal("CONNECT", form.ConnectButton.Text)
        End Using
    End Sub

    <Fact>
    Sub Rs232OpensAtChosenBaud()
        Using form = ShownForm()
            form.RS232PortBox.SelectedItem = "/dev/ttyUSB0"
            form.RS232BaudBox.SelectedItem = "9600baud"
            form.ConnectButton.PerformClick()
            ' On a Unix-like system, stty -F prints the port's current settings, which show
            ' whether the "9600baud" choice reached the port.
            Dim stty = Process.Start(New ProcessStartInfo("stty", "-F /dev/ttyUSB0") With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Assert.Contains("speed 9600 baud", stty.StandardOutput.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Sub EthernetSendsWithLfAndShowsReply()
        Using form = ShownForm(), instrument = ConnectEthernet(form)
            Send(form, "*IDN?")
            ' 6 bytes is the 5 characters of "*IDN?" plus the LF.
            Assert.Equal("*IDN?" & vbLf, Received(instrument, 6))
            instrument.GetStream.Write(Text.Encoding.ASCII.GetBytes("CYDE,1" & vbLf), 0, 7)
            ' The reply arrives later, so WaitFor pumps messages, letting the form's timers run,
            ' until the text box changes or 5 s pass.
            WaitFor(Function() form.ResponseTextBox.Text <> "")
            Assert.Equal("CYDE,1" & vbLf, form.ResponseTextBox.Text)
        End Using
    End Sub

    <Fact>
    Sub EthernetSendsNothingForEmptyCommand()
        Using form = ShownForm(), instrument = ConnectEthernet(form)
            Send(form, "")
            Send(form, "X")
            ' If the empty command had sent a bare LF, these 2 bytes would read LF then "X" and
            ' the test would fail.
            Assert.Equal("X" & vbLf, Received(instrument, 2))
        End Using
    End Sub

    <Fact>
    Sub GpibShowsWhatDeviceAnswers()
        Using form = ShownForm()
            Connect(form, form.GPIBRadioButton)
            Send(form, "*IDN?")
            ' Device.ReadString returns exactly what Write was given, so the form's GPIB write
            ' carries no LF.
            Assert.Equal("*IDN?", form.ResponseTextBox.Text)
            Send(form, "MEAS:VOLT?")
            ' Only the second command shows, so the earlier echo was read out of the device or
            ' replaced in the box.
            Assert.Equal("MEAS:VOLT?", form.ResponseTextBox.Text)
        End Using
    End Sub

    <Fact>
    Sub GpibSdcClearsDevice()
        Using form = ShownForm()
            Connect(form, form.GPIBRadioButton)
            SendFile(form, "VOLT 5" & vbLf)
            form.Button_GPIB_SDC.PerformClick()
            Send(form, "*IDN?")
            ' Device.Clear empties what the file's lines left in the device; if they stayed,
            ' ReadString would return them ahead of "*IDN?".
            Assert.Equal("*IDN?", form.ResponseTextBox.Text)
        End Using
    End Sub

    <Fact>
    Sub UsbListsDeviceAndShowsReply()
        Using form = ShownForm()
            Connect(form, form.RadioButtonUSB)
            ' HidUart_GetNumDevices reports 1 only for VID &H10C4 and PID &H8835, so one entry is
            ' listed.
            Assert.Equal(1, form.ComboBoxUSB.Items.Count)
            Assert.Equal(0, form.ComboBoxUSB.SelectedIndex)
            Send(form, "MEAS:VOLT?")
            ' The UART queue hands back the written bytes, and the expected reply ends in two LFs.
            Assert.Equal("MEAS:VOLT?" & vbLf & vbLf, form.ResponseTextBox.Text)
        End Using
    End Sub

    <Fact>
    Sub UsbSendsNothingForEmptyCommand()
        Using form = ShownForm()
            Connect(form, form.RadioButtonUSB)
            Send(form, "")
            ' An empty command writes nothing, so HidUart_Read finds no bytes and the box stays
            ' empty.
            Assert.Equal("", form.ResponseTextBox.Text)
        End Using
    End Sub
End Class
