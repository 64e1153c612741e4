Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

''' <summary>VeltaTia_Fiscal.Seguranca and Af_PDF.PDF_Teste.</summary>
Public Class BibliotecaFiscalTests

    ''' <summary>
    ''' Reads two hex digits per byte, so "0a1f" gives {10, 31}. A trailing odd digit is dropped by
    ''' the integer division.
    ''' </summary>
    Shared Function Bytes(hex As String) As Byte()
        Return Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray()
    End Function

    <Fact>
    Sub Obter_Assinatura_AES_cifra_com_chave_nova_a_cada_vez()
        Dim s As New VeltaTia_Fiscal.Seguranca
        ' A 16-character input gives 64 lowercase hex digits. A second call gives a different
        ' result, and an empty input still gives 32 characters.
        Dim a = s.Obter_Assinatura_AES("0123456789abcdef")
        Assert.Matches("^[0-9a-f]{64}$", a)
        Assert.NotEqual(a, s.Obter_Assinatura_AES("0123456789abcdef"))
        Assert.Equal(32, s.Obter_Assinatura_AES("").Length)
    End Sub

    <Fact>
    Sub Cria_Chave_por_tipo()
        Dim s As New VeltaTia_Fiscal.Seguranca
        ' Type 1 gives 48 characters, type 2 gives 16 and type 3 gives 32. Any other type gives
        ' Nothing.
        Assert.Equal(48, s.Cria_Chave(1).Length)
        Assert.Equal(16, s.Cria_Chave(2).Length)
        Assert.Equal(32, s.Cria_Chave(3).Length)
        Assert.Null(s.Cria_Chave(4))
    End Sub

    ''' <summary>Runs a shell command in the folder; its output.</summary>
    Shared Function Sh(comando As String, pasta As String) As String
        ' The command is wrapped in double quotes for sh -c, so commands passed here use only
        ' single quotes. Output is read to the end before WaitForExit, and a nonzero exit code
        ' fails the test.
        Dim p = Process.Start(New ProcessStartInfo("/bin/sh", "-c """ & comando & """") With {
            .WorkingDirectory = pasta, .UseShellExecute = False, .RedirectStandardOutput = True})
        Sh = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Function

    <Fact>
    Sub Obter_Assinatura_RSA_usa_o_certificado_do_usuario()
        Dim s As New VeltaTia_Fiscal.Seguranca
        Dim nome = "ZendaRia Teste Assinatura"
        Dim pasta = Path.Combine(Path.GetTempPath(), "zendaria-cert")
        ' The loop below generates keys until every multi-line hex field, after dropping a leading
        ' 00, has 512 digits (the 256-byte modulus and private exponent) or 256 (the 128-byte
        ' primes and CRT values). It then packs key and certificate into c.pfx with SHA1-3DES
        ' protection.
        Directory.CreateDirectory(pasta)
        ' Mono reads a PKCS#8 key at the size its private exponent gives, so a key with that or a CRT
        ' number a byte short (about one in twenty) loses its private part there: such a key is made again.
        Sh("until openssl req -x509 -newkey rsa:2048 -nodes -days 2 -subj '/CN=" & nome & "' -keyout c.key -out c.crt 2>/dev/null || exit 1; " &
           "openssl rsa -in c.key -noout -text | awk '/^[a-zA-Z]/{n++} /^ /{gsub(/[ :]/,x);v[n]=v[n] $0} " &
           "END{for(k in v){sub(/^00/,x,v[k]);l=length(v[k]);if(l!=512&&l!=256)exit 1}}'; do :; done && " &
           "openssl pkcs12 -export -inkey c.key -in c.crt -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -passout pass:teste -out c.pfx", pasta)
        Dim cert As New X509Certificate2(Path.Combine(pasta, "c.pfx"), "teste")
        ' Mono keeps the private keys of stored certificates in its key-pair folder; certmgr puts the PFX's there.
        Dim pares = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "keypairs")
        ' Lists the key-pair files present before the import, so Finally deletes only the ones
        ' certmgr adds.
        Dim antes = If(Directory.Exists(pares), Directory.GetFiles(pares), {})
        Sh("certmgr -importKey -c -p teste My c.pfx >/dev/null", pasta)
        ' Mono validates against the Root store and the hashed folder new-certs/Trust (as cert-sync fills it).
        Dim confianca = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust",
                                     Sh("openssl x509 -in c.crt -noout -subject_hash", pasta) & ".0")
        ' The trust file is named after the certificate's subject hash plus ".0", inside
        ' new-certs/Trust.
        Directory.CreateDirectory(Path.GetDirectoryName(confianca))
        System.IO.File.Copy(Path.Combine(pasta, "c.crt"), confianca, True)
        ' The certificate goes into both the user's My store and Root store, and is removed from
        ' both in Finally.
        Dim lojas = {New X509Store(StoreName.My, StoreLocation.CurrentUser), New X509Store(StoreName.Root, StoreLocation.CurrentUser)}
        For Each l In lojas
            l.Open(OpenFlags.ReadWrite)
            l.Add(cert)
        Next
        Try
            ' Signed with the private key: the certificate's public key checks it, whatever the length.
            Dim publica = cert.GetRSAPublicKey()
            For Each texto In {"texto assinado", New String("x"c, 1000)}
                Dim assinatura = s.Obter_Assinatura_RSA(texto, nome)
                ' 512 hex digits make a 256-byte signature. It must verify as SHA-256 with PKCS#1
                ' padding over the UTF-8 bytes, for a short text and for 1000 characters alike.
                Assert.Equal(512, assinatura.Length)
                Assert.True(publica.VerifyData(Text.Encoding.UTF8.GetBytes(texto), Bytes(assinatura), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
            Next
            ' An empty certificate name and an unknown one both give an empty string.
            Assert.Equal("", s.Obter_Assinatura_RSA("texto", ""))
            Assert.Equal("", s.Obter_Assinatura_RSA("texto", "Certificado Que Nao Existe"))
        Finally
            For Each l In lojas
                l.Remove(cert)
                l.Close()
            Next
            System.IO.File.Delete(confianca)
            For Each par In Directory.GetFiles(pares).Except(antes)
                System.IO.File.Delete(par)
            Next
        End Try
    End Sub

    <Fact>
    Sub PDF_Teste_grava_TEste2_com_a_segunda_pagina_de_500_pontos()
        ' PDFsharp needs a font resolver to lay out text here, so a failsafe fallback resolver is
        ' set if none is present yet.
        If PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver Is Nothing Then
            PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
        End If
        Using origem As New PdfDocument
            origem.AddPage().Height = PdfSharp.Drawing.XUnit.FromPoint(800)
            ' Writes the source file /TESTE.pdf with one 800-point page. PDF_Teste must produce
            ' /TEste2.pdf with that page, a second page of 500 points and the title "Relatório",
            ' and hand the file to the opener. The names differ in case, which matters on a Linux
            ' file system.
            origem.Save("/TESTE.pdf")
        End Using
        Dim aberto = System.IO.Path.Combine(Environment.GetEnvironmentVariable("WINHOST_OPENED"), "TEste2.pdf")
        System.IO.File.Delete("/TEste2.pdf")
        System.IO.File.Delete(aberto)
        Af_PDF.PDF_Teste()
        Assert.True(Conector.Espera(Function() System.IO.File.Exists(aberto), 10), "TEste2.pdf não chegou ao abridor")
        Using resultado = PdfReader.Open("/TEste2.pdf", PdfDocumentOpenMode.Import)
            Assert.Equal(2, resultado.PageCount)
            Assert.Equal(800, resultado.Pages(0).Height.Point)
            Assert.Equal(500, resultado.Pages(1).Height.Point)
            Assert.Equal("Relatório", resultado.Info.Title)
        End Using
    End Sub

End Class
