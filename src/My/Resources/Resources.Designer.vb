Namespace My.Resources
    
    '''<summary>
    '''  Uma classe de recurso de tipo de alta segurança, para pesquisar cadeias de caracteres localizadas etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Retorna a instância de ResourceManager armazenada em cache usada por essa classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZendaRia.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Substitui a propriedade CurrentUICulture do thread atual para todas as
        '''  pesquisas de recursos que usam essa classe de recurso de tipo de alta segurança.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Consulta um recurso localizado do tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _on() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("on", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Add_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Alerta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Alerta", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property alerta_c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("alerta-c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property anular_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("anular_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property anular_v() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("anular_v", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arquivo_pdf() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arquivo_pdf", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arquivo_txt_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arquivo_txt_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arquivo_txt_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arquivo_txt_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arquivo_txt_p1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arquivo_txt_p1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arquivo_xml() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arquivo_xml", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arvore_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arvore_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arvore_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arvore_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property atualizar_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("atualizar_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property atualizar_lr() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("atualizar_lr", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property atualizar_vd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("atualizar_vd", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bateria_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bateria_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bateria_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bateria_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Bolo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bolo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bolo_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bolo_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property botaoAz() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("botaoAz", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property botaoCz() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("botaoCz", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property botaoL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("botaoL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Brilho() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Brilho", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Brilho1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Brilho1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btbold() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("btbold", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btClear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("btClear", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btTam1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("btTam1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btTam2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("btTam2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Caixa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Caixa", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property caixa_v() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("caixa_v", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calculadora_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calculadora_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calculadora_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calculadora_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Calendario() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calendario", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calendario_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendario_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Caminhao() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Caminhao", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cancelar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancelar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cancelar_L() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancelar_L", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cartaocredito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cartaocredito", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Check_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Check_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Check_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Check_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check2_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check2_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property check2_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("check2_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cheque_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cheque_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clientec() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clientec", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Clientes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Clientes", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property color() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("color", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property colorB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("colorB", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property colorBlack() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("colorBlack", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property colorG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("colorG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property computador_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("computador_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Config_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Config_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Config_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Config_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Contabilidade_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Contabilidade_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Contabilidade_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Contabilidade_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cusco() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cusco", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property desfazer_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("desfazer_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property desfazer_c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("desfazer_c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Dica() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Dica", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Diferente_l() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Diferente_l", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Diferente_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Diferente_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Down_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Down_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Down_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Down_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property duplicar_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("duplicar_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property duplicar_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("duplicar_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Editar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Editar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property editar_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("editar_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property email_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("email_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property email_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("email_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property etiquetap_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("etiquetap_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property etiquetap_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("etiquetap_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ew() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ew", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Excluir() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excluir", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Excluir_V() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excluir_V", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Export_a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Export_a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Export_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Export_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property familia_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("familia_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property familia_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("familia_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Faturamento() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Faturamento", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property faturamento_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("faturamento_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Fechar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Fechar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Fechar_Verm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Fechar_Verm", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Feliz_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Feliz_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Feliz_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Feliz_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filtro_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("filtro_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filtro_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("filtro_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folder_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Folder_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folder_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Folder_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Foto_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Foto_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Foto_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Foto_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property grade_a() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grade_a", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property grade_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grade_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grafico() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grafico", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Gravar_V() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Gravar_V", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grupo_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grupo_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grupo_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grupo_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property grupos_z() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grupos_z", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Home() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Home", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Home_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Home-B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Impressora_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Impressora_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Impressora_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Impressora_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property inf() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inf", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Internet_off() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Internet-off", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Internet_ok() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Internet-ok", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KWinfo2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("KWinfo2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KWinfo2mo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("KWinfo2mo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property list_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("list_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property list_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("list_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property localizacao_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("localizacao_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property localizacao_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("localizacao_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Logo__Veltatia_H() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Logo_ Veltatia_H", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Logo__Veltatia_Hb() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Logo_ Veltatia_Hb", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Logo_VeltaTia() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Logo_VeltaTia", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Logo_Splash() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Logo_Splash", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Loja_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Loja_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Loja_L() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Loja_L", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mais_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mais_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mais_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mais_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property maximizar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("maximizar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property maximizar_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("maximizar_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property menos_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menos_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property menos_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("menos_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mini_tela() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mini_tela", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property network_ethernet_disconnected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("network-ethernet-disconnected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NFe_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NFe_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nfe_cancel_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nfe_cancel_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nfe_cancel_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nfe_cancel_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NFe_manif_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NFe_manif_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NFe_manif_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NFe_manif_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NFe_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NFe_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Notas_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Notas_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Notas_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Notas_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property null() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("null", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property off() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("off", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pagar_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Pagar_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pagar_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Pagar_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pare_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pare_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pare_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pare_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property percentual_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("percentual_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pixel_preto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pixel_preto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PNIConA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PNIConA", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VeltaTia_Icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VeltaTia_Icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VeltaTia_Principal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VeltaTia_Principal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property procura() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procura", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property procura_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("procura_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProdSite_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProdSite_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProdSite_C() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProdSite_C", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property produto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("produto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property produto_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("produto_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property produtos_z() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("produtos_z", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property promocao_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("promocao_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property promocao_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("promocao_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property quadros() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quadros", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Raio_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Raio_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Raio_L() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Raio_L", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rede() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rede", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Retirada_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Retirada_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ServerP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ServerP", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Seta_Cima_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Seta_Cima_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Seta_Cima_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Seta_Cima_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Seta_D_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Seta_D_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Seta_D_Preta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Seta-D-Preta", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property seta_Down_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seta_Down_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property seta_Down_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seta_Down_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SimpliciaBronze() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SimpliciaBronze", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SimpliciaGold() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SimpliciaGold", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SimpliciaSilver() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SimpliciaSilver", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SistemaInterno() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SistemaInterno", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sped_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sped_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sped_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sped_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Splash_f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Splash_f", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Splash_NFe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Splash_NFe", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TelasAssociadas_B() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TelasAssociadas_B", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TelasAssociadas_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TelasAssociadas_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TemianlP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TemianlP", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Titulo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Titulo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toledo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("toledo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trabalhador_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trabalhador_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trabalhador_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trabalhador_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trabalhador2_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trabalhador2_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trabalhador2_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trabalhador2_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property transfer_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("transfer_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property transfer_c() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("transfer_c", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Transparente() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Transparente", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Triste() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Triste", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property updown_b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("updown_b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property updown_p() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("updown_p", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property youtube() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("youtube", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
