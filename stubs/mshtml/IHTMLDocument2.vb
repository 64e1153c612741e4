' Compile-time stand-in for the Windows MSHTML COM library, which cannot be had off Windows.
' It declares only the members HtmlEdit calls (write, close, designMode) so that HtmlEdit builds.
' Nothing implements it: Mono's WebBrowser has no engine here, so HtmlEdit cannot run.
Namespace Global.mshtml

    Public Interface IHTMLDocument2
        Sub write(ParamArray psarray() As Object)
        Sub close()
        Property designMode As String
    End Interface

End Namespace
