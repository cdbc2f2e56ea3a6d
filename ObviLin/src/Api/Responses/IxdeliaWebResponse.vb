' Base type for response parsers. It holds the Manager given at construction and offers five Parse
' overloads for stream readers, raw streams, async results and XML readers. Every overload has an
' empty body here, so a subclass handles only the forms it overrides, and a call to any other form
' does nothing.
Imports System.Runtime.Remoting.Messaging
Imports System.IO
Imports System.Xml

Namespace Api.Responses
''' <summary>
''' Base class for all api web responses.
''' </summary>
Public MustInherit Class IxdeliaWebResponse

#Region "Constructors and Destructors"

    ''' <summary>
    ''' The reference is copied once into a read-only field, and Manager returns that same instance
    ''' for the object's lifetime.
    ''' </summary>
    Protected Sub New(ByRef manager As Manager)
        _manager = manager
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Manager() As Manager
        Get
            Return _manager
        End Get
    End Property

#End Region

#Region "Methods"

    Public Overridable Sub Parse(ByRef dataStream As StreamReader)

    End Sub

    Public Overridable Sub Parse(ByRef data As Stream)

    End Sub

    Public Overridable Sub Parse(ByRef result As AsyncResult, ByRef dataStream As StreamReader)

    End Sub

    Public Overridable Sub Parse(ByRef result As AsyncResult, ByRef dataStream As Stream)

    End Sub

    Public Overridable Sub Parse(ByRef reader As XmlTextReader)

    End Sub

#End Region

#Region "Members"

    Private ReadOnly _manager As Manager

#End Region
End Class
End Namespace
