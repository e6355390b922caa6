' Stand-in for the host of braraVio.Tools.Pdf (the CRM client or a VBA macro): it does the host's
' part only, creating the tool by its ProgId and calling it.
' Usage: PdfHost input.pdf output.pdf file1 [file2 ...]
Module Program
    Sub Main(args As String())
        Dim pdfTools As Object = CreateObject("braraVio.Tools.Pdf")
        Dim files(args.Length - 3) As Object
        Array.Copy(args, 2, files, 0, files.Length)
        pdfTools.AddAttachments(args(0), files, args(1))
        For Each attachment As Object In pdfTools.ExtractAttachment(args(1))
            Console.WriteLine("{0}: {1} bytes", attachment(0), attachment(3))
        Next
    End Sub
End Module
