' Reads an XML options chain from a response stream and sorts each strike element into either a
' call list or a put list of YahooOption objects. Parse does all the work. It walks every option
' element under the root's first options element and tags each strike with that option's
' expiration string. Only after the whole walk does it hand both lists to the shared
' YahooOptionsData, which callers read through YahooOptionData once Parse has returned.
Imports System.IO
Imports ObviLin.Api.Data
Imports System.Xml.Linq
Namespace Api.Responses
    Public Class LoadYahooOptionsDataResponse
        Inherits IxdeliaWebResponse

        Private ReadOnly _symbol As String
        ''' <summary>
        ''' Created with the response, so YahooOptionData is never Nothing; if Parse fails, the
        ''' object keeps whatever state its own constructor gave it.
        ''' </summary>
        Private ReadOnly _yahooOptionData As New YahooOptionsData

        Public Sub New(ByVal manager As Manager, ByRef symbol As String)
            MyBase.New(manager)
            _symbol = symbol
        End Sub

        Public ReadOnly Property YahooOptionData() As YahooOptionsData
            Get
                Return _yahooOptionData
            End Get
        End Property

        Public Overrides Sub Parse(ByRef dataStream As StreamReader)
            Try
                ' A second reader over the base stream pulls the whole body into one string for
                ' XDocument.Parse; disposing it closes the underlying stream, and the Finally
                ' block closes dataStream as well.
                Using sr = New StreamReader(dataStream.BaseStream)
                    Dim xmlStr = sr.ReadToEnd
                    Dim doc = XDocument.Parse(xmlStr)
                    If doc IsNot Nothing Then
                        Dim root = doc.Root
                        Dim expirationDateStr As String

                        Dim allCalls As List(Of YahooOption) = New List(Of YahooOption)     ' Initialize the objects of options holders
                        Dim allPuts As List(Of YahooOption) = New List(Of YahooOption)
                        If root IsNot Nothing Then
                            ' If the root has no options element, Element returns Nothing, the
                            ' call on it throws, and the Catch ends Parse with nothing stored.
                            Dim options = root.Element("options").Elements("option")                    ' Get the datamodel of options

                            For Each op As XElement In options                                  ' op is the datamodel object now
                                ' An option without an expiration attribute keeps the value from
                                ' the previous option, or Nothing for the first one, so its
                                ' strikes inherit that date.
                                If op.Attribute("expiration") IsNot Nothing Then
                                    expirationDateStr = op.Attribute("expiration").Value                 ' Get the expiration date
                                End If
                                For Each el As XElement In op.Elements("strike")        ' Get all strike element
                                    If el.Attribute("type") IsNot Nothing Then
                                        ' Strikes with no type attribute, or with a type other
                                        ' than "call" or "put", are skipped.
                                        If el.Attribute("type").Value = "call" Then
                                            Dim callOption As New YahooOption
                                            callOption.LoadOptionElement(el)
                                            callOption.SetExpirationDate(expirationDateStr)
                                            allCalls.Add(callOption)
                                        ElseIf el.Attribute("type").Value = "put" Then
                                            Dim put As New YahooOption
                                            put.LoadFromElement(el)
                                            put.SetExpirationDate(expirationDateStr)
                                            allPuts.Add(put)
                                        End If
                                    End If
                                Next
                            Next
                            ' The lists are stored only here, so an exception anywhere in the walk
                            ' means neither SetCallOptions nor SetPutOptions is called.
                            _yahooOptionData.SetCallOptions(allCalls)
                            _yahooOptionData.SetPutOptions(allPuts)
                        End If
                    End If
                End Using
            Catch ex As Exception
            Finally
                If dataStream IsNot Nothing Then
                    dataStream.Close()
                End If
            End Try

        End Sub

    End Class
End Namespace
