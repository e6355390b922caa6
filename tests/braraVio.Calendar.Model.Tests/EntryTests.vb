Imports braraVio.Calendar.Model
Imports Xunit

Public Class EntryTests

    <Fact>
    Public Sub NewEntry_KeepsRecordOid_AndRefusesAnEmptyOne()
        ' The constructor keeps the record oid as given, while an empty one throws
        ' NullReferenceException.
        Assert.Equal("OID-4711", New Entry("OID-4711").RecordOid)
        Assert.Throws(Of NullReferenceException)(Function() New Entry(""))
    End Sub

End Class
