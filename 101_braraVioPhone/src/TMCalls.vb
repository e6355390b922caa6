' Keyed collection of TMCall objects, indexed by each call's TAPI key, through which TMCall
' resolves sibling calls on the same line.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.ProgId("TMCalls_NET.TMCalls")> _
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class TMCalls
    Implements System.Collections.IEnumerable

    Private Const mcModuleName As String = "TMCalls"

    Private mCalls As Collection

    Friend Sub Add(ByRef TMCall As TMCall)
        ' Adding a second call with the same key makes Collection raise an error.
        mCalls.Add(TMCall, TMCall.Key)
    End Sub

    Friend ReadOnly Property Count() As Integer
        Get
            Count = mCalls.Count
        End Get
    End Property

    Friend Default ReadOnly Property Item(ByVal vntIndexKey As Object) As TMCall
        Get
            ' A missing key or index is swallowed, so Item returns Nothing instead of raising.
            On Error Resume Next
            Item = mCalls.Item(vntIndexKey)
            On Error GoTo 0
        End Get
    End Property

    Friend Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCalls.GetEnumerator
    End Function

    Friend Sub Remove(ByRef TMCall As TMCall)
        ' Removes by key, so the call must still have the key it was added with.
        mCalls.Remove((TMCall.Key))
    End Sub

    Private Sub Class_Initialize_Renamed()
        mCalls = New Collection
    End Sub
    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        mCalls = Nothing
    End Sub
End Class
