Imports System.ComponentModel
Imports System.Reflection

Public Class FileTests

    <Fact>
    Sub SendFileWritesNonBlankLines()
        Using form = ShownForm(), instrument = ConnectEthernet(form)
            ' The file holds a blank line between its two commands, and the expected bytes show it
            ' is skipped: 7 for "VOLT 5" plus LF and 7 for "CURR 1" plus LF.
            SendFile(form, "VOLT 5" & vbLf & vbLf & "CURR 1" & vbLf)
            ' This second file has no trailing LF, yet an LF is still expected after "OUTP ON",
            ' bringing the total to 22 bytes; a Nothing caption means no message box appeared.
            Assert.Null(MessageShownBy(Sub() SendFile(form, "OUTP ON")))
            Assert.Equal("VOLT 5" & vbLf & "CURR 1" & vbLf & "OUTP ON" & vbLf, Received(instrument, 22))
            Assert.False(form.SendFileBar.Visible)
            Assert.Equal("Connected", form.ConnectStatusText.Text)
        End Using
    End Sub

    <Fact>
    Sub SendFileNeedsConnectionAndFile()
        Using form = ShownForm()
            ' With no connection, the send fails with an Error box and the status line stays
            ' empty.
            Assert.Equal("Error", MessageShownBy(Sub() SendFile(form, "VOLT 5" & vbLf)))
            Assert.Equal("", form.ConnectStatusText.Text)
        End Using
        Using form = ShownForm(), instrument = ConnectEthernet(form)
            ' SendFile is not used here, so SendFileNameBox is never filled before the click.
            Assert.Equal("Error", MessageShownBy(AddressOf form.SendFileButton.PerformClick))
            Assert.Equal("Connected", form.ConnectStatusText.Text)
        End Using
    End Sub

    <Fact>
    Sub SaveResponseReplacesFile()
        Dim path = IO.Path.GetTempFileName()
        ' The older, longer text makes any leftover tail show up if the save appends or only
        ' partly overwrites the file.
        IO.File.WriteAllText(path, "an older and longer response")
        Using form = ShownForm()
            form.ResponseTextBox.Text = "CYDE,1"
            form.OpenFileDialogSave.FileName = path
            ' Calling the protected OnFileOk by reflection raises FileOk without showing the
            ' dialog.
            GetType(FileDialog).GetMethod("OnFileOk", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form.OpenFileDialogSave, {New CancelEventArgs})
        End Using
        Assert.Equal("CYDE,1", IO.File.ReadAllText(path))
        IO.File.Delete(path)
    End Sub

    <Fact>
    Sub SettingChangeDropsConnection()
        Using form = ShownForm(), instrument = ConnectEthernet(form)
            form.ResponseTextBox.Text = "CYDE,1"
            form.EnetIPAddrBox.Text = "127.0.0.2"
            ' A 0-byte read at the instrument's end means the program closed its socket after the
            ' address changed.
            Assert.Equal(0, instrument.GetStream.Read(New Byte(0) {}, 0, 1))
            Assert.Equal("", form.ResponseTextBox.Text)
            Assert.Equal("CONNECT", form.ConnectButton.Text)
        End Using
    End Sub
End Class
