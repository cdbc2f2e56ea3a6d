' Extends CBOEOption with a price change and fills it from an XML option element. Both Friend load
' methods funnel into SetOptions, which copies the symbol attribute and the child values into the
' inherited fields. SetExpirationDate sets the expiry separately from a date string.
Imports System.Xml.Linq

Namespace Api.Data

    Public Class YahooOption
        Inherits CBOEOption

        Public ReadOnly Property Change As Decimal
            Get
                Return changeValue
            End Get
        End Property

        Private changeValue As Decimal

        Public Sub New()
        End Sub

        Friend Sub LoadFromElement(ByRef s As XElement)
            SetOptions(s)
        End Sub

        Friend Sub LoadOptionElement(ByRef s As XElement)
            SetOptions(s)
        End Sub

        Private Sub SetOptions(ByRef s As XElement)
            ' Nothing is ignored. An element without a symbol attribute leaves the option
            ' unchanged, and one with no child elements sets only Name.
            If s Is Nothing Then
                Return
            End If
            If s.Attribute("symbol") IsNot Nothing Then
                Name = s.Attribute("symbol").Value
                If s.HasElements Then
                    ' Once any children exist, every one read here must be present: a missing one
                    ' makes Element return Nothing, and .Value then throws NullReferenceException.
                    Strike = Utils.ToNumber(s.Element("strike").Value)
                    LastSalePrice = Utils.ToNumber(s.Element("lastPrice").Value)
                    changeValue = Utils.ToNumber(s.Element("change").Value)
                    Bid = Utils.ToNumber(s.Element("bid").Value)
                    Ask = Utils.ToNumber(s.Element("ask").Value)
                    Volume = Utils.ToNumber(s.Element("volume").Value)
                    OpenInterest = Utils.ToNumber(s.Element("openInterest").Value)
                End If
            End If
        End Sub

        Friend Sub SetExpirationDate(ByRef s As String)
            ExpirationDate = Utils.FromYahooYQLFormatDateToDate(s)
        End Sub

    End Class

End Namespace
