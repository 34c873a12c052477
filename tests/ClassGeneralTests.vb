''' <summary>
''' Checks ClassGeneral with xUnit: Encrip and Lb_encri/Lb_desen must restore their input, and
''' ValidaRuc must accept 10- and 13-digit numbers and leave an exact message in sCadena when
''' rejecting.
''' </summary>
Public Class ClassGeneralTests

    <Fact>
    Sub Encrip_CifraYDescifra()
        Dim oGeneral As New ClassGeneral()
        ' Mode "e" is lowercase while decryption uses "D", so Encrip must accept either case and
        ' keep all 16 characters.
        Dim sCifrado As String = oGeneral.Encrip("Hola Mundo ñandú", "e")
        Assert.Equal(16, sCifrado.Length)
        Assert.NotEqual("Hola Mundo ñandú", sCifrado)
        Assert.DoesNotContain("'", sCifrado)
        Assert.Equal("Hola Mundo ñandú", oGeneral.Encrip(sCifrado, "D"))
    End Sub

    <Theory>
    <InlineData("", "Èïìá")>
    <InlineData("S", "áìïÈ")>
    Sub Lb_encri_CodificaYLb_desenDecodifica(sAcc As String, sEsperado As String)
        Dim oGeneral As New ClassGeneral()
        Assert.Equal(sEsperado, oGeneral.Lb_encri("Hola", sAcc))
        Assert.Equal("Hola", oGeneral.Lb_desen(sEsperado, sAcc))
    End Sub

    <Theory>
    <InlineData("1710034065")>
    <InlineData("1710034065 ")>
    <InlineData("1710034065001")>
    <InlineData("1760001630001")>
    <InlineData("1761234564001")>
    <InlineData("1790011674001")>
    Sub ValidaRuc_AceptaCedulaYCadaRuc(sNumero As String)
        Assert.True(New ClassGeneral().ValidaRuc(sNumero))
    End Sub

    <Theory>
    <InlineData("17100340A5", "Cédula/RUC contiene valores no numéricos 17100340A5")>
    <InlineData("2510034065", "Cédula/RUC no corresponde a ninguna Provincia 2510034065")>
    <InlineData("", "Cédula/RUC no corresponde a ninguna Provincia ")>
    <InlineData("17100340651", "Longitud del Número no Corresponde a una Cédula/RUC")>
    <InlineData("1710034066", "Dígito Verificador de Cédula es Incorrecto")>
    <InlineData("1761234565001", "Dígito Verificador de RUC es Incorrecto")>
    <InlineData("1790011675001", "Dígito Verificador de RUC es Incorrecto")>
    <InlineData("1770034065001", "Estructura del RUC es Incorrecto, tercer dígito no corresponde a los permitidos")>
    <InlineData("1780034065001", "Estructura del RUC es Incorrecto, tercer dígito no corresponde a los permitidos")>
    Sub ValidaRuc_RechazaConSuMensaje(sNumero As String, sMensaje As String)
        Dim oGeneral As New ClassGeneral()
        Assert.False(oGeneral.ValidaRuc(sNumero))
        Assert.Equal(sMensaje, oGeneral.sCadena)
    End Sub

    <Fact>
    Sub ValidaRuc_NombraLaParteYCallaConSinMsg()
        Dim oGeneral As New ClassGeneral()
        ' "G" inserts " del Garante" into the message, double space included; a third argument of
        ' True leaves sCadena as it was.
        Assert.False(oGeneral.ValidaRuc("1710034066", "G"))
        Assert.Equal("Dígito Verificador de Cédula  del Garante es Incorrecto", oGeneral.sCadena)
        oGeneral.sCadena = "previo"
        Assert.False(oGeneral.ValidaRuc("1710034066", "G", True))
        Assert.Equal("previo", oGeneral.sCadena)
    End Sub
End Class
