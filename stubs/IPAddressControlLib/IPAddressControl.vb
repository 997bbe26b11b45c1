' Stand-in for the outside IPAddressControlLib WinForms control, which no package registry serves.
' It holds only what MainGUIForm uses: a text field that shows and edits a dotted IPv4 address,
' SetAddressBytes, GetAddressBytes, and SpecialKeyEvent raised when Enter or Escape is pressed.

Public Class SpecialKeyEventArgs
    Inherits EventArgs

    Private mKeyCode As Keys

    Public Sub New(ByVal keyCode As Keys)
        mKeyCode = keyCode
    End Sub

    Public ReadOnly Property KeyCode() As Keys
        Get
            Return mKeyCode
        End Get
    End Property
End Class

Public Class IPAddressControl
    Inherits TextBox

    Public Event SpecialKeyEvent(ByVal sender As Object, ByVal e As SpecialKeyEventArgs)

    Public Sub SetAddressBytes(ByVal bytes() As Byte)
        Text = String.Join(".", Array.ConvertAll(bytes, Function(b) b.ToString()))
    End Sub

    ''' <summary>
    ''' Reads the four dotted fields; a field that is missing or not a number from 0 to 255 reads 0.
    ''' </summary>
    Public Function GetAddressBytes() As Byte()
        Dim bytes(3) As Byte
        Dim fields() As String = Text.Split("."c)
        For i As Integer = 0 To Math.Min(fields.Length, 4) - 1
            Byte.TryParse(fields(i).Trim(), bytes(i))
        Next
        Return bytes
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            RaiseEvent SpecialKeyEvent(Me, New SpecialKeyEventArgs(e.KeyCode))
        End If
        MyBase.OnKeyDown(e)
    End Sub
End Class
