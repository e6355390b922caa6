Imports System.IO

''' <summary>
''' The attributes dialog (Library/Plugin/Merkmale.aspx) on address attributes added to the served
''' copy's database: an attribute list and the values of the selected attribute.
''' </summary>
<Collection("site")>
Public Class MerkmaleTests

    Private ReadOnly _site As TestSite

    Public Sub New(site As TestSite)
        _site = site
    End Sub

    <Fact>
    Public Sub Merkmale_ListsTheValuesByTheirTextWithTheFirstSelected()
        Dim file As String = Path.Combine(_site.Root, "App_Data", "crm.odb")
        Dim database As XDocument = XDocument.Load(file)
        database.Root.Element("tables").Add(
            <table name="Adressmerkmale"/>,
            <table name="MerkmalgruppeAdressen"><field name="Gruppe" type="BSTR"/></table>,
            <table name="MerkmallisteAdressen"><field name="Merkmal" type="BSTR"/><index name="Merkmal" field="Merkmal"/>
                <record oid="l1"><value field="Merkmal">Bonität</value></record></table>,
            <table name="WerteMerkmalAdressen"><field name="ID" type="BSTR"/><field name="Wert" type="BSTR"/>
                <record oid="w1"><value field="ID">B1</value><value field="Wert">gut</value></record>
                <record oid="w2"><value field="ID">B2</value><value field="Wert">mittel</value></record></table>)
        database.Save(file)

        Dim page As String = TestSite.GetPage(_site.LoggedInClient(), "Library/Plugin/Merkmale.aspx?table=Adressmerkmale")

        Assert.Matches("<select name=""merkmal1\$lstValue""[^>]*>\s*<option value=""B1"" selected=""selected"">\s*gut\s*</option><option value=""B2"">\s*mittel\s*</option>", page)
    End Sub

End Class
