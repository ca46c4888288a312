Imports System.ComponentModel
Imports System.Reflection

Public Class FileTests

    <Fact>
    Sub SendFileWritesNonBlankLines()
        Using form = ShownForm(), instrument = ConnectEthernet(form)
            SendFile(form, "VOLT 5" & vbLf & vbLf & "CURR 1" & vbLf)
            Assert.Equal("VOLT 5" & vbLf & "CURR 1" & vbLf, Received(instrument, 14))
            Assert.False(form.SendFileBar.Visible)
        End Using
    End Sub

    <Fact>
    Sub SaveResponseReplacesFile()
        Dim path = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "an older and longer response")
        Using form = ShownForm()
            form.ResponseTextBox.Text = "CYDE,1"
            form.OpenFileDialogSave.FileName = path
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
            Assert.Equal(0, instrument.GetStream.Read(New Byte(0) {}, 0, 1))
            Assert.Equal("", form.ResponseTextBox.Text)
            Assert.Equal("CONNECT", form.ConnectButton.Text)
        End Using
    End Sub
End Class
