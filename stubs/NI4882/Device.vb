' Stand-in for the NI-488.2 driver, the GPIB board and the instrument behind it, none of which
' this machine has. It holds only the Device members that Form1 calls. The instrument is a
' loopback: ReadString gives back what Write sent and has not been read yet.

''' <summary>
''' A device at a primary address on a GPIB board, answering with what it was sent.
''' </summary>
Public Class Device
    Implements IDisposable

    Dim held As New System.Text.StringBuilder        'what was written and not yet read back

    Public Sub New(ByVal boardNumber As Integer, ByVal primaryAddress As Byte)
    End Sub

    Public Sub Write(ByVal data As String)
        held.Append(data)
    End Sub

    ''' <summary>Returns what the device holds, at most count characters.</summary>
    Public Function ReadString(ByVal count As Integer) As String
        Dim length As Integer = Math.Min(count, held.Length)
        ReadString = held.ToString(0, length)
        held.Remove(0, length)
    End Function

    ''' <summary>Selected device clear: the device drops what it holds.</summary>
    Public Sub Clear()
        held.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        held.Clear()
    End Sub
End Class
