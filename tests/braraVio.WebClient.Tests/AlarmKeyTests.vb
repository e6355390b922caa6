''' <summary>
''' The alarm list's own key: it is sought in the alarm index (yyyyMMddHHmm at fixed places), so an
''' hour or minute below ten must be written with its zero, or every later alarm of the day sorts below it.
''' </summary>
Public Class AlarmKeyTests

    <Fact>
    Public Sub AlarmKey_InTheFirstMinutesOfAMorningHour_HasTheIndexesWidth()
        Dim list As New braraVio.Web.Alarmliste()

        Assert.Equal("VOGT".PadRight(30) & "0" & "202612160804" & "00000", list.AlarmKey("vogt", False, #12/16/2026 8:04:00 AM#))
        Assert.Equal("VOGT".PadRight(30) & "1" & "202612160734" & "00030", list.AlarmKey("Vogt", True, #12/16/2026 8:04:00 AM#, 30))
    End Sub

End Class
