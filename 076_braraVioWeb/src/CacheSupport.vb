' Loads font settings from an XML configuration file for ASP.NET pages and keeps them in
' application state, so the file is read again only after it changes. GetUserFonts parses a list
' of named fonts directly with XmlDocument, while GetDefaultFonts fills three fixed font slots
' through ConfigSupport.GetConfigValue. Both store the result in page.Application and add a Cache
' entry that depends on the same file and holds the application state. When that file changes,
' RemoveCallback removes the matching application key, so the next call builds the fonts again.
Imports System.Xml
Imports System.Web
Imports System.Web.UI
Imports System.Web.Caching
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports braraVio.Web
Imports log4net

Namespace braraVio.Web
Public Class CacheSupport

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(CacheSupport))

    Public Shared Function GetUserFonts(ByVal page As Page, ByVal configFile As String) As SortedList(Of String, BaseFont)

        If _logger.IsDebugEnabled Then _logger.Debug("Loading User-Fonts")

        Dim fontCache As String = "userFonts"

        ' A missing key yields Nothing, which triggers loading; once stored, later requests get
        ' the same list instance without reading the file.
        Dim fonts As SortedList(Of String, BaseFont) = CType(page.Application.Item(fontCache), SortedList(Of String, BaseFont))

        If fonts Is Nothing Then
            fonts = New SortedList(Of String, BaseFont)
            Try
                Dim xd As New XmlDocument()
                ' With no resolver, the loader fetches no external entities or DTDs referenced by
                ' the file.
                xd.XmlResolver = Nothing
                xd.Load(configFile)
                With fonts
                    ' Fonts are taken by position from the third child of the root element,
                    ' whatever its name; each child of that node is one font, and its element name
                    ' becomes the list key.
                    For Each node As XmlNode In xd.DocumentElement.ChildNodes.Item(2).ChildNodes
                        Dim font As New BaseFont()
                        Dim fontName = node.Name
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Found user font => {0}", fontName)
                        For Each child As XmlNode In node.ChildNodes
                            Dim key = child.Name
                            Dim value = child.InnerText
                            Select Case key
                                Case "Family"
                                    font.Family = value
                                Case "Size"
                                    ' Size is stored as given, without the "pt" suffix that
                                    ' GetDefaultFonts appends.
                                    font.Size = value
                                Case "Color"
                                    ' Color is a Win32 integer in BGR order turned into an HTML
                                    ' colour string; for example, 255 gives red, "#FF0000".
                                    font.Color = ColorTranslator.ToHtml(ColorTranslator.FromWin32(CType(value, Integer)))
                                Case "Bold"
                                    font.Bold = CType(value, Boolean)
                                Case "Italic"
                                    font.Italic = CType(value, Boolean)
                                Case "Underline"
                                    font.Underline = CType(value, Boolean)
                            End Select
                        Next
                        ' SortedList.Add throws on a duplicate font name, so the catch below ends
                        ' loading and keeps only the fonts added so far.
                        .Add(fontName, font)
                    Next
                End With
            Catch ex As Exception
                ' Failures are only logged; the possibly partial or empty list is still cached and
                ' returned, so a bad file is not read again until it changes.
                If _logger.IsErrorEnabled Then _logger.Error("Exception while loading user fonts", ex)
            End Try

            ' The cache entry uses the application key as its name and the application state as
            ' its value, so RemoveCallback can remove the matching entry. It never expires by time
            ' and is not dropped under memory pressure, so a change to the file is what triggers a
            ' reload.
            page.Cache.Add(fontCache, page.Application, New CacheDependency(configFile), DateTime.MaxValue, TimeSpan.Zero, CacheItemPriority.NotRemovable, AddressOf RemoveCallback)
            page.Application.Add(fontCache, fonts)
        End If

        Return fonts

    End Function
    Public Shared Function GetDefaultFonts(ByVal page As Page, ByVal configFile As String) As DefaultFonts

        If _logger.IsDebugEnabled Then _logger.Debug("Loading Default-Fonts")

        Dim defaultFontCache As String = "defaultFonts"

        Dim fonts As DefaultFonts = CType(page.Application.Item(defaultFontCache), DefaultFonts)

        If fonts Is Nothing Then
            fonts = New DefaultFonts()
            Try
                With fonts
                    ' StaticFont
                    .StaticFont.Family = ConfigSupport.GetConfigValue(configFile, "DefaultFonts/StaticFont", "Family")
                    ' Sizes get a point unit; for example, "10" becomes "10pt".
                    .StaticFont.Size = ConfigSupport.GetConfigValue(configFile, "DefaultFonts/StaticFont", "Size") & "pt"
                    ' Each GetConfigValue call parses the file again, so this block reads it
                    ' eighteen times.
                    .StaticFont.Color = ColorTranslator.ToHtml(ColorTranslator.FromWin32(CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/StaticFont", "Color"), Integer)))
                    .StaticFont.Bold = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/StaticFont", "Bold"), Boolean)
                    .StaticFont.Underline = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/StaticFont", "Underline"), Boolean)
                    .StaticFont.Italic = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/StaticFont", "Italic"), Boolean)

                    ' ListFont
                    .ListFont.Family = ConfigSupport.GetConfigValue(configFile, "DefaultFonts/ListFont", "Family")
                    .ListFont.Size = ConfigSupport.GetConfigValue(configFile, "DefaultFonts/ListFont", "Size") & "pt"
                    .ListFont.Color = ColorTranslator.ToHtml(ColorTranslator.FromWin32(CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/ListFont", "Color"), Integer)))
                    .ListFont.Bold = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/ListFont", "Bold"), Boolean)
                    .ListFont.Underline = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/ListFont", "Underline"), Boolean)
                    .ListFont.Italic = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/ListFont", "Italic"), Boolean)

                    ' EditableFont
                    .InputFont.Family = ConfigSupport.GetConfigValue(configFile, "DefaultFonts/EditableFont", "Family")
                    .InputFont.Size = ConfigSupport.GetConfigValue(configFile, "DefaultFonts/EditableFont", "Size") & "pt"
                    .InputFont.Color = ColorTranslator.ToHtml(ColorTranslator.FromWin32(CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/EditableFont", "Color"), Integer)))
                    .InputFont.Bold = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/EditableFont", "Bold"), Boolean)
                    .InputFont.Underline = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/EditableFont", "Underline"), Boolean)
                    .InputFont.Italic = CType(ConfigSupport.GetConfigValue(configFile, "DefaultFonts/EditableFont", "Italic"), Boolean)
                End With
            Catch ex As Exception
                ' An exception skips the remaining assignments; the partly filled object is still
                ' cached and returned.
                If _logger.IsErrorEnabled Then _logger.Error("Exception while loading default fonts", ex)
            End Try

            ' This uses the same dependency and callback as the user fonts but a separate key, so
            ' each set is dropped on its own when the file changes.
            page.Cache.Add(defaultFontCache, page.Application, New CacheDependency(configFile), DateTime.MaxValue, TimeSpan.Zero, CacheItemPriority.NotRemovable, AddressOf RemoveCallback)
            page.Application.Add(defaultFontCache, fonts)
        End If

        Return fonts

    End Function

    Private Shared Sub RemoveCallback(ByVal tag As String, ByVal obj As Object, ByVal reason As CacheItemRemovedReason)

        Dim state As HttpApplicationState = CType(obj, HttpApplicationState)

        ' Only a change to the watched file clears the application entry; other removal reasons
        ' leave the loaded fonts in place.
        If CacheItemRemovedReason.DependencyChanged = reason Then state.Remove(tag)

    End Sub

End Class
End Namespace
