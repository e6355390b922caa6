' Defines the lookup strategies used by clsSearch: an abstract base holds the database search
' delegate and runs the shared search loop, while each subclass only decides how a number is
' rewritten before it is looked up. For every number in the list, Search calls the subclass's
' Number_Prepare_And_Get, passes the result and the open flag to the delegate, logs the pair, and
' stops at the first non-empty answer. The three variants pass a number unchanged, convert an
' international prefix to a national one, or trim trailing characters.
#Region " Imports "

Option Explicit On
Option Strict Off
Imports System.Collections.Generic

#End Region ' Imports

Public MustInherit Class clsSearchStrategy
    Implements ISearchStrategy

#Region " Constants "

#End Region ' Constants


#Region " Fields "

    ''' <summary>
    ''' Shared by all subclasses; when it is Nothing, Search returns an empty string without calling
    ''' any subclass.
    ''' </summary>
    Protected dDatabase_Search As clsSearch.Delegate_Database_Search

#End Region ' Fields


#Region " Properties "


#End Region ' Properties


#Region " Methods "

    Sub New(_dDatabase_Search As clsSearch.Delegate_Database_Search)
        Try

            dDatabase_Search = _dDatabase_Search

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' Called once per list entry with the raw entry, so rewrites from different strategies never
    ''' build on each other.
    ''' </summary>
    Protected MustOverride Function Number_Prepare_And_Get(_sNumber As String) As String


    Public Function Search(_oNumberList As List(Of String), _bOpen As Boolean) As String Implements ISearchStrategy.Search

        Search = String.Empty

        Try

            If (dDatabase_Search Is Nothing) Then Return String.Empty
            If (_oNumberList Is Nothing) Then Return String.Empty

            For Each sNumberToSearch As String In _oNumberList

                ' If the rewrite throws, the subclass returns an empty string, and that empty
                ' string is still passed to the delegate.
                sNumberToSearch = Number_Prepare_And_Get(sNumberToSearch)

                Search = dDatabase_Search.Invoke(sNumberToSearch, _bOpen)

                WriteDebugLog(System.Reflection.MethodInfo.GetCurrentMethod().Name & "; sNumber=" & sNumberToSearch & "; sResult=" & Search)

                If (Search.Length > 0) Then

                    Exit For

                End If

            Next sNumberToSearch

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

#End Region ' Methods

End Class


Public Class clsSearchStrategy_AreaNumber
    Inherits clsSearchStrategy

#Region " Methods "

    Sub New(_dDatabase_Search As clsSearch.Delegate_Database_Search)
        MyBase.New(_dDatabase_Search)
    End Sub

    Protected Overrides Function Number_Prepare_And_Get(_sNumber As String) As String

        Number_Prepare_And_Get = String.Empty

        Dim sNumberNoBracket As String = String.Empty

        Try

            Number_Prepare_And_Get = GetNumberStringWithoutPlus(GetNumberStringWihoutBracketAndSpace(_sNumber)) 'Number without brackets "()", spaces " " and plus "+".

            ' If getCountryCode returned 49, "0049301234" would become "0301234", the national
            ' form with its leading zero.
            Number_Prepare_And_Get = ReplaceFirst(Number_Prepare_And_Get, "00" & getCountryCode(), "0", StringComparison.OrdinalIgnoreCase) 'If number has CountryCode, switch to AreaNumber.

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

#End Region ' Methods

End Class


Public Class clsSearchStrategy_CutLastPositions
    Inherits clsSearchStrategy

#Region " Fields "

    ''' <summary>
    ''' Count of trailing characters to remove; clsSearch creates instances with the values 1 to 4.
    ''' </summary>
    Private iPositionsToCut As Integer

#End Region ' Fields


#Region " Methods "

    Sub New(_dDatabase_Search As clsSearch.Delegate_Database_Search, _iPositionsToCut As Integer)
        MyBase.New(_dDatabase_Search)
        Try

            iPositionsToCut = _iPositionsToCut

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Sub


    Protected Overrides Function Number_Prepare_And_Get(_sNumber As String) As String

        Number_Prepare_And_Get = String.Empty

        Try

            ' Works on the raw entry, not the area-number form, so a number with an international
            ' prefix is only trimmed here, never converted.
            Number_Prepare_And_Get = StringRemoveEnd(_sNumber, iPositionsToCut)

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

#End Region ' Methods

End Class


Public Class clsSearchStrategy_NoChangedNumber
    Inherits clsSearchStrategy

#Region " Methods "

    Sub New(_dDatabase_Search As clsSearch.Delegate_Database_Search)
        MyBase.New(_dDatabase_Search)
    End Sub

    Protected Overrides Function Number_Prepare_And_Get(_sNumber As String) As String

        Number_Prepare_And_Get = String.Empty

        Try

            ' Passing the entry through unchanged makes this the exact-match attempt, which
            ' clsSearch places first in its chain.
            Number_Prepare_And_Get = _sNumber

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString(), ex.Message, "", False, True)
        End Try
    End Function

#End Region ' Methods

End Class
