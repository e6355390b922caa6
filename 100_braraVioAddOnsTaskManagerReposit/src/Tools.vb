Imports braraVio.Interop.DbServer

Public Module Tools

    ''' <summary>
    ''' Returns the first session whose Transacting is true, or Nothing when no session is
    ''' transacting.
    ''' </summary>
    Public Function TransactingDbSession(database As Database) As Session
        For Each dbSession As Session In database.Sessions
            If dbSession.Transacting Then Return dbSession
        Next
        Return Nothing
    End Function

End Module
