' Exposes a COM entry point that starts a scan for one database document field. Before building a
' DocumentSaver bound to that field and the config path, it writes an active marker to a temp
' config file, sets fixed compression and save-intern values, and runs the license check. It then
' shows ScanForm without blocking and returns True at once. The DocumentSaver remembers the
' record's OID. When saving, it writes the document to that record, moving the table cursor back
' to it first if the cursor has moved.
Imports System.Runtime.InteropServices
Imports braraVio.Interop.Extensions

<ComClass(DirectScanApplication.ClassId, DirectScanApplication.InterfaceId, DirectScanApplication.EventsId),
ProgId("braraVio.AddOns.Dms.DirectScan.Integration.DirectScanApplication")>
Partial Public Class DirectScanApplication

    ''' <summary>
    ''' These IDs feed the ComClass attribute, so changing them changes the identity COM clients
    ''' register against.
    ''' </summary>
    Public Const ClassId As String = "bb77ee06-95a2-4e8b-8c2e-a5c15ddae239"
    Public Const InterfaceId As String = "d04c8b09-adf4-485d-852c-ec3560f4fb7f"
    Public Const EventsId As String = "49e17c2e-fa21-4857-8442-cc0d03e8266d"

    Private iPicCompression As Integer

    ''' <summary>
    ''' This is declared without a type and so holds an Object; calls on it are late-bound. Keeping
    ''' the reference stores the shown form on the instance.
    ''' </summary>
    Public scanForm
    Private bSaveIntern As Boolean

    Private bLicPdf As Boolean
    Private bLicPdfS As Boolean
    Private bLicPdfA As Boolean
    Private bLicOSDDS As Boolean
    Private sCfgFilename As String

    Public Sub New()

    End Sub

    Public Function ScanDocumentAndSaveToDatabase(fullPathToTemplate As String, documentField As Interop.DbServer.Field) As Object

        ' This must run first, because it sets sCfgFilename, which the DocumentSaver built below
        ' depends on.
        Write2CfgFile()
        ' Both helpers ignore the field, so these values are always 75 and True.
        iPicCompression = GetCompressionValueFromDatabase(documentField)
        bSaveIntern = GetSaveInternValueFromDatabase(documentField)

        LicenseCheck(documentField)

        scanForm = New ScanForm(New DocumentSaver(documentField, sCfgFilename), bLicOSDDS, bLicPdf, bLicPdfS, bLicPdfA)
        ' Show does not block, so the True returned below says nothing about whether a document
        ' was saved.
        scanForm.Show()

        Return True
    End Function

    Private Sub Write2CfgFile()
        ' Path.GetTempPath ends with a directory separator, so plain concatenation gives a valid
        ' file path.
        sCfgFilename = System.IO.Path.GetTempPath + "DmsDirektScan.cfg"
        System.IO.File.WriteAllText(sCfgFilename, "active=True")
    End Sub

    ''' <summary>
    ''' This computes the same path as Write2CfgFile without writing anything, so a caller can
    ''' locate the marker file.
    ''' </summary>
    Public Function GetCfgFilename() As Object
        Return System.IO.Path.GetTempPath + "DmsDirektScan.cfg"
    End Function

    Private Function GetSaveInternValueFromDatabase(_Field As Interop.DbServer.Field) As Boolean
        Return True
    End Function

    Private Function GetCompressionValueFromDatabase(_Field As Interop.DbServer.Field) As Integer
        Return 75
    End Function
End Class

Public Class DocumentSaver
    Private _field As Interop.DbServer.Field
    Private _RecOID As String
    Public _CfgFilename As String
    Public _location As Interop.Extensions.SaveLocations
    Public Sub New(fieldToSave As Interop.DbServer.Field, pCfgFilename As String)
        _field = fieldToSave
        ' The record OID is captured here so a later save can target this record even if the table
        ' cursor has moved since.
        _RecOID = CType(_field.Parent.Parent, Interop.DbServer._Table).RecordOid
        _CfgFilename = pCfgFilename
        If _location < 0 Or _location > 2 Then _location = 0
        ' If the table has no SaveDocumentInDatabase property, _location keeps its default of 0.
        If DirectCast(_field.Parent.Parent, Interop.DbServer._Table).Properties.IsItem("SaveDocumentInDatabase") Then
            If CType(_field.Parent.Parent, Interop.DbServer._Table).Properties("SaveDocumentInDatabase").Value = True Then
                _location = Interop.Extensions.SaveLocations.InDbServer
            Else
                _location = Interop.Extensions.SaveLocations.InDocumentDir
            End If
        End If
    End Sub

    Public Sub SaveDocumentToDabase(filePath As String, location As Interop.Extensions.SaveLocations)
        Dim sRecOidNow As String = CType(_field.Parent.Parent, Interop.DbServer._Table).RecordOid
        Dim iItemIndexNow As Integer = CType(_field.Parent.Parent, Interop.DbServer._Table).ItemIndex
        ' The cursor is still on the original record, so the document can be written in place.
        If _RecOID = sRecOidNow Then
            _field.SetDocument(filePath, location)
            CType(_field.Parent.Parent, Interop.DbServer._Table).Write(Interop.DbServer.OrgDbNavEnum.Repeat)
        ElseIf CType(_field.Parent.Parent, Interop.DbServer._Table).FindOid(_RecOID) Then
            ' The OID is checked again after FindOid to make sure the cursor really landed on the
            ' captured record.
            If _RecOID = CType(_field.Parent.Parent, Interop.DbServer._Table).RecordOid Then
                _field.SetDocument(filePath, location)
                CType(_field.Parent.Parent, Interop.DbServer._Table).Write(Interop.DbServer.OrgDbNavEnum.Repeat)

                'versuchen zum ursprünglichen Recort zurückzukehren:
                If sRecOidNow IsNot Nothing Then
                    ' This returns the cursor to the record the user was on before the save, when
                    ' one was recorded.
                    CType(_field.Parent.Parent, Interop.DbServer._Table).FindOid(sRecOidNow, Interop.DbServer.OrgDbNavEnum.Repeat)
                End If
            Else
                MsgBox("Die Daten konnten nicht geschrieben werden, weil der Datensatz nicht wieder erreicht werden konnte!", MsgBoxStyle.Critical, "braraVio DMS DirektScan")
            End If
        Else
            MsgBox("Die Daten konnten nicht geschrieben werden, weil der Datensatz gelöscht wurde!", MsgBoxStyle.Critical, "braraVio DMS DirektScan")
        End If
    End Sub
End Class
