Imports System.IO
Imports System.Net.Http

''' <summary>076's "next activity" dialog: each activity that its OK inserts gets the next number of the table's counter field.</summary>
Public Class CounterTests

    <Fact>
    Public Sub NextActivity_IsNumberedByTheCounter()
        Using site As New TestSite(withTemplates:=False)
            Dim client As HttpClient = site.LoggedInClient()
            Const url As String = "Library/Plugin/CreateNextActivity.aspx?table=Aktivitaeten&recordoid=%7B2c3d4e5f-6071-4829-93a4-b5c6d7e8f901%7D"
            For Each subject As String In {"Angebot senden", "Angebot nachfassen"}
                TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {
                    {"create1$txtSubject", subject}, {"create1$dtDate", "16.12.2024 10:00"}, {"create1$dtRuntime", "01:00"}, {"create1$btnOk", "OK"}})
            Next

            Dim records As IEnumerable(Of XElement) = XDocument.Load(Path.Combine(site.Root, "App_Data", "crm.odb")).Descendants("table").Single(Function(t) CStr(t.Attribute("name")) = "Aktivitaeten").Elements("record")
            Assert.Equal({"1", "2", "3", "4"}, records.Select(Function(r) r.Elements("value").Single(Function(v) CStr(v.Attribute("field")) = "Id").Value).ToArray())
        End Using
    End Sub

End Class
