' Reads single text values from the braraVioWebClient XML configuration by building an XPath from
' a section path and a value name.
Imports System.Xml
Imports System.Xml.XPath
Imports braraVio.Web
Namespace braraVio.Web
Public Class ConfigSupport
    ''' <summary>
    ''' Returns the text of the first node at /braraVioWebClient/path/value. The file is parsed
    ''' again on every call.
    ''' </summary>
    Public Shared Function GetConfigValue(ByVal configFile As String, ByVal path As String, ByVal value As String) As String
        Dim isNode As Boolean
        Dim navigator As XPathNavigator
        Dim nodeIterator As XPathNodeIterator
        Dim document As XPathDocument
        ' DTDs are parsed, but with no resolver no external entity or DTD file is fetched.
        Dim settings As New XmlReaderSettings() With {.DtdProcessing = DtdProcessing.Parse, .XmlResolver = Nothing}
        Using reader As XmlReader = XmlReader.Create(configFile, settings)
            document = New XPathDocument(reader)
        End Using
        navigator = document.CreateNavigator()
        ' For example, path "DefaultFonts/StaticFont" and value "Size" select
        ' /braraVioWebClient/DefaultFonts/StaticFont/Size.
        nodeIterator = navigator.Select("/braraVioWebClient/" & path & "/" & value)
        isNode = nodeIterator.MoveNext()
        ' No match returns Nothing; for an element, Value is all of its descendant text joined.
        If isNode Then GetConfigValue = nodeIterator.Current.Value Else GetConfigValue = Nothing
        nodeIterator = Nothing
        navigator = Nothing
        document = Nothing
    End Function
End Class
End Namespace
