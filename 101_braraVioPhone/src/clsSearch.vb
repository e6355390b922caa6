' Looks up a phone number by running a fixed chain of lookup strategies against a caller-supplied
' database search delegate, and returns the first non-empty result. The constructor builds the
' chain once. Both Search overloads walk the chain in order, and the string overload first splits
' a semicolon-separated number list and drops short entries. Every strategy receives the same
' untouched number list and the same _bOpen flag, which is passed through to the delegate.
#Region " Imports "

Option Explicit On
Option Strict On
Imports System.Collections.Generic


#End Region ' Imports

Public Class clsSearch

#Region " Constants "

#End Region ' Constants


#Region " Fields "

    ''' <summary>
    ''' Ordered chain filled by SearchStrategy_List_Create; its order decides which rewrite of a
    ''' number wins when several would match.
    ''' </summary>
    Private oSearchStrategy_List As List(Of clsSearchStrategy)

#End Region ' Fields


#Region " Properties "


#End Region ' Properties


#Region " Methods "

#Region " Delegates "

    ''' <summary>
    ''' An empty return string means no match; any non-empty string ends the search, both inside a
    ''' strategy and in this class.
    ''' </summary>
    Public Delegate Function Delegate_Database_Search(_sNumber As String, _bOpen As Boolean) As String

#End Region ' Delegates


    Public Sub New(_dDatabase_Search As Delegate_Database_Search)
        Try

            SearchStrategy_List_Create(_dDatabase_Search)

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub SearchStrategy_List_Create(_dDatabase_Search As Delegate_Database_Search)
        Try

            oSearchStrategy_List = New List(Of clsSearchStrategy)

            oSearchStrategy_List.Add(New clsSearchStrategy_NoChangedNumber(_dDatabase_Search))

            oSearchStrategy_List.Add(New clsSearchStrategy_AreaNumber(_dDatabase_Search))

            ' Adds four trimming strategies that cut 1, 2, 3 and 4 trailing positions, so the
            ' shortest cut is tried first and the chain holds six strategies in total.
            For iPositionsToCut As Integer = 1 To 4 Step 1

                oSearchStrategy_List.Add(New clsSearchStrategy_CutLastPositions(_dDatabase_Search, iPositionsToCut))

            Next iPositionsToCut

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub


    Public Function Search(_sNumberList As List(Of String), _bOpen As Boolean) As String

        Search = String.Empty

        Try

            ' If the list was never created, the enumeration throws, the handler logs it and the
            ' result stays empty.
            For Each oSearchStrategy As clsSearchStrategy In oSearchStrategy_List

                Search = oSearchStrategy.Search(_sNumberList, _bOpen)

                If (Search.Length > 0) Then

                    Exit For

                End If

            Next oSearchStrategy

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

    Public Function Search(_sNumbers_As_Separated_String As String, _bOpen As Boolean) As String

        Search = String.Empty

        Try

            ' Example: if the minimum length is 3, "123;4567" keeps only "4567", because an entry
            ' must be strictly longer than the minimum.
            Dim oNumberList As List(Of String) = List_Initialize(_sNumbers_As_Separated_String, ";", LenInternalNum_Get())

            Search = Search(oNumberList, _bOpen)

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

#Region " Helper "

    Private Shared Function List_Initialize(_sNumbers_As_Separated_String As String, _sSeparator As String, _iCondition_MinLength As Integer) As List(Of String)

        List_Initialize = Nothing

        Try

            List_Initialize = New List(Of String)

            For Each sNumber As String In Split(_sNumbers_As_Separated_String, _sSeparator)

                If (sNumber.Length > _iCondition_MinLength) Then

                    List_Initialize.Add(sNumber)

                End If

            Next sNumber

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

#End Region ' Helper

#End Region ' Methods

End Class
