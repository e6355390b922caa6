Imports System.IO
Imports System.Net.Http

''' <summary>076's "next activity" dialog, its lists filled from the activity table's lookup lists and the users: each activity that its OK inserts gets the next number of the table's counter field and goes into the table the dialog was opened on.</summary>
Public Class CounterTests

    <Fact>
    Public Sub NextActivity_IsNumberedByTheCounter()
        ' Each test builds a TestSite of its own and disposes of it, so the counter starts from
        ' the template's records and not from whatever other tests inserted.
        Using site As New TestSite(withTemplates:=False)
            Dim file As String = Path.Combine(site.Root, "App_Data", "crm.odb")
            Dim client As HttpClient = site.LoggedInClient()
            ' The dialog is opened on the Aktivitaeten table and on a record of it. The braces of
            ' the oid are URL-encoded as %7B and %7D.
            Const url As String = "Library/Plugin/CreateNextActivity.aspx?table=Aktivitaeten&recordoid=%7B2c3d4e5f-6071-4829-93a4-b5c6d7e8f901%7D"
            ' Each subject gets a freshly fetched dialog page, so each OK posts the state of a new
            ' dialog and inserts one activity.
            For Each subject As String In {"Angebot senden", "Angebot nachfassen"}
                TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {
                    {"create1$txtSubject", subject}, {"create1$dtDate", "16.12.2024 10:00"}, {"create1$dtRuntime", "01:00"}, {"create1$cboResponsible", "MUELLER"}, {"create1$btnOk", "OK"}})
            Next

            ' Records are read in file order. Ids 1 and 2 belong to the records already there, and
            ' ids 3 and 4 to the two inserted activities, both made responsible to MUELLER.
            Dim records As IEnumerable(Of XElement) = XDocument.Load(file)...<table>.Single(Function(t) t.@name = "Aktivitaeten").<record>
            Assert.Equal({"1 MUELLER", "2 ADMIN", "3 MUELLER", "4 MUELLER"}, records.Select(Function(r) r.<value>.Single(Function(v) v.@field = "Id").Value & " " & r.<value>.Single(Function(v) v.@field = "Verantwortlich").Value).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub NextActivity_OfAppointments_IsInsertedIntoTheAppointments()
        Using site As New TestSite(withTemplates:=False)
            Dim file As String = Path.Combine(site.Root, "App_Data", "crm.odb")
            Dim database As XDocument = XDocument.Load(file)
            Dim appointments As XElement = database...<table>.Single(Function(t) t.@name = "calA_Termine")
            ' The appointment table gets lookup fields of its own, so the dialog fills its lists
            ' from calA_Termine and not from Aktivitaeten.
            appointments.<field>.Single(Function(f) f.@name = "Typ").@lookupValues = "Typ"
            appointments.<field>.Last().AddAfterSelf(<field name="Prioritaet" type="BSTR" lookupValues="Prioritaet"/>)
            database.Save(file)
            Dim client As HttpClient = site.LoggedInClient()
            ' The dialog is opened on an appointment record, which makes calA_Termine the target
            ' of the insert.
            Const url As String = "Library/Plugin/CreateNextActivity.aspx?table=calA_Termine&recordoid=%7B1b2c3d4e-5f60-4718-8293-a4b5c6d7e8f9%7D"

            TestSite.PostBack(client, url, TestSite.GetPage(client, url), New Dictionary(Of String, String) From {
                {"create1$txtSubject", "Folgetermin Schmidt"}, {"create1$dtDate", "16.12.2024 10:00"}, {"create1$dtRuntime", "01:00"}, {"create1$cboResponsible", "MUELLER"}, {"create1$btnOk", "OK"}})

            ' Reloads the file on each call and lists the Betreff of every record in the named
            ' table.
            Dim subjects = Function(table As String) XDocument.Load(file)...<table>.Single(Function(t) t.@name = table).<record>.Select(Function(r) r.<value>.Single(Function(v) v.@field = "Betreff").Value)
            Assert.Contains("Folgetermin Schmidt", subjects("calA_Termine"))
            ' The activity must not also be inserted into Aktivitaeten.
            Assert.DoesNotContain("Folgetermin Schmidt", subjects("Aktivitaeten"))
        End Using
    End Sub

End Class
