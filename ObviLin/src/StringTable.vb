''' <summary>
''' The product's hidden strings. They are not decoded here: each number gives a placeholder built
''' from it ("Sm197171710" for -197171710), and the stand-in server speaks the same placeholders.
''' </summary>
Public Class StringTable
    Public Shared Function an(ByVal id As Integer) As String
        Return "S" & id.ToString(Globalization.CultureInfo.InvariantCulture).Replace("-", "m")
    End Function
End Class
