Partial Public Class DirectScanApplication

    ''' <summary>
    ''' Asks the licence of the document field's database for the DirectScan feature codes: OSDDS for
    ''' the add-on itself (and the plain image PDF that belongs to it), OSDDSOCR for text+image PDFs
    ''' and OSDDSPDFA for PDF/A. A missing feature leaves the scan window's demo stamp in place.
    ''' </summary>
    Private Sub LicenseCheck(documentField As Interop.DbServer.Field)
        Dim database As Interop.DbServer.Database = documentField.Parent.Parent.Parent.Parent
        bLicOSDDS = database.get_LicenseHasFeature("OSDDS")
        bLicPdf = bLicOSDDS
        bLicPdfS = database.get_LicenseHasFeature("OSDDSOCR")
        bLicPdfA = database.get_LicenseHasFeature("OSDDSPDFA")
    End Sub
End Class
