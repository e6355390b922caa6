Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace braraVio.Web
    Partial Public Class Memo
        Inherits Page

        ''' <summary>
        ''' Shows one field of one database record in a text box and saves edits back. On each
        ''' request Page_Load runs the login check, session lookup, query-string parsing and value
        ''' loading in that order, since each step needs the one before; the table, field and record
        ''' OID it stores are later used by the save handler. ApplicationException messages reach
        ''' the user in an alert before the window closes, while any other exception shows only the
        ''' generic fatal-error text.
        ''' </summary>
        Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(Memo))
        Private _server As Object
        Private _database As Interop.DbServer.Database
        Private _field As String = String.Empty
        Private _recordOid As String = String.Empty
        Private _table As String = String.Empty

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Try
                ' Check if user logged in
                CheckLogin()

                ' Read needed values from session
                ReadInitialSessionValues()

                ' Get and check needed arguments
                CheckArguments()

                ' Load memo value from datebase
                ShowMemoValue()
            Catch ex As System.ApplicationException
                If _logger.IsWarnEnabled Then
                    _logger.Warn("Error while loading page", ex)
                End If

                ' The message is JavaScript-string-encoded so quotes in it cannot end the alert
                ' literal; closing the window keeps the user from working in an editor that failed
                ' to load.
                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "login", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ex.Message) & "');window.close();", True)
            Catch ex As Exception
                If _logger.IsErrorEnabled Then
                    _logger.Error("Exception while loading page", ex)
                End If

                ' Missing query arguments land here, because CheckArguments throws
                ' NullReferenceException rather than ApplicationException.
                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "login", "alert('" & Resources.ErrorString.FatalError & "');window.close();", True)
            End Try

        End Sub

        Private Sub ShowMemoValue()
            ' Only on the first request: on a postback the text box must keep the user's edited
            ' text so btnSave_Click can compare and save it.
            If Not Page.IsPostBack Then
                With _database.Tables(_table)
                    If Not .FindOid(_recordOid) Then
                        Throw New ApplicationException(String.Format(Resources.ErrorString.RecordNotFound, _recordOid))

                    End If

                    txtMemo.Text = CType(.Fields(_field).Value, String)

                    ' A field the user may not write leaves the save button disabled; the readonly
                    ' query argument, handled earlier in CheckArguments, hides the button instead.
                    btnSave.Enabled = .Fields(_field).CanWrite

                End With
            End If
        End Sub

        Private Sub CheckLogin()
            If _logger.IsDebugEnabled Then _logger.Debug("Checking if user is logged in")

            ' A missing session flag counts as not logged in; Page_Load shows this exception's
            ' message to the user.
            If WebSupport.ReadSession("Login") Is Nothing OrElse Not CBool(WebSupport.ReadSession("Login")) Then
                Throw New ApplicationException(Resources.ErrorString.UserNotLoggedIn)

            End If

            If _logger.IsDebugEnabled Then _logger.Debug("User is logged in")

        End Sub

        Private Sub ReadInitialSessionValues()
            If _logger.IsDebugEnabled Then _logger.Debug("Reading initial session values")

            _server = WebSupport.GetBraravioServerObject()
            _database = WebSupport.GetBraravioDatabaseObject()

        End Sub

        Private Sub CheckArguments()
            If String.IsNullOrEmpty(Request.QueryString("field")) Then
                Throw New NullReferenceException("field is null")

            Else
                _field = Request.QueryString("field")

            End If

            If String.IsNullOrEmpty(Request.QueryString("table")) Then
                Throw New NullReferenceException("table is null")

            Else
                _table = Request.QueryString("table")

            End If

            If String.IsNullOrEmpty(Request.QueryString("recordoid")) Then
                Throw New NullReferenceException("recordoid is null")

            Else
                _recordOid = Request.QueryString("recordoid")

            End If

            ' Only presence is checked, so any readonly value, even "false", makes the memo
            ' read-only.
            If Not (Request.QueryString("readonly") Is Nothing) Then
                btnSave.Visible = False
                txtMemo.ReadOnly = True

            End If

        End Sub

        Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
            Try
                ' Relies on Page_Load having run earlier in this same postback to set _database,
                ' _table, _field and _recordOid.
                With _database.Tables(_table)
                    ' Unlike in ShowMemoValue, a missing record here ends in the generic fatal
                    ' alert, because the catch below does not show exception messages.
                    If Not .FindOid(_recordOid) Then
                        Throw New ApplicationException(String.Format(Resources.ErrorString.RecordNotFound, _recordOid))
                    End If
                    ' Check if value is changed (just for faster access in database)
                    If .Fields(_field).Value <> txtMemo.Text Then
                        ' Reached only when the text differs, so an unchanged memo causes no
                        ' database write; the window closes in both cases.
                        .Fields(_field).Value = txtMemo.Text
                        .Write()
                    End If

                    ' Click close button to close
                    btnClose_Click(Me, Nothing)

                End With
            Catch ex As Exception
                If _logger.IsFatalEnabled Then
                    _logger.Fatal("Exception while saving new value", ex)
                End If

                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "error", "alert('" & Resources.ErrorString.FatalError & "');", True)
            End Try

        End Sub

        Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
            ' Reassigning the opener's own URL reloads the opening window before this popup
            ' closes; runs after a successful save as well as from the close button.
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "close", "window.opener.location.href=window.opener.location.href;window.close();", True)

        End Sub

    End Class

End Namespace
