Imports System.IO
Imports System.Net.Http

''' <summary>076's "next activity" dialog, its lists filled from the activity table's lookup lists and the users: each activity that its OK inserts gets the next number of the table's counter field.</summary>
Public Class CounterTests

    <Fact>
    Public Sub NextActivity_IsNumberedByTheCounter()
        Using site As New TestSite(withTemplates:=False)
            Dim file As String = Path.Combine(site.Root, "App_Data", "crm.odb")
            Dim client As HttpClient = site.LoggedInClient()
            Const url As String = "Library/Plugin/CreateNextActivity.aspx?table=Aktivitaeten&recordoid=%7B2c3d4e5f-6071-4829-93a4-b5c6d7e8f901%7D"
            For Each subject As String In {"Angebot senden", "Angebot nachfassen"}
                TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {
                    {"create1$txtSubject", subject}, {"create1$dtDate", "16.12.2024 10:00"}, {"create1$dtRuntime", "01:00"}, {"create1$cboResponsible", "MUELLER"}, {"create1$btnOk", "OK"}})
            Next

            Dim records As IEnumerable(Of XElement) = XDocument.Load(file)...<table>.Single(Function(t) t.@name = "Aktivitaeten").<record>
            Assert.Equal({"1 MUELLER", "2 ADMIN", "3 MUELLER", "4 MUELLER"}, records.Select(Function(r) r.<value>.Single(Function(v) v.@field = "Id").Value & " " & r.<value>.Single(Function(v) v.@field = "Verantwortlich").Value).ToArray())
        End Using
    End Sub

End Class
