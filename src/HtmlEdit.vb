''' <summary>
''' Hosts an editable HTML page in a WebBrowser control and applies formatting to it. Load assigns
''' DocumentText and pumps messages until ReadyState is Complete. It then switches the MSHTML
''' document into design mode and writes a blank styled page, so every later call finds a loaded
''' document. BodyText reads back the whole DocumentText, or an empty string when there is no body,
''' and its setter rewrites the page. The button handlers send ExecCommand formatting to the current
''' selection, and Cor turns a Color into the #RRGGBB text that ForeColor takes.
''' </summary>
Public Class HtmlEdit
    Public Property BodyText() As String
        Get
            If WebBrowser1.Document IsNot Nothing AndAlso WebBrowser1.Document.Body IsNot Nothing Then
                Return WebBrowser1.DocumentText
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            ' Clears the current page before writing and needs a non-null Document, so Load must
            ' have finished first.
            WebBrowser1.Document.OpenNew(True)
            Dim doc2 As mshtml.IHTMLDocument2 = TryCast(WebBrowser1.Document.DomDocument, mshtml.IHTMLDocument2)
            Try
                ' Nothing and "" both get the same blank styled template that Load writes.
                If Value Is Nothing Or Value = "" Then
                    Value = "<style type='text/css'>  p {margin: 5; font-family:'Arial'; color:black;}  </style>"
                    Value = "<head> " & Value & " </head>  <body bgcolor='#B8DBEB'>  <p></p>"
                    doc2.write(Value)
                Else
                    doc2.write(Value)
                End If
            Finally
                ' Ends the write stream even when write throws, so the page still finishes
                ' rendering.
                doc2.close()
            End Try
        End Set
    End Property

    Sub Cor(ByVal value As Color)
        ' Formats each channel as two hex digits. For Color.Red (255,0,0) this gives "#FF0000",
        ' and for Color.Green (0,128,0) it gives "#008000".
        Dim s As String = String.Format("#{0:X2}{1:X2}{2:X2}", value.R, value.G, value.B)
        WebBrowser1.Document.ExecCommand("ForeColor", False, s)
    End Sub

    Private Sub HtmlEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim vTexto As String = "<style type='text/css'>  p {margin: 5; font-family:'Arial'; color:black;}  </style>"
        WebBrowser1.DocumentText = "<head> " & vTexto & " </head>  <body bgcolor='#B8DBEB'>  <p>TETS </p> <p>2222</p> </body>"
        ' DocumentText loads asynchronously: the document is there only once loading completes.
        Do While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        Loop
        vTexto = "<head> " & vTexto & " </head>  <body bgcolor='#B8DBEB'>  <p></p>"

        Dim doc2 As mshtml.IHTMLDocument2 = TryCast(WebBrowser1.Document.DomDocument, mshtml.IHTMLDocument2)
        ' Design mode makes the page editable, so ExecCommand acts on what the user selects.
        doc2.designMode = "On"
        doc2.write(vTexto)
        doc2.close()
    End Sub
    Private Sub cmdBold_Click(sender As Object, e As EventArgs) Handles cmdBold.Click
        WebBrowser1.Document.ExecCommand("Bold", False, Nothing)
    End Sub

    Private Sub cmdCorR_Click(sender As Object, e As EventArgs) Handles cmdCorR.Click
        Cor(Color.Red)
    End Sub

    Private Sub cmdCorG_Click(sender As Object, e As EventArgs) Handles cmdCorG.Click
        Cor(Color.Green)
    End Sub

    Private Sub cmdCorBlack_Click(sender As Object, e As EventArgs) Handles cmdCorBlack.Click
        Cor(Color.Black)
    End Sub

    Private Sub cmdCorB_Click(sender As Object, e As EventArgs) Handles cmdCorB.Click
        Cor(Color.Blue)
    End Sub

    Private Sub cmdTamN_Click(sender As Object, e As EventArgs) Handles cmdTamN.Click
        ' fontsize takes HTML size levels from 1 to 7, and 3 is the normal size.
        WebBrowser1.Document.ExecCommand("fontsize", False, "3")
    End Sub

    Private Sub cmdTamG_Click(sender As Object, e As EventArgs) Handles cmdTamG.Click
        ' Level 5 is two steps above normal.
        WebBrowser1.Document.ExecCommand("fontsize", False, "5")
    End Sub
End Class
