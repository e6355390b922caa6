' Keeps the engine's TMLine objects in a VB Collection keyed by each line's Key. A line can be
' fetched by its 1-based position or by key, and the collection supports For Each.
Imports VB = Microsoft.VisualBasic
Imports SolsaNor
Imports System.Collections
Imports System.Runtime.InteropServices
Imports System.Text.StringBuilder
Imports System.Environment
<ComVisible(False), ProgId("TMLines_NET.TMLines")> Friend Class TMLines

    Implements IEnumerable

    Private Const mcModuleName As String = "TMLines"
    Private mLines As VB.Collection


    ''' <summary>
    ''' Adding a second line with the same Key raises a runtime error from the collection.
    ''' </summary>
    Friend Sub Add(ByRef TMLine As TMLine)

        'add the TMline object
        mLines.Add(Item:=TMLine, Key:=TMLine.Key)

    End Sub

    Friend ReadOnly Property Count() As Integer
        Get
            Return mLines.Count

        End Get
    End Property

    ''' <summary>
    ''' Accepts either a 1-based index or a key string; an unknown key or an out-of-range index
    ''' raises an error.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal vntIndexKey As Object) As TMLine
        Get
            Return CType(mLines.Item(vntIndexKey), TMLine)

        End Get
    End Property

    Friend Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        GetEnumerator = mLines.GetEnumerator

    End Function

    Friend Sub Remove(ByRef TMLine As TMLine)

        mLines.Remove(TMLine.Key)

    End Sub

    Private Sub Class_Initialize_Renamed()

        'creates the collection when this class is created
        mLines = New VB.Collection()

    End Sub

    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        mLines = Nothing
    End Sub

End Class
