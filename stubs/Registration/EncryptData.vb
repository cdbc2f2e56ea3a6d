' Stand-in for the maker's licence component (EncryptData.cReg). It holds no keys and checks
' nothing: every copy reads as not registered, a trial with no days left and no options.
Namespace Global.EncryptData

    Public Class cReg

        Public Sub New(ByVal GroupNameProduct As String, ByVal secredIDstring As String, ByVal AppId As String)
        End Sub

        Public Property GroupProduct As Long

        Public Function IsRegistered(ByVal AppId As String) As Boolean
            Return False
        End Function

        Public ReadOnly Property RegisteredName As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property RegisteredEmail As String
            Get
                Return ""
            End Get
        End Property

        Public Function ShowRegistrationInformationGroupProduct() As String
            Return ""
        End Function

        Public ReadOnly Property IsTrial As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property RestDays As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property AllowedOptions As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

End Namespace
