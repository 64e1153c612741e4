Imports System.Reflection

''' <summary>
''' The window helpers of AFuncoes, FuncoesForm and the controls PN_BotaoFlat, PN_Picture
''' and PN_Tab, under Xvfb.
''' </summary>
Public Class BibliotecaControlesTests

    ''' <summary>Calls a protected event method (OnMouseMove, OnClick, WndProc...) of a control.</summary>
    Shared Sub Dispara(controle As Control, metodo As String, ParamArray argumentos() As Object)
        ' Looks the method up by name among the non-public instance methods of the control's
        ' runtime type, which reaches Protected overrides such as OnMouseMove or WndProc. If the
        ' name is misspelt, GetMethod returns Nothing and the Invoke call fails with a
        ' NullReferenceException.
        controle.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(controle, argumentos)
    End Sub

    ''' <summary>
    ''' Builds a solid-colour bitmap. The tests use these as button and picture images, so the
    ''' centre pixel of whatever a control shows tells which image it is.
    ''' </summary>
    Shared Function Cor(c As Color, largura As Integer, altura As Integer) As Bitmap
        Dim b As New Bitmap(largura, altura)
        Using g = Graphics.FromImage(b)
            g.Clear(c)
        End Using
        Return b
    End Function

    ''' <summary>
    ''' Reads the middle pixel, for example (49, 19) for a 98x38 image. The cast assumes the control
    ''' holds a Bitmap.
    ''' </summary>
    Shared Function Centro(imagem As Image) As Color
        Return CType(imagem, Bitmap).GetPixel(imagem.Width \ 2, imagem.Height \ 2)
    End Function

    ''' <summary>
    ''' AllowUserToAddRows is off, so Rows holds only the rows a test adds. Each column's name
    ''' doubles as its header text.
    ''' </summary>
    Shared Function Grade(ParamArray colunas() As String) As DataGridView
        Dim g As New DataGridView With {.AllowUserToAddRows = False}
        For Each c In colunas
            g.Columns.Add(c, c)
        Next
        Return g
    End Function

    <Fact>
    Sub Find_Col_e_Find_Row_acham_ou_acrescentam()
        Dim g = Grade("Codigo", "Nome")
        g.Rows.Add("1", "A")
        g.Rows.Add("2", "B")
        ' Find_Col matches column names case-sensitively ("nome" gives -1). With True as the last
        ' argument it appends a missing column with the given header text and returns its index, 2
        ' here.
        Assert.Equal(1, AFuncoes.Find_Col(g, "Nome", ""))
        Assert.Equal(-1, AFuncoes.Find_Col(g, "nome", ""))
        Assert.Equal(2, AFuncoes.Find_Col(g, "Valor", "Valor R$", True))
        Assert.Equal("Valor R$", g.Columns(2).HeaderText)
        ' Find_Row returns the index of the row whose cell in the named column equals the value,
        ' or -1. With True it appends a row holding that value and returns the row's index.
        Assert.Equal(1, AFuncoes.Find_Row(g, "Codigo", "2"))
        Assert.Equal(-1, AFuncoes.Find_Row(g, "Codigo", "3"))
        Assert.Equal(2, AFuncoes.Find_Row(g, "Codigo", "3", True))
        Assert.Equal("3", g.Rows(2).Cells("Codigo").Value)
        ' A grid that lets the user add rows ends in an empty new-entry row.
        Dim aberta As New DataGridView
        aberta.Columns.Add("Codigo", "Codigo")
        aberta.Rows.Add("1")
        ' This grid keeps its empty new-entry row, so Rows.Count is 2 with one real row. The
        ' appended row still lands at index 1, ahead of that empty row.
        Assert.Equal(-1, AFuncoes.Find_Row(aberta, "Codigo", "2"))
        Assert.Equal(1, AFuncoes.Find_Row(aberta, "Codigo", "2", True))
        Assert.Equal("2", aberta.Rows(1).Cells("Codigo").Value)
    End Sub

    <Fact>
    Sub CheckAllChildNodes_e_CheckAllPaiNodes_propagam_a_marca()
        Dim raiz As New TreeNode("raiz")
        Dim filho = raiz.Nodes.Add("filho")
        Dim neto = filho.Nodes.Add("neto")
        Dim irmao = raiz.Nodes.Add("irmao")
        ' Checking the root reaches every level below it, down to the grandchild neto.
        AFuncoes.CheckAllChildNodes(raiz, True)
        Assert.True(filho.Checked And neto.Checked And irmao.Checked)
        ' Unchecking from neto clears its ancestors filho and raiz. It leaves neto itself and the
        ' sibling irmao checked, so only the parents are touched.
        AFuncoes.CheckAllPaiNodes(neto, False)
        Assert.False(filho.Checked Or raiz.Checked)
        Assert.True(neto.Checked And irmao.Checked)
    End Sub

    <Fact>
    Sub TextBoxMoeda_deixa_numero_e_uma_virgula()
        Dim t As New TextBox With {.Text = "R$ 1.234.56"}
        ' "R$ 1.234.56" becomes "1234,56", and "12a,5" becomes "12,5": letters, spaces and the
        ' extra separators go, and one comma remains before the decimals.
        AFuncoes.TextBoxMoeda(t)
        Assert.Equal("1234,56", t.Text)
        t.Text = "12a,5"
        AFuncoes.TextBoxMoeda(t)
        Assert.Equal("12,5", t.Text)
    End Sub

    <Fact>
    Sub FormataEnterObservacao_quebra_depois_da_palavra_que_alcanca_o_tamanho()
        ' With size 8, a break follows the word that brings the line to 8 or more characters. "um
        ' dois " is 8 long, so the first break comes after "dois". "tres quatro " reaches 12, so
        ' the second comes after "quatro". Each word keeps its trailing space, and each break is
        ' vbCrLf.
        Assert.Equal("um dois " & vbCrLf & "tres quatro " & vbCrLf & "cinco ",
                     AFuncoes.FormataEnterObservacao("um dois tres quatro cinco", 8))
    End Sub

    <Fact>
    Sub LimpaForm_esvazia_campos_e_desce_nos_containers()
        Using f As New Form
            Dim texto As New TextBox With {.Text = "x"}
            Dim mascara As New MaskedTextBox With {.Text = "12"}
            Dim rotulo As New Label With {.Name = "Lbl1", .Text = "fica"}
            Dim valor As New Label With {.Name = "valor", .Text = "sai"}
            Dim combo As New ComboBox
            combo.Items.AddRange({"a", "b"})
            combo.SelectedIndex = 1
            Dim g = Grade("c")
            g.Rows.Add("1")
            Dim grupo As New GroupBox, painel As New Panel, barra As New Panel With {.Name = "barTitulo"}
            Dim tab As New TabControl, pagina As New TabPage
            Dim noGrupo As New TextBox With {.Text = "g"}, noPainel As New Label With {.Text = "p"}
            Dim naBarra As New TextBox With {.Text = "b"}, naPagina As New TextBox With {.Text = "t"}
            grupo.Controls.Add(noGrupo)
            painel.Controls.Add(noPainel)
            barra.Controls.Add(naBarra)
            pagina.Controls.Add(naPagina)
            tab.TabPages.Add(pagina)
            f.Controls.AddRange({texto, mascara, rotulo, valor, combo, g, grupo, painel, barra, tab})
            ' With varTexts and varGrids off, the text box keeps "x" and the grid keeps its row.
            FuncoesForm.LimpaForm(f, varTexts:=False, varGrids:=False)
            Assert.Equal("x", texto.Text)
            Assert.Equal(1, g.Rows.Count)
            ' Called with defaults, LimpaForm clears the text box, the masked box, the label named
            ' valor, and the controls inside the group box, panel and tab page. It keeps the label
            ' named Lbl1 and skips the panel named barTitulo, whose text box keeps "b". The combo
            ' loses its selection but keeps its two items, and the grid loses its rows.
            FuncoesForm.LimpaForm(f)
            Assert.Equal("", texto.Text & mascara.Text.Trim() & valor.Text & noGrupo.Text & noPainel.Text & naPagina.Text)
            Assert.Equal("fica", rotulo.Text)
            Assert.Equal("b", naBarra.Text)
            Assert.Equal(-1, combo.SelectedIndex)
            Assert.Equal(2, combo.Items.Count)
            Assert.Equal(0, g.Rows.Count)
        End Using
    End Sub

    <Fact>
    Sub LimpaForm_solta_a_grade_ligada_a_dados()
        Using f As New Form
            Dim tabela As New DataTable
            tabela.Columns.Add("c")
            tabela.Rows.Add("1")
            ' Data binding creates the grid's row from the table. A zero count afterwards shows
            ' that LimpaForm also empties a grid fed through DataSource.
            Dim g As New DataGridView With {.DataSource = tabela}
            f.Controls.Add(g)
            FuncoesForm.LimpaForm(f)
            Assert.Equal(0, g.Rows.Count)
        End Using
    End Sub

    <Fact>
    Sub Skin_Form_pinta_com_a_paleta()
        ' Reads the palette file Skin/001.bmp under the program folder. The expected colours are
        ' taken from column 5 at rows 50, 0, 85 and 90.
        Dim paleta As New Bitmap(Path.Combine(AFuncoes.App_Path(), "Skin", "001.bmp"))
        Dim fundo = paleta.GetPixel(5, 50), campos = paleta.GetPixel(5, 0)
        Dim fonte = paleta.GetPixel(5, 85), menu = paleta.GetPixel(5, 90)
        Using f As New Form
            Dim lbl As New Label With {.Name = "lblAviso"}
            Dim transparente As New Label With {.Name = "Xtexto", .BackColor = Color.Transparent}
            Dim lista As New ListBox, grade As New DataGridView
            Dim botao As New PN_BotaoFlat
            botao.FlatAppearance.BorderSize = 1
            Dim barra As New Panel With {.Name = "barTitulo"}
            Dim titulo As New Label With {.Name = "lblTitulo", .BackColor = Color.White}
            Dim grupo As New GroupBox, tab As New TabControl, pagina As New TabPage
            Dim lblPagina As New Label With {.Name = "lblPagina"}
            barra.Controls.Add(titulo)
            pagina.Controls.Add(lblPagina)
            tab.TabPages.Add(pagina)
            f.Controls.AddRange({lbl, transparente, lista, grade, botao, barra, grupo, tab})
            ' At position 0, the asserts tie the palette rows to controls as follows. Row 50
            ' colours the form, list box and tab page backgrounds. Row 90 colours labels, the grid
            ' background and the button. Row 0 colours the grid headers and the barTitulo panel.
            ' Row 85 colours the text of the transparent label and the group box. The label inside
            ' barTitulo keeps its own White.
            FuncoesForm.Skin_Form(f, 0)
            Assert.Equal(fundo.ToArgb(), f.BackColor.ToArgb())
            Assert.Equal(menu.ToArgb(), lbl.BackColor.ToArgb())
            Assert.Equal(fonte.ToArgb(), transparente.ForeColor.ToArgb())
            Assert.Equal(fundo.ToArgb(), lista.BackColor.ToArgb())
            Assert.Equal(menu.ToArgb(), grade.BackgroundColor.ToArgb())
            Assert.Equal(campos.ToArgb(), grade.ColumnHeadersDefaultCellStyle.BackColor.ToArgb())
            Assert.Equal(menu.ToArgb(), botao.BackColor.ToArgb())
            Assert.Equal(campos.ToArgb(), barra.BackColor.ToArgb())
            Assert.Equal(Color.White.ToArgb(), titulo.BackColor.ToArgb())
            Assert.Equal(fonte.ToArgb(), grupo.ForeColor.ToArgb())
            Assert.Equal(fundo.ToArgb(), pagina.BackColor.ToArgb())
            Assert.Equal(menu.ToArgb(), lblPagina.BackColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Sub Skin_Form_volta_a_coluna_0_quando_a_posicao_chega_a_largura()
        Dim arquivo = Path.Combine(AFuncoes.App_Path(), "Skin", "001.bmp")
        ' The test overwrites the shared palette file, so the original bytes are kept here and
        ' written back in Finally.
        Dim original = IO.File.ReadAllBytes(arquivo)
        Try
            ' Position 1 reads column 46, the width of this palette: column 0 must stand in for it.
            Using paleta = Cor(Color.Blue, 46, 91), g = Graphics.FromImage(paleta)
                g.FillRectangle(Brushes.Red, 0, 0, 1, 91)
                paleta.Save(arquivo, Imaging.ImageFormat.Bmp)
            End Using
            Using f As New Form
                Dim painel As New Panel, lblPainel As New Label With {.Name = "lblPainel"}
                painel.Controls.Add(lblPainel)
                f.Controls.Add(painel)
                ' With the palette wrapped to column 0, both the form background and the label
                ' inside the plain panel come out red.
                FuncoesForm.Skin_Form(f, 1)
                Assert.Equal(Color.Red.ToArgb(), f.BackColor.ToArgb())
                Assert.Equal(Color.Red.ToArgb(), lblPainel.BackColor.ToArgb())
            End Using
        Finally
            IO.File.WriteAllBytes(arquivo, original)
        End Try
    End Sub

    <Fact>
    Sub PN_BotaoFlat_troca_a_imagem_e_passa_o_foco()
        Using f As New Form
            Dim botao As New PN_BotaoFlat With {.Size = New Size(100, 40), .BackColor = Color.Transparent,
                                                .PN_ImageOn = Cor(Color.Red, 10, 10), .PN_ImageOff = Cor(Color.Blue, 10, 10)}
            ' With a zero border, the hover image is scaled to the button's size less 2 pixels
            ' each way: 100x40 gives 98x38.
            botao.FlatAppearance.BorderSize = 0
            Dim texto As New TextBox With {.Top = 50}
            f.Controls.AddRange({botao, texto})
            f.Show()
            Dispara(botao, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
            Assert.Equal(New Size(98, 38), botao.Image.Size)
            Dim anterior = botao.Image
            ' A second move replaces the image and disposes the previous bitmap. Reading Width on
            ' a disposed image throws ArgumentException.
            Dispara(botao, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 6, 5, 0))
            Assert.Throws(Of ArgumentException)(Function() anterior.Width)
            Assert.Equal(Color.Red.ToArgb(), Centro(botao.Image).ToArgb())
            ' Leaving the button shows the off image, blue.
            Dispara(botao, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(Color.Blue.ToArgb(), Centro(botao.Image).ToArgb())
            ' Resizing rescales the shown image the same way: 60x30 gives 58x28.
            botao.Size = New Size(60, 30)
            Assert.Equal(New Size(58, 28), botao.Image.Size)
            ' With a border of 1 and an image set directly, hovering swaps in the red on image but
            ' keeps the 20x20 size. A later resize leaves that size as well.
            botao.FlatAppearance.BorderSize = 1
            botao.Image = Cor(Color.Blue, 20, 20)
            Dispara(botao, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
            Assert.Equal(New Size(20, 20), botao.Image.Size)
            Assert.Equal(Color.Red.ToArgb(), Centro(botao.Image).ToArgb())
            botao.Size = New Size(80, 30)
            Assert.Equal(New Size(20, 20), botao.Image.Size)
            ' The button passes focus on: after OnGotFocus it is not focused, and the text box
            ' after it becomes the active control.
            Dispara(botao, "OnGotFocus", EventArgs.Empty)
            Assert.False(botao.Focused)
            Assert.Same(texto, f.ActiveControl)
        End Using
    End Sub

    <Fact>
    Sub PN_Picture_segue_marca_habilitacao_e_mouse()
        Using f As New Form
            Dim ligado = Cor(Color.Red, 8, 8), desligado = Cor(Color.Blue, 8, 8), inativo = Cor(Color.Gray, 8, 8)
            Dim p As New PN_Picture With {.PN_ImageOn = ligado, .PN_ImageOff = desligado, .PN_ImageDisabled = inativo}
            Dim antes As New TextBox, depois As New TextBox With {.Top = 50}
            f.Controls.AddRange({antes, p, depois})
            f.Show()
            ' The form starts on its first control. The picture's OnGotFocus then sends focus on
            ' to the next text box, depois.
            Assert.Same(antes, f.ActiveControl)
            Dispara(p, "OnGotFocus", EventArgs.Empty)
            Assert.Same(depois, f.ActiveControl)
            ' Checking shows the on image as a different object from ligado, so the bitmap passed
            ' in is not the one displayed.
            p.PN_Checked = True
            Assert.NotSame(ligado, p.Image)
            Assert.Equal(Color.Red.ToArgb(), Centro(p.Image).ToArgb())
            ' While checked, leaving with the mouse keeps the on image.
            Dispara(p, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(Color.Red.ToArgb(), Centro(p.Image).ToArgb())
            ' After a resize the asserts expect the off image (blue), even though PN_Checked is
            ' still True.
            p.Size = New Size(30, 30)
            Assert.Equal(Color.Blue.ToArgb(), Centro(p.Image).ToArgb())
            p.PN_Checked = False
            Dim anterior = p.Image
            ' Unchecked, a mouse move swaps in the on image and disposes the one shown before.
            Dispara(p, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0))
            Assert.Throws(Of ArgumentException)(Function() anterior.Width)
            Assert.Equal(Color.Red.ToArgb(), Centro(p.Image).ToArgb())
            Dispara(p, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(Color.Blue.ToArgb(), Centro(p.Image).ToArgb())
            ' Disabling shows the gray disabled image, and mouse moves no longer change it.
            ' Enabling again returns to the off image.
            p.Enabled = False
            Assert.Equal(Color.Gray.ToArgb(), Centro(p.Image).ToArgb())
            Dispara(p, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0))
            Assert.Equal(Color.Gray.ToArgb(), Centro(p.Image).ToArgb())
            p.Enabled = True
            Assert.Equal(Color.Blue.ToArgb(), Centro(p.Image).ToArgb())
            Assert.False(p.Focused)
            ' A click makes the picture's first child control visible and active. DoEvents lets
            ' queued window messages run before the check.
            Dispara(p, "OnClick", EventArgs.Empty)
            Application.DoEvents()
            Assert.True(p.Controls(0).Visible)
            Assert.Same(p.Controls(0), f.ActiveControl)
        End Using
    End Sub

    <Fact>
    Sub PN_Tab_esconde_abas_e_alarga_a_area_das_paginas()
        Using t As New PN_Tab With {.Bounds = New Rectangle(10, 20, 200, 100), .Margin = New Padding(3)}
            ' A new PN_Tab puts its tabs at the bottom. Hiding the tabs sets ItemSize to 1x1, and
            ' showing them sets 20x20.
            Assert.Equal(TabAlignment.Bottom, t.Alignment)
            t.PN_MostraAbas = False
            Assert.Equal(New Size(1, 1), t.ItemSize)
            t.PN_MostraAbas = True
            Assert.Equal(New Size(20, 20), t.ItemSize)
            ' Allocates 16 unmanaged bytes, room for the four 32-bit integers of the rectangle
            ' that WndProc reads and rewrites in place.
            Dim r = Runtime.InteropServices.Marshal.AllocHGlobal(16)
            Dim ajusta = Function() As Integer()
                             ' The rectangle asked for, in the control's own coordinates.
                             For i = 0 To 3
                                 Runtime.InteropServices.Marshal.WriteInt32(r, i * 4, {0, 0, 200, 100}(i))
                             Next
                             ' Reading t.Handle creates the window if needed. The message &H1328
                             ' carries the rectangle's address as LParam, and the four integers
                             ' are read back after WndProc returns.
                             Dispara(t, "WndProc", Message.Create(t.Handle, &H1328, IntPtr.Zero, r))
                             Return Enumerable.Range(0, 4).Select(Function(i) Runtime.InteropServices.Marshal.ReadInt32(r, i * 4)).ToArray()
                         End Function
            Try
                ' With the tabs shown, the rectangle comes back unchanged.
                Assert.Equal({0, 0, 200, 100}, ajusta())
                t.PN_MostraAbas = False
                ' With the tabs hidden, the rectangle grows by the 3-pixel margin plus 1 left, 5
                ' top, 1 right and 2 bottom, giving {-4, -8, 204, 105}.
                Assert.Equal({0 - 3 - 1, 0 - 3 - 5, 200 + 3 + 1, 100 + 3 + 2}, ajusta())
            Finally
                ' Memory from AllocHGlobal is not collected, so it is freed in Finally even when
                ' an assert fails.
                Runtime.InteropServices.Marshal.FreeHGlobal(r)
            End Try
        End Using
    End Sub

End Class
