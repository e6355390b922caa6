Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace braraVio.Web
    Partial Public Class DocumentManager1
        Inherits Page

        ''' <summary>
        ''' Copies the table, field and recordoid query values onto the doc1 control and sets its
        ''' IsDownload flag, but only when a table value is given; without one doc1 is left
        ''' untouched. Field and recordoid are copied unchecked and may be Nothing.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not String.IsNullOrEmpty(Request.QueryString("table")) Then
                doc1.TableName = Request.QueryString("table")
                doc1.FieldName = Request.QueryString("field")
                doc1.RecordOID = Request.QueryString("recordoid")
                If Not String.IsNullOrEmpty(Request.QueryString("download")) Then
                    Try
                        ' A value VB cannot convert to Boolean, such as "yes", throws and falls
                        ' back to False; "true" gives True.
                        doc1.IsDownload = CType(Request.QueryString("download"), Boolean)
                    Catch ex As InvalidCastException
                        doc1.IsDownload = False
                    End Try
                Else
                    doc1.IsDownload = False
                End If
            End If

        End Sub

    End Class

End Namespace
