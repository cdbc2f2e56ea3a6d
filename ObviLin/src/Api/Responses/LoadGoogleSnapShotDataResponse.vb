Imports ObviLin.Api.Data
Imports System.IO

Namespace Api.Responses
''' <summary>
''' Parses an XML snapshot reply for one symbol into a SnapShotStock, wrapped in GoogleSnapShotData.
''' </summary>
Public Class LoadGoogleSnapShotDataResponse
    Inherits IxdeliaWebResponse

#Region "Members"

    Private _symbol As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Stays Nothing until a reply has been parsed without error.
    ''' </summary>
    Private _snapShotData As GoogleSnapShotData

    Public ReadOnly Property GoogleSnapShotData() As GoogleSnapShotData
        Get
            Return _snapShotData
        End Get
    End Property

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        _symbol = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaWebResponse"

    Public Overrides Sub Parse(ByRef dataStream As System.IO.StreamReader)
        Try
            ' Reads the whole reply at once, because XDocument.Parse needs the complete text.
            Dim source As String = dataStream.ReadToEnd()

            ' XDocument.Parse throws on malformed XML rather than returning Nothing. A bad reply
            ' therefore lands in the empty catch and GoogleSnapShotData stays Nothing.
            Dim document As XDocument = XDocument.Parse(source)

            If document IsNot Nothing Then
                ' SnapShotStock reads its values from the parsed document. If it throws,
                ' _snapShotData keeps its earlier value.
                Dim stock As New SnapShotStock(document)

                _snapShotData = New GoogleSnapShotData(stock)
            End If
        Catch ex As Exception
        Finally
            ' Closes the reader on success and on failure alike.
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region
End Class
End Namespace
