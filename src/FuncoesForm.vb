''' <summary>
''' Clears and recolours the controls of a Windows Forms window, walking into nested containers.
''' LimpaForm scans the window's own controls by index and hands each TabControl, GroupBox and Panel
''' to Limpa_Form_Tab, Limpa_Form_Grp or Limpa_Form_Pnl, which call one another recursively for
''' deeper nesting. Skin_Form has the same shape with Skin_FormTab, Skin_FormG and Skin_FormP. It
''' takes four colours from one column of the bitmap Skin\001.bmp under App_Path() and applies them
''' by control type and name. The column is chosen by varPosicao, and every skin method re-reads the
''' bitmap itself, so the only state they share is the window's BackColor, which each of them
''' rewrites.
''' </summary>
Module FuncoesForm
    ''' <summary>
    ''' Empties the entry controls on a window and recurses into tab controls, group boxes and
    ''' panels. varTexts, varLabels, varComboBox and varGrids gate their kinds of control at window
    ''' level only, and nested containers are always cleared in full.
    ''' </summary>
    Public Sub LimpaForm(ByRef varForm As Form, Optional ByVal varTexts As Boolean = True, _
                         Optional ByVal varLabels As Boolean = True, Optional ByVal varComboBox As Boolean = True, _
                         Optional ByVal varGrids As Boolean = True)
        ' Walks the window's direct children by index. Setting Text, SelectedIndex or DataSource
        ' does not add or remove controls, so Controls.Count stays valid for the whole loop. Each
        ' If is tested on its own, so a control that matches several checks gets every matching
        ' action.
        Dim i As Integer
        For i = 0 To varForm.Controls.Count - 1
            ' MaskedTextBox does not derive from TextBox, which is why it has its own test below.
            ' Both are skipped when varTexts is False.
            If TypeOf (varForm.Controls(i)) Is TextBox And varTexts = True Then
                varForm.Controls(i).Text = ""
            End If
            If TypeOf (varForm.Controls(i)) Is MaskedTextBox And varTexts = True Then
                varForm.Controls(i).Text = ""
            End If
            If TypeOf (varForm.Controls(i)) Is Label And varLabels = True Then
                ' LSet(Name, 1) yields exactly the first character, padded with a space when the
                ' name is empty. So an unnamed label is cleared, while a label named, say, LTitulo
                ' keeps its text. Derived labels such as LinkLabel also pass the TypeOf test.
                If LSet(varForm.Controls(i).Name, 1) <> "L" Then
                    varForm.Controls(i).Text = ""
                End If
            End If
            If TypeOf (varForm.Controls(i)) Is ComboBox And varComboBox = True Then
                Dim wComboBox As ComboBox
                wComboBox = varForm.Controls(i)
                ' An index of -1 leaves no item selected; the Items list itself is kept.
                wComboBox.SelectedIndex = -1
            End If
            If TypeOf (varForm.Controls(i)) Is DataGridView And varGrids = True Then
                Dim wGridView As DataGridView
                wGridView = varForm.Controls(i)
                ' An unbound grid owns its rows and can clear them directly, whereas Rows.Clear on
                ' a data-bound grid raises InvalidOperationException. For a bound grid the rows
                ' are dropped by detaching the DataSource, and the source object itself is not
                ' modified.
                If IsNothing(wGridView.DataSource) Then
                    wGridView.Rows.Clear()
                Else
                    wGridView.DataSource = Nothing
                    wGridView.Refresh()
                End If
            End If
            If TypeOf (varForm.Controls(i)) Is TabControl Then
                Dim wTab As TabControl
                wTab = varForm.Controls(i)
                ' The TabControl itself has no text to clear; Limpa_Form_Tab reaches the controls
                ' on each of its pages.
                Limpa_Form_Tab(wTab)
            End If
            If TypeOf (varForm.Controls(i)) Is GroupBox Then
                Dim wGrp As GroupBox = varForm.Controls(i)
                Limpa_Form_Grp(wGrp)
            End If
            ' FlowLayoutPanel and TableLayoutPanel derive from Panel and are recursed here too.
            ' The check for the two bar panels by name happens inside Limpa_Form_Pnl, not here.
            If TypeOf (varForm.Controls(i)) Is Panel Then
                Dim wPnl As Panel = varForm.Controls(i)
                Limpa_Form_Pnl(wPnl)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Clears the controls placed on every page of varTab, including pages not currently shown. It
    ''' applies every kind of clearing regardless of the flags given to LimpaForm, and recurses
    ''' through Limpa_Form_Tab, Limpa_Form_Grp and Limpa_Form_Pnl for containers found on a page.
    ''' </summary>
    Private Sub Limpa_Form_Tab(ByRef varTab As TabControl)
        Dim wContainer As System.Windows.Forms.TabControl.ControlCollection = varTab.Controls
        ' A TabControl's Controls collection holds its TabPage objects, so this outer loop runs
        ' once per page and the inner loop visits that page's direct children.
        For Each varTabPage As System.Windows.Forms.Control In wContainer
            ' c has no declared type here, so Text and Name are resolved by late binding at run
            ' time, which needs Option Strict Off.
            For Each c In varTabPage.Controls
                If TypeOf (c) Is TextBox Then
                    c.Text = ""
                End If
                If TypeOf (c) Is MaskedTextBox Then
                    c.Text = ""
                End If
                If TypeOf (c) Is Label Then
                    If LSet(c.Name, 1) <> "L" Then
                        c.Text = ""
                    End If
                End If
                If TypeOf (c) Is ComboBox Then
                    Dim varCom As ComboBox = c
                    varCom.SelectedIndex = -1
                End If
                If TypeOf (c) Is DataGridView Then
                    Dim varDg As DataGridView = c
                    If IsNothing(varDg.DataSource) Then
                        ' A failure in Rows.Clear is swallowed, and Continue For moves to the next
                        ' control on the same page, skipping the remaining checks for this grid
                        ' only; the outer page loop carries on. The group and panel routines have
                        ' no such Try, so the same exception there propagates out of LimpaForm.
                        Try
                            varDg.Rows.Clear()
                        Catch EX As Exception
                            Continue For
                        End Try
                    Else
                        varDg.DataSource = Nothing
                        varDg.Refresh()
                    End If
                End If
                ' Nested tab controls recurse to any depth. The assignment back to c after each
                ' recursive call does not change which control the loop visits next.
                If TypeOf (c) Is TabControl Then
                    Dim varTabC As TabControl = c
                    Limpa_Form_Tab(varTabC)
                    c = varTabC
                End If
                If TypeOf (c) Is GroupBox Then
                    Dim varGrp As GroupBox = c
                    Limpa_Form_Grp(varGrp)
                    c = varGrp
                End If
                If TypeOf (c) Is Panel Then
                    Dim varPnl As Panel = c
                    Limpa_Form_Pnl(varPnl)
                    c = varPnl
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Clears the direct children of a GroupBox with the same per-type rules as Limpa_Form_Tab,
    ''' with no flag gating, and recurses into nested tab controls, group boxes and panels.
    ''' </summary>
    Private Sub Limpa_Form_Grp(ByRef varGrp As GroupBox)
        Dim wContainer As Control.ControlCollection = varGrp.Controls
        For Each c As Control In wContainer

            If TypeOf (c) Is TextBox Then
                c.Text = ""
            End If
            If TypeOf (c) Is MaskedTextBox Then
                c.Text = ""
            End If
            If TypeOf (c) Is Label Then
                If LSet(c.Name, 1) <> "L" Then
                    c.Text = ""
                End If
            End If
            If TypeOf (c) Is ComboBox Then
                Dim varCom As ComboBox
                varCom = c
                varCom.SelectedIndex = -1
            End If
            If TypeOf (c) Is DataGridView Then
                Dim varDg As DataGridView
                varDg = c
                If IsNothing(varDg.DataSource) Then
                    varDg.Rows.Clear()
                Else
                    varDg.DataSource = Nothing
                    varDg.Refresh()
                End If
            End If
            If TypeOf (c) Is TabControl Then
                Dim varTab As TabControl
                varTab = c
                Limpa_Form_Tab(varTab)
                c = varTab
            End If
            If TypeOf (c) Is GroupBox Then
                Dim varGp As GroupBox
                varGp = c
                Limpa_Form_Grp(varGp)
                c = varGp
            End If
            If TypeOf (c) Is Panel Then
                Dim varPnl As Panel
                varPnl = c
                Limpa_Form_Pnl(varPnl)
                c = varPnl
            End If
        Next c
    End Sub
    Private Sub Limpa_Form_Pnl(ByRef varPanel As Panel)
        ' A panel named barTitulo or barRodape is returned from at once, so nothing inside it is
        ' cleared at any depth. These are the same two names that Skin_Form paints with the row 0
        ' colour.
        If varPanel.Name = "barTitulo" Or varPanel.Name = "barRodape" Then Exit Sub
        Dim wContainer As Control.ControlCollection = varPanel.Controls

        For Each c As Control In wContainer

            If TypeOf (c) Is TextBox Then
                c.Text = ""
            End If
            If TypeOf (c) Is MaskedTextBox Then
                c.Text = ""
            End If
            If TypeOf (c) Is Label Then
                If LSet(c.Name, 1) <> "L" Then
                    c.Text = ""
                End If
            End If
            If TypeOf (c) Is ComboBox Then
                Dim varCom As ComboBox
                varCom = c
                varCom.SelectedIndex = -1
            End If
            If TypeOf (c) Is DataGridView Then
                Dim varDg As DataGridView
                varDg = c
                If IsNothing(varDg.DataSource) Then
                    varDg.Rows.Clear()
                Else
                    varDg.DataSource = Nothing
                    varDg.Refresh()
                End If
            End If
            If TypeOf (c) Is TabControl Then
                Dim varTab As TabControl
                varTab = c
                Limpa_Form_Tab(varTab)
                c = varTab
            End If
            If TypeOf (c) Is GroupBox Then
                Dim varGrp As GroupBox
                varGrp = c
                Limpa_Form_Grp(varGrp)
                c = varGrp
            End If
            If TypeOf (c) Is Panel Then
                Dim varPnl As Panel
                varPnl = c
                Limpa_Form_Pnl(varPnl)
                c = varPnl
            End If
        Next c
    End Sub
    ''' <summary>
    ''' Recolours varForm from the skin bitmap. It reads four colours from one pixel column and sets
    ''' the window's BackColor, then styles each direct child by type and name. Panels, tab controls
    ''' and group boxes are passed on to Skin_FormP, Skin_FormTab and Skin_FormG. Any exception,
    ''' including a missing or unreadable bitmap, is swallowed and the method returns, leaving
    ''' whatever was already applied in place.
    ''' </summary>
    Public Sub Skin_Form(ByRef varForm As Form, ByVal varPosicao As Integer)
        'Skinar Form
        Try
            Dim varSkin As Bitmap        ' varSkin.XX Tela

            Dim i As Integer
            Dim wMaxEtapa As Long

            Dim varCFr As Integer
            Dim varCFg As Integer
            Dim varCFb As Integer
            Dim varCTr As Integer
            Dim varCTg As Integer
            Dim varCTb As Integer

            Dim varCSBr As Integer
            Dim varCSBg As Integer
            Dim varCSBb As Integer
            Dim varCMenur As Integer
            Dim varCMenug As Integer
            Dim varCMenub As Integer


            Dim varEtapa As Long

            ' Each varPosicao selects one column, the columns 41 pixels apart starting at 5:
            ' position 0 reads column 5, and position 2 reads column 87.
            varEtapa = 41 * varPosicao + 5

            ' App_Path() supplies the folder. If the file cannot be opened, the constructor throws
            ' and the Catch returns before any colour changes.
            varSkin = New Bitmap(App_Path() & "\Skin\001.bmp")
            wMaxEtapa = varSkin.Width  ' Pixels de Cores Disponiveis

            ' A column past the right edge falls back to column 0. For a 200-pixel-wide bitmap,
            ' positions 0 to 4 (columns 5 to 169) are used as computed, and position 5 (column
            ' 210) reads column 0. A negative varPosicao gives a negative column that passes this
            ' test, so GetPixel throws and nothing is recoloured.
            If varEtapa >= wMaxEtapa Then
                varEtapa = 0
            End If

            ' Varre campos
            'Cores Textos Normais
            varCTr = varSkin.GetPixel(varEtapa, 50).R
            varCTg = varSkin.GetPixel(varEtapa, 50).G
            varCTb = varSkin.GetPixel(varEtapa, 50).B

            ' The window colour comes from row 50 and is applied before rows 0, 85 and 90 are
            ' read. So a bitmap with 51 to 90 rows still changes the window background before
            ' GetPixel throws and the children are skipped.
            varForm.BackColor = Color.FromArgb(varCTr, varCTg, varCTb)

            'Cor Caixa Dos Campos 
            varCFr = varSkin.GetPixel(varEtapa, 0).R
            varCFg = varSkin.GetPixel(varEtapa, 0).G
            varCFb = varSkin.GetPixel(varEtapa, 0).B

            'Cor Fonte Caixa Dos Campos 
            varCSBr = varSkin.GetPixel(varEtapa, 85).R
            varCSBg = varSkin.GetPixel(varEtapa, 85).G
            varCSBb = varSkin.GetPixel(varEtapa, 85).B

            'Cor Fundo Menu
            varCMenur = varSkin.GetPixel(varEtapa, 90).R
            varCMenug = varSkin.GetPixel(varEtapa, 90).G
            varCMenub = varSkin.GetPixel(varEtapa, 90).B

            ' Dispose releases the image file, which GDI+ keeps open for a file-loaded bitmap's
            ' lifetime. This line is reached only when every read above succeeds.
            varSkin.Dispose()

            'Valida se eh um do Botoes, Campos ou Textos
            For i = 0 To varForm.Controls.Count - 1
                ' Walks the direct children by index, as LimpaForm does. The two bar names receive
                ' the row 0 colour, which is also used for grid column headers, whatever their
                ' control type.
                If varForm.Controls(i).Name = "barTitulo" Then
                    varForm.Controls(i).BackColor = Color.FromArgb(varCFr, varCFg, varCFb)
                End If
                If varForm.Controls(i).Name = "barRodape" Then
                    varForm.Controls(i).BackColor = Color.FromArgb(varCFr, varCFg, varCFb)
                End If

                If TypeOf (varForm.Controls(i)) Is Label Then
                    ' Only labels whose BackColor is exactly Color.Transparent get the row 85 text
                    ' colour; labels with any other background keep their ForeColor.
                    If varForm.Controls(i).BackColor = Color.Transparent Then
                        varForm.Controls(i).ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                    End If
                    ' Labels whose name begins with l also get the row 90 background. At this
                    ' level there is no exception for lblTitulo, unlike in the nested skin
                    ' methods.
                    If LSet(varForm.Controls(i).Name, 1) = "l" Then
                        varForm.Controls(i).BackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    End If
                End If

                If TypeOf (varForm.Controls(i)) Is ListBox Then
                    ' varForm.BackColor was already set to the row 50 colour above, so list boxes
                    ' and tree views take the new window background.
                    varForm.Controls(i).BackColor = varForm.BackColor
                    varForm.Controls(i).ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                End If
                If TypeOf (varForm.Controls(i)) Is TreeView Then
                    varForm.Controls(i).BackColor = varForm.BackColor
                End If
                If TypeOf (varForm.Controls(i)) Is CheckBox Then
                    varForm.Controls(i).ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                End If
                If TypeOf (varForm.Controls(i)) Is RadioButton Then
                    Dim wChk As RadioButton
                    wChk = varForm.Controls(i)
                    ' A transparent radio button stays transparent, and any other background is
                    ' replaced by the window colour. The FlatAppearance colours only show when the
                    ' button's FlatStyle is Flat.
                    If wChk.BackColor <> Color.Transparent Then
                        wChk.BackColor = varForm.BackColor
                    End If
                    wChk.FlatAppearance.CheckedBackColor = varForm.BackColor
                    wChk.FlatAppearance.MouseOverBackColor = varForm.BackColor
                End If
                If TypeOf (varForm.Controls(i)) Is DataGridView Then
                    Dim wGrid As DataGridView
                    wGrid = varForm.Controls(i)
                    wGrid.BackgroundColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    wGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(varCFr, varCFg, varCFb)
                    ' Alternate rows average the row 90 colour with white, and normal rows weight
                    ' it one quarter against 250 for three quarters. With a channel of 100,
                    ' alternate is 177.5 and normal is 212.5; the implicit Double-to-Integer
                    ' conversion rounds halves to even, giving 178 and 212. For channels 0 to 255
                    ' the results stay within 128 to 255 and 188 to 251, so FromArgb always gets a
                    ' valid value.
                    wGrid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 255) / 2, (varCMenug + 255) / 2, (varCMenub + 255) / 2)
                    wGrid.DefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 750) / 4, (varCMenug + 750) / 4, (varCMenub + 750) / 4)
                End If
                If TypeOf (varForm.Controls(i)) Is PN_BotaoFlat Then
                    Dim varbot As PN_BotaoFlat
                    varbot = varForm.Controls(i)
                    ' A bordered button takes the row 90 colour as its background and the window
                    ' colour on mouse-over. A borderless button changes only its text colour, and
                    ' only if its background is transparent, to the window colour. The nested skin
                    ' methods treat bordered buttons differently.
                    If varbot.FlatAppearance.BorderSize > 0 Then
                        varbot.FlatAppearance.MouseOverBackColor = varForm.BackColor
                        varbot.BackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    Else
                        If varbot.BackColor = Color.Transparent Then
                            varbot.ForeColor = varForm.BackColor
                        End If
                    End If
                End If

                If TypeOf (varForm.Controls(i)) Is Panel Then
                    ' Every panel is recursed into, including barTitulo and barRodape, whose
                    ' children are styled here even though Limpa_Form_Pnl never clears them. Each
                    ' nested call reopens the bitmap and rewrites varForm.BackColor with the same
                    ' colour, since varPosicao is passed on unchanged.
                    Skin_FormP(varForm, varPosicao, varForm.Controls(i))
                End If
                If TypeOf (varForm.Controls(i)) Is TabControl Then
                    Skin_FormTab(varForm, varPosicao, varForm.Controls(i))
                End If

                If TypeOf (varForm.Controls(i)) Is GroupBox Then
                    Skin_FormG(varForm, varPosicao, varForm.Controls(i))
                End If
            Next i
        Catch ex As Exception
            ' Errors inside a nested Skin_FormP, Skin_FormTab or Skin_FormG call are caught by
            ' that call, so only a failure in this method's own steps ends the loop early.
            ' Controls visited before it stay recoloured, and the caller is not told.
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Styles the direct children of a panel with Skin_Form's colour rules, then recurses into
    ''' nested containers. It recomputes the colours from varForm and varPosicao rather than
    ''' receiving them, so callers must pass the same position as the top call.
    ''' </summary>
    Private Sub Skin_FormP(ByRef varForm As Form, ByVal varPosicao As Integer, ByRef varPanel As Control)
        Try
            Dim varSkin As Bitmap        ' varSkin.XX Tela

            Dim wMaxEtapa As Long

            Dim varCFr As Integer
            Dim varCFg As Integer
            Dim varCFb As Integer
            Dim varCTr As Integer
            Dim varCTg As Integer
            Dim varCTb As Integer

            Dim varCSBr As Integer
            Dim varCSBg As Integer
            Dim varCSBb As Integer
            Dim varCMenur As Integer
            Dim varCMenug As Integer
            Dim varCMenub As Integer


            Dim varEtapa As Long

            ' Same column choice and fallback as Skin_Form, so every level reads identical colours
            ' for the same varPosicao.
            varEtapa = 41 * varPosicao + 5

            varSkin = New Bitmap(App_Path() & "\Skin\001.bmp")
            wMaxEtapa = varSkin.Width  ' Pixels de Cores Disponiveis

            If varEtapa >= wMaxEtapa Then
                varEtapa = 0
            End If

            ' Varre campos
            'Cores Textos Normais
            varCTr = varSkin.GetPixel(varEtapa, 50).R
            varCTg = varSkin.GetPixel(varEtapa, 50).G
            varCTb = varSkin.GetPixel(varEtapa, 50).B

            varForm.BackColor = Color.FromArgb(varCTr, varCTg, varCTb)

            'Cor Caixa Dos Campos 
            varCFr = varSkin.GetPixel(varEtapa, 0).R
            varCFg = varSkin.GetPixel(varEtapa, 0).G
            varCFb = varSkin.GetPixel(varEtapa, 0).B

            'Cor Fonte Caixa Dos Campos 
            varCSBr = varSkin.GetPixel(varEtapa, 85).R
            varCSBg = varSkin.GetPixel(varEtapa, 85).G
            varCSBb = varSkin.GetPixel(varEtapa, 85).B

            'Cor Fundo Menu
            varCMenur = varSkin.GetPixel(varEtapa, 90).R
            varCMenug = varSkin.GetPixel(varEtapa, 90).G
            varCMenub = varSkin.GetPixel(varEtapa, 90).B

            varSkin.Dispose()

            'Valida se eh um do Botoes, Campos ou Textos
            Dim wContainer As Control.ControlCollection = varPanel.Controls

            ' c has no declared type, so BackColor, ForeColor and Name below are late-bound. The
            ' container checks pass c to parameters typed Control or TabControl, and it is
            ' converted at run time.
            For Each c In wContainer

                If TypeOf (c) Is Label Then
                    If c.BackColor = Color.Transparent Then
                        c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                    End If
                    ' Here the l-prefix background rule skips a label named lblTitulo, which keeps
                    ' its own BackColor.
                    If LSet(c.Name, 1) = "l" And c.Name <> "lblTitulo" Then
                        c.BackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    End If
                End If
                If TypeOf (c) Is ListBox Then
                    c.BackColor = varForm.BackColor
                    c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                End If
                If TypeOf (c) Is TreeView Then
                    c.BackColor = varForm.BackColor
                End If
                If TypeOf (c) Is CheckBox Then
                    c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                End If
                If TypeOf (c) Is RadioButton Then
                    Dim wChk As RadioButton
                    wChk = c
                    If wChk.BackColor <> Color.Transparent Then
                        wChk.BackColor = varForm.BackColor
                    End If
                    wChk.FlatAppearance.CheckedBackColor = varForm.BackColor
                    wChk.FlatAppearance.MouseOverBackColor = varForm.BackColor
                End If
                If TypeOf (c) Is PN_BotaoFlat Then
                    Dim varbot As PN_BotaoFlat
                    varbot = c
                    ' Inside containers a bordered button only gets the row 90 colour on
                    ' mouse-over and keeps its BackColor, unlike at window level. A borderless
                    ' transparent one takes the panel's BackColor as its text colour.
                    If varbot.FlatAppearance.BorderSize > 0 Then
                        varbot.FlatAppearance.MouseOverBackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    Else
                        If varbot.BackColor = Color.Transparent Then
                            varbot.ForeColor = varPanel.BackColor
                        End If
                    End If
                End If
                If TypeOf (c) Is DataGridView Then
                    Dim wGrid As DataGridView
                    wGrid = c
                    wGrid.BackgroundColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    wGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(varCFr, varCFg, varCFb)
                    wGrid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 255) / 2, (varCMenug + 255) / 2, (varCMenub + 255) / 2)
                    wGrid.DefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 750) / 4, (varCMenug + 750) / 4, (varCMenub + 750) / 4)
                End If
                If TypeOf (c) Is Panel Then
                    ' Nested panels recurse to any depth. Each level has its own Try, so an error
                    ' in a child container stops only that container's styling.
                    Skin_FormP(varForm, varPosicao, c)
                End If
                If TypeOf (c) Is TabControl Then
                    Skin_FormTab(varForm, varPosicao, c)
                End If

                If TypeOf (c) Is GroupBox Then
                    Skin_FormG(varForm, varPosicao, c)
                End If
            Next c
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Styles a group box and its direct children with the rules of Skin_FormP. It also sets the
    ''' group box's own ForeColor, which colours its caption, to the row 85 colour.
    ''' </summary>
    Private Sub Skin_FormG(ByRef varForm As Form, ByVal varPosicao As Integer, ByRef varGroup As Control)
        Try
            Dim varSkin As Bitmap        ' varSkin.XX Tela

            Dim wMaxEtapa As Long

            Dim varCFr As Integer
            Dim varCFg As Integer
            Dim varCFb As Integer
            Dim varCTr As Integer
            Dim varCTg As Integer
            Dim varCTb As Integer

            Dim varCSBr As Integer
            Dim varCSBg As Integer
            Dim varCSBb As Integer
            Dim varCMenur As Integer
            Dim varCMenug As Integer
            Dim varCMenub As Integer


            Dim varEtapa As Long

            varEtapa = 41 * varPosicao + 5

            varSkin = New Bitmap(App_Path() & "\Skin\001.bmp")
            wMaxEtapa = varSkin.Width  ' Pixels de Cores Disponiveis

            If varEtapa >= wMaxEtapa Then
                varEtapa = 0
            End If

            ' Varre campos
            'Cores Textos Normais
            varCTr = varSkin.GetPixel(varEtapa, 50).R
            varCTg = varSkin.GetPixel(varEtapa, 50).G
            varCTb = varSkin.GetPixel(varEtapa, 50).B

            varForm.BackColor = Color.FromArgb(varCTr, varCTg, varCTb)

            'Cor Caixa Dos Campos 
            varCFr = varSkin.GetPixel(varEtapa, 0).R
            varCFg = varSkin.GetPixel(varEtapa, 0).G
            varCFb = varSkin.GetPixel(varEtapa, 0).B

            'Cor Fonte Caixa Dos Campos 
            varCSBr = varSkin.GetPixel(varEtapa, 85).R
            varCSBg = varSkin.GetPixel(varEtapa, 85).G
            varCSBb = varSkin.GetPixel(varEtapa, 85).B

            'Cor Fundo Menu
            varCMenur = varSkin.GetPixel(varEtapa, 90).R
            varCMenug = varSkin.GetPixel(varEtapa, 90).G
            varCMenub = varSkin.GetPixel(varEtapa, 90).B

            varSkin.Dispose()

            'Valida se eh um do Botoes, Campos ou Textos
            varGroup.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)

            Dim wContainer As Control.ControlCollection = varGroup.Controls
            For Each c In wContainer
                If TypeOf (c) Is Label Then
                    If c.BackColor = Color.Transparent Then
                        c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                    End If
                    If LSet(c.Name, 1) = "l" And c.Name <> "lblTitulo" Then
                        c.BackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    End If
                End If
                If TypeOf (c) Is ListBox Then
                    c.BackColor = varForm.BackColor
                    c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                End If
                If TypeOf (c) Is TreeView Then
                    c.BackColor = varForm.BackColor
                End If
                If TypeOf (c) Is CheckBox Then
                    c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                End If
                If TypeOf (c) Is RadioButton Then
                    Dim wChk As RadioButton
                    wChk = c
                    If wChk.BackColor <> Color.Transparent Then
                        wChk.BackColor = varForm.BackColor
                    End If
                    wChk.FlatAppearance.CheckedBackColor = varForm.BackColor
                    wChk.FlatAppearance.MouseOverBackColor = varForm.BackColor
                End If
                If TypeOf (c) Is PN_BotaoFlat Then
                    Dim varbot As PN_BotaoFlat
                    varbot = c
                    If varbot.FlatAppearance.BorderSize > 0 Then
                        varbot.FlatAppearance.MouseOverBackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    Else
                        If varbot.BackColor = Color.Transparent Then
                            ' Here the text colour comes from the group box's BackColor, which
                            ' this method does not change.
                            varbot.ForeColor = varGroup.BackColor
                        End If
                    End If
                End If
                If TypeOf (c) Is DataGridView Then
                    Dim wGrid As DataGridView
                    wGrid = c
                    wGrid.BackgroundColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                    wGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(varCFr, varCFg, varCFb)
                    wGrid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 255) / 2, (varCMenug + 255) / 2, (varCMenub + 255) / 2)
                    wGrid.DefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 750) / 4, (varCMenug + 750) / 4, (varCMenub + 750) / 4)
                End If
                If TypeOf (c) Is Panel Then
                    Skin_FormP(varForm, varPosicao, c)
                End If
                If TypeOf (c) Is TabControl Then
                    Skin_FormTab(varForm, varPosicao, c)
                End If

                If TypeOf (c) Is GroupBox Then
                    Skin_FormG(varForm, varPosicao, c)
                End If
            Next
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Styles every page of a tab control, and the controls on each page, with the rules of
    ''' Skin_FormP, recursing into containers found on a page.
    ''' </summary>
    Private Sub Skin_FormTab(ByRef varForm As Form, ByVal varPosicao As Integer, ByRef varTab As TabControl)
        Try
            Dim varSkin As Bitmap        ' varSkin.XX Tela

            Dim wMaxEtapa As Long

            Dim varCFr As Integer
            Dim varCFg As Integer
            Dim varCFb As Integer
            Dim varCTr As Integer
            Dim varCTg As Integer
            Dim varCTb As Integer

            Dim varCSBr As Integer
            Dim varCSBg As Integer
            Dim varCSBb As Integer
            Dim varCMenur As Integer
            Dim varCMenug As Integer
            Dim varCMenub As Integer

            Dim varEtapa As Long

            varEtapa = 41 * varPosicao + 5

            varSkin = New Bitmap(App_Path() & "\Skin\001.bmp")
            wMaxEtapa = varSkin.Width  ' Pixels de Cores Disponiveis

            If varEtapa >= wMaxEtapa Then
                varEtapa = 0
            End If

            ' Varre campos
            'Cores Textos Normais
            varCTr = varSkin.GetPixel(varEtapa, 50).R
            varCTg = varSkin.GetPixel(varEtapa, 50).G
            varCTb = varSkin.GetPixel(varEtapa, 50).B

            varForm.BackColor = Color.FromArgb(varCTr, varCTg, varCTb)

            'Cor Caixa Dos Campos 
            varCFr = varSkin.GetPixel(varEtapa, 0).R
            varCFg = varSkin.GetPixel(varEtapa, 0).G
            varCFb = varSkin.GetPixel(varEtapa, 0).B

            'Cor Fonte Caixa Dos Campos 
            varCSBr = varSkin.GetPixel(varEtapa, 85).R
            varCSBg = varSkin.GetPixel(varEtapa, 85).G
            varCSBb = varSkin.GetPixel(varEtapa, 85).B

            'Cor Fundo Menu
            varCMenur = varSkin.GetPixel(varEtapa, 90).R
            varCMenug = varSkin.GetPixel(varEtapa, 90).G
            varCMenub = varSkin.GetPixel(varEtapa, 90).B

            varSkin.Dispose()

            Dim varTabPage As Control
            Dim c As Control

            For Each varTabPage In varTab.Controls
                ' Each page takes the window's row 50 colour, set just above, so the pages match
                ' the window background.
                varTabPage.BackColor = varForm.BackColor
                For Each c In varTabPage.Controls
                    If TypeOf (c) Is Label Then
                        If c.BackColor = Color.Transparent Then
                            c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                        End If
                        If LSet(c.Name, 1) = "l" And c.Name <> "lblTitulo" Then
                            c.BackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                        End If
                    End If
                    If TypeOf (c) Is ListBox Then
                        c.BackColor = varForm.BackColor
                        c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                    End If
                    If TypeOf (c) Is TreeView Then
                        c.BackColor = varForm.BackColor
                    End If
                    If TypeOf (c) Is CheckBox Then
                        c.ForeColor = Color.FromArgb(varCSBr, varCSBg, varCSBb)
                    End If
                    If TypeOf (c) Is RadioButton Then
                        Dim wChk As RadioButton
                        wChk = c
                        If wChk.BackColor <> Color.Transparent Then
                            wChk.BackColor = varForm.BackColor
                        End If
                        wChk.FlatAppearance.CheckedBackColor = varForm.BackColor
                        wChk.FlatAppearance.MouseOverBackColor = varForm.BackColor
                    End If
                    If TypeOf (c) Is PN_BotaoFlat Then
                        Dim varbot As PN_BotaoFlat
                        varbot = c
                        If varbot.FlatAppearance.BorderSize > 0 Then
                            varbot.FlatAppearance.MouseOverBackColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                        Else
                            If varbot.BackColor = Color.Transparent Then
                                ' The text colour comes from the TabControl's own BackColor, not
                                ' from the page the button sits on, which was just given the
                                ' window colour.
                                varbot.ForeColor = varTab.BackColor
                            End If
                        End If
                    End If
                    If TypeOf (c) Is DataGridView Then
                        Dim wGrid As DataGridView
                        wGrid = c
                        wGrid.BackgroundColor = Color.FromArgb(varCMenur, varCMenug, varCMenub)
                        wGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(varCFr, varCFg, varCFb)
                        wGrid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 255) / 2, (varCMenug + 255) / 2, (varCMenub + 255) / 2)
                        wGrid.DefaultCellStyle.BackColor = Color.FromArgb((varCMenur + 750) / 4, (varCMenug + 750) / 4, (varCMenub + 750) / 4)
                    End If
                    If TypeOf (c) Is Panel Then
                        Skin_FormP(varForm, varPosicao, c)
                    End If
                    If TypeOf (c) Is TabControl Then
                        Skin_FormTab(varForm, varPosicao, c)
                    End If
                    If TypeOf (c) Is GroupBox Then
                        Skin_FormG(varForm, varPosicao, c)
                    End If
                Next
            Next
        Catch EX As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Takes no arguments and only returns 0; it reads and changes nothing.
    ''' </summary>
    Function Tela_to_Picture() As Integer


        Return 0

    End Function


End Module
