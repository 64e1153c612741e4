Public Class ModeloTests

    <Fact>
    Sub Numero_Extenso_Moeda_cobre_reais_e_centavos()
        Assert.Equal("UM REAL", AFuncoes.Numero_Extenso_Moeda(1))
        Assert.Equal("UM CENTAVO", AFuncoes.Numero_Extenso_Moeda(0.01))
        Assert.Equal("VINTE E NOVE CENTAVOS", AFuncoes.Numero_Extenso_Moeda(0.29))
        Assert.Equal("CEM REAIS", AFuncoes.Numero_Extenso_Moeda(100))
        Assert.Equal("MIL E UM REAIS, CINQUENTA CENTAVOS", AFuncoes.Numero_Extenso_Moeda(1001.5))
        Assert.Equal("UM MILHÃO REAIS", AFuncoes.Numero_Extenso_Moeda(1000000))
    End Sub

End Class
