' PDFView.exe: a device stand-in for the PDF printer/viewer that AFuncoes.PDF_Print2 starts from
' C:\VeltaTia\P.Auxiliares\SumatraPDF\ as  PDFView.exe "<pdf>" "<printer>". It "prints" by copying
' the PDF into a spool folder named after the printer, next to the exe: Spool/<printer>/<file>.
' Windows paths reach the disk through the Windows host stand-in (LD_PRELOAD, inherited).
Module PDFView

    Function Main(args As String()) As Integer
        If args.Length < 2 Then Return 1
        ' Mono runs it by its Windows name (C:\...\PDFView.exe), so the folder is taken from that name.
        Dim pasta = Path.GetDirectoryName(GetType(PDFView).Assembly.Location.Replace("\"c, "/"c))
        Dim spool = Path.Combine(pasta, "Spool", args(1))
        Directory.CreateDirectory(spool)
        File.Copy(args(0), Path.Combine(spool, Path.GetFileName(args(0).Replace("\"c, "/"c))), True)
        Return 0
    End Function

End Module
