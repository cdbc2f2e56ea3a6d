''' <summary>
''' Gathers the fields of a form post in order: Add(name, value) adds one, GetBytes() gives the body,
''' "name=value&amp;name=value" with names and values url-encoded, as ASCII bytes.
''' </summary>
Public Class TextAccumulator
    Private ReadOnly _body As New Text.StringBuilder

    Public Sub Add(ByVal name As String, ByVal value As String)
        If _body.Length > 0 Then _body.Append("&")
        _body.Append(Uri.EscapeDataString(If(name, String.Empty))).Append("=").Append(Uri.EscapeDataString(If(value, String.Empty)))
    End Sub

    Public Function GetBytes() As Byte()
        Return Text.Encoding.ASCII.GetBytes(_body.ToString())
    End Function
End Class
