Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Public Module Af_PDF


    Public varG_CNPJ As String = ""


    ''' <summary>
    ''' Opens the source file, draws on page one, appends a copy of it as page two 500 points tall,
    ''' saves under a new name and opens the result.
    ''' </summary>
    Public Function PDF_Teste()
        Dim arquivoPDF As String = "C:\TESTE.pdf"

        'abrir o arquivo pdf existe
        Dim pdf As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(arquivoPDF, PdfDocumentOpenMode.Modify)
        pdf.Info.Title = "Relatório"

        'página de referência
        Dim pagina As PdfSharp.Pdf.PdfPage = pdf.Pages(0)

        'cria um objeto gráfico
        Dim xgr As XGraphics

        'cria uma caneta para traçar
        Dim xpen As XPen = New XPen(XColors.Blue, 0.1)

        'posiciona e cria o objeto retângulo
        Dim rect As XRect = New XRect(2, 2, 100, 100)

        'cria um objeto gráfico a partir de uma página
        xgr = XGraphics.FromPdfPage(pagina)

        'usa o objeto gráfico para desenhar em um retângulo
        xgr.DrawRectangle(xpen, rect)

        'define o texto citado como string
        Dim texto As String = "Measure String Measure String Measure String Measure String Measure String"
        'define uma fonte
        Dim options As XPdfFontOptions = New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.WinAnsi, PdfSharp.Pdf.PdfFontEmbedding.Always)
        ' Embedding Always stores the font in the file so the text shows where Arial isn't
        ' installed; WinAnsi limits the text to Windows-1252 characters.
        Dim font As XFont = New XFont("Arial", 16, XFontStyleEx.Regular, options)

        'altera a cor do contorno
        xpen = New XPen(XColors.Red, 0.1)

        'desenha um retâgulo 
        xgr.DrawRectangle(xpen, rect)

        'desenha o texto  
        xgr.DrawString(texto, font, XBrushes.Black, New XPoint(0, 0), XStringFormats.TopLeft)


        'clona uma nova página de referência para criar a segunda página
        xgr.Dispose()
        pdf.AddPage(CType(pdf.Pages(0).Clone(), PdfPage))
        ' AddPage appends the copy after the existing page, so index 1 is the new page.
        pagina = pdf.Pages(1)
        xgr = XGraphics.FromPdfPage(pagina)
        xgr.Save()

        'altera a altura da página em pontos
        pagina.Height = 500
        xgr.Dispose()

        'abre um arquivo pdf para salvar
        Dim Arquivo_2 As String = "C:\TEste2.pdf"
        pdf.Save(Arquivo_2)

        ' Opens the saved file in the program Windows associates with PDF files.
        System.Diagnostics.Process.Start(Arquivo_2)
    End Function
End Module
