Imports System.Net.Http

''' <summary>A site without its Templates folder: the login page says so and offers no login.</summary>
Public Class TemplateTests

    <Fact>
    Public Sub Login_WithoutTemplatesFolder_SaysThatItIsMissing()
        Using site As New TestSite(withTemplates:=False)
            Dim page As String = TestSite.GetPage(site.NewClient(), "login.aspx")

            Assert.Contains("Das Verzeichnis der Datenbank-Vorlagen (Templates) wurde nicht gefunden.", page)
            Assert.Contains("name=""btnLogin"" value=""Anmelden"" disabled=""disabled""", page)
        End Using
    End Sub

End Class
