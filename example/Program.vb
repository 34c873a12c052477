''' <summary>
''' Round-trips the first command-line argument through Encrip (mode "E", then "D") and through
''' Lb_encri/Lb_desen with "S", printing each encoded form beside its decoding. It then checks every
''' later argument with ValidaRuc and prints the sCadena message when one fails.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim oGeneral As New ClassGeneral()
        Dim sTexto As String = args(0)
        Dim sCifrado As String = oGeneral.Encrip(sTexto, "E")
        Console.WriteLine("Encrip: " & sCifrado & " -> " & oGeneral.Encrip(sCifrado, "D"))
        Dim sCodificado As String = oGeneral.Lb_encri(sTexto, "S")
        Console.WriteLine("Lb_encri: " & sCodificado & " -> " & oGeneral.Lb_desen(sCodificado, "S"))
        For Each sNumero As String In args.Skip(1)
            Dim bValido As Boolean = oGeneral.ValidaRuc(sNumero)
            Console.WriteLine("ValidaRuc(" & sNumero & "): " & bValido & If(bValido, "", " " & oGeneral.sCadena))
        Next
    End Sub
End Module
