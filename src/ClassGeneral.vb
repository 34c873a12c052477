''' <summary>
''' Provides two text-scrambling schemes and a check-digit validator for 10-digit cédula and
''' 13-digit RUC numbers. Encrip shifts each character's ANSI code by an offset drawn from a
''' reseeded Rnd sequence and then reverses the string; when sProceso is not "E" it applies the
''' inverse steps in the opposite order. Lb_encri and Lb_desen move each code by 128, with optional
''' reversal, and mirror each other when given the same sAcc. ValidaRuc returns only a Boolean and
''' leaves its reason in the shared sCadena field, so callers read sCadena right after a False
''' result.
''' </summary>
Public Class ClassGeneral

    ''' <summary>
    ''' Holds the last error text set by ValidaRuc; it is never cleared on success, so an earlier
    ''' message stays until it is overwritten.
    ''' </summary>
    Public sCadena As String

    ''' <summary>
    ''' Runs once before the first use of the class, so the provider is registered before any Asc or
    ''' Chr call in these methods.
    ''' </summary>
    Shared Sub New()
        '---Chr y Asc usan la página de códigos ANSI (1252), que .NET solo tiene una vez registrada
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
    End Sub

    Function Encrip(ByVal sTexto As String, ByVal sProceso As String) As String
        Dim iPos As Integer
        Dim iLargo As Integer
        Dim sCadenaTmp As String
        Dim sCadenaEnc As String
        Dim iCod As Integer
        Dim iRan As Integer
        Dim iDif As Integer
        iLargo = Len(sTexto)
        ' Rnd with a negative argument reseeds from that argument, so every call restarts the same
        ' sequence; this lets decoding regenerate exactly the offsets used when encoding a string
        ' of the same length.
        Rnd(-1)
        sCadenaTmp = ""
        sCadenaEnc = ""
        If UCase(sProceso) = "E" Then
            For iPos = 1 To iLargo
                iRan = Int(Rnd() * 100)
                ' The offset is the absolute value of iRan - iLargo + iPos; for a 3-character text
                ' and iRan = 40, position 1 gives |40 - 3 + 1| = 38.
                iDif = iRan - iLargo + iPos
                If iDif < 0 Then iDif = iDif * -1
                iCod = Asc(Mid(sTexto, iPos, 1)) + iDif
                ' Codes above 255 wrap down by 255 per step, so 300 becomes 45.
                If iCod > 255 Then
                    iCod = iCod - 255
                    Do Until iCod <= 255
                        iCod = iCod - 255
                    Loop
                End If
                ' An apostrophe (39) is never emitted; it becomes 40, in the decoding branch as
                ' well.
                If iCod = 39 Then iCod = 40
                sCadenaTmp = sCadenaTmp & Chr(iCod)
            Next
            ' The shifted string is emitted reversed, so the last input character comes first.
            For iPos = iLargo To 1 Step -1
                sCadenaEnc = sCadenaEnc & Mid(sCadenaTmp, iPos, 1)
            Next
        Else
            ' Decoding first undoes the reversal so that each character lines up with the same Rnd
            ' draw and position index it had when it was encoded.
            For iPos = iLargo To 1 Step -1
                sCadenaTmp = sCadenaTmp & Mid(sTexto, iPos, 1)
            Next
            For iPos = 1 To iLargo
                iRan = Int(Rnd() * 100)
                iDif = iRan - iLargo + iPos
                If iDif < 0 Then iDif = iDif * -1
                iCod = Asc(Mid(sCadenaTmp, iPos, 1)) - iDif
                ' Negative codes wrap up by 255 per step, mirroring the encoding branch.
                If iCod < 0 Then
                    iCod = iCod + 255
                    Do Until iCod >= 0
                        iCod = iCod + 255
                    Loop
                End If
                If iCod = 39 Then iCod = 40
                sCadenaEnc = sCadenaEnc & Chr(iCod)
            Next
        End If
        Return sCadenaEnc
    End Function

    ''' <summary>
    ''' Any non-empty sAcc reverses the text first; each code then moves by 128 in whichever
    ''' direction keeps it within 0-255, so "A" (65) becomes Chr(193) and Chr(193) becomes "A".
    ''' Applying it twice with an empty sAcc therefore returns the input.
    ''' </summary>
    Function Lb_encri(ByVal sTexto As String, ByVal sAcc As String) As String
        Dim I As Integer
        Dim iLargo As Integer
        Dim sCadenaTmp As String
        Dim sCadenaTmp2 As String
        iLargo = Len(sTexto)
        sCadenaTmp = ""
        sCadenaTmp2 = ""
        If sAcc <> "" Then
            For I = iLargo To 1 Step -1
                sCadenaTmp2 = sCadenaTmp2 & Mid(sTexto, I, 1)
            Next
        Else
            sCadenaTmp2 = sTexto
        End If
        For I = 1 To iLargo
            If Asc(Mid(sCadenaTmp2, I, 1)) > 127 Then
                sCadenaTmp = sCadenaTmp & Chr(Asc(Mid(sCadenaTmp2, I, 1)) - 128)
            Else
                sCadenaTmp = sCadenaTmp & Chr(Asc(Mid(sCadenaTmp2, I, 1)) + 128)
            End If
        Next
        Return sCadenaTmp
    End Function

    ''' <summary>
    ''' Undoes Lb_encri for the same sAcc: the 128 shift runs first and the optional reversal
    ''' second, the opposite order of Lb_encri's steps.
    ''' </summary>
    Function Lb_desen(ByVal sTexto As String, ByVal sAcc As String) As String
        Dim I As Integer
        Dim iLargo As Integer
        Dim sCadenaTmp As String
        Dim sCadenaTmp2 As String
        iLargo = Len(sTexto)
        sCadenaTmp = ""
        sCadenaTmp2 = ""
        For I = 1 To iLargo
            If Asc(Mid(sTexto, I, 1)) > 127 Then
                sCadenaTmp = sCadenaTmp & Chr(Asc(Mid(sTexto, I, 1)) - 128)
            Else
                sCadenaTmp = sCadenaTmp & Chr(Asc(Mid(sTexto, I, 1)) + 128)
            End If
        Next
        If sAcc <> "" Then
            For I = iLargo To 1 Step -1
                sCadenaTmp2 = sCadenaTmp2 & Mid(sCadenaTmp, I, 1)
            Next
            sCadenaTmp = sCadenaTmp2
        End If
        Return sCadenaTmp
    End Function


    ''' <summary>
    ''' Returns True only when the number passes every check; on any failure it returns False and,
    ''' unless bSinMsg is True, stores the reason in sCadena, with sTipo choosing which party the
    ''' message names.
    ''' </summary>
    Function ValidaRuc(ByVal sNumero As String, Optional ByVal sTipo As String = "", Optional ByVal bSinMsg As Boolean = False) As Boolean
        Try
            Dim sLetraRuc As String
            Dim iMulLet As Integer
            Dim i As Integer
            Dim sMsgComp As String = ""
            If Trim(sTipo) <> "" Then
                Select Case sTipo
                    Case "C"
                        sMsgComp = " del Cliente "
                    Case "CM"
                        sMsgComp = " del Cliente Matriz "
                    Case "E"
                        sMsgComp = " del(a) Conyuge "
                    Case "R"
                        sMsgComp = " del Representante "
                    Case "G"
                        sMsgComp = " del Garante "
                    Case "D"
                        sMsgComp = " del CoDeudor "
                    Case "P"
                        sMsgComp = " del Proveedor "
                    Case "PM"
                        sMsgComp = " del Proveedor Matriz "
                    Case "PA"
                        sMsgComp = " del Paciente "
                    Case "M"
                        sMsgComp = " del Médico "
                    Case "I"
                        sMsgComp = " del Integrador "
                    Case Else
                        sMsgComp = ""
                End Select
            End If
            Dim iTmp As Integer, iNumTmp As Integer, iTmp2 As Integer, iMulTmp As Integer, iModulo As Integer
            Dim iDigito As Integer, iDigCalculado As Integer, sLetraTmp As String
            iTmp = 10
            ValidaRuc = False
            '---Que todos los Caracteres sean Numericos ---------------------------------
            For i = 1 To Len(Trim(sNumero))
                sLetraTmp = Mid(sNumero, i, 1)
                ' Only digits pass this test; an empty or all-blank sNumero skips the loop and
                ' then fails at the province test, because Val of an empty prefix is 0.
                If InStr("0123456789", sLetraTmp) = 0 Then
                    If Not bSinMsg Then sCadena = "Cédula/RUC contiene valores no numéricos " & sNumero
                    Exit Function
                End If
            Next
            i = 0
            sLetraTmp = ""
            '-------Provincias -----------------------------------------------------
            i = Val(Mid(sNumero, 1, 2))
            If i > 24 Or i < 1 Then
                If Not bSinMsg Then sCadena = "Cédula/RUC no corresponde a ninguna Provincia " & sNumero
                Return False
            End If
            i = 0
            If Len(Trim(sNumero)) <> 10 And Len(Trim(sNumero)) <> 13 Then
                If Not bSinMsg Then sCadena = "Longitud del Número no Corresponde a una Cédula/RUC" & sMsgComp
                Return False
            End If
            ' For a 10-digit cédula this is the check digit; the 13-digit branch replaces it with
            ' the digit at position 9 or 10.
            iDigito = Int(Microsoft.VisualBasic.Right(Trim(sNumero), 1))
            If Len(Trim(sNumero)) = 10 Then
                '-----Cedula Normal
                sLetraRuc = "212121212"  '---para Cedulas
                ' The weights 2,1,2,1… multiply the first nine digits, and a product of 10 or more
                ' is reduced by 9 (its digit sum). A total of 25 gives 25 Mod 10 = 5 and an
                ' expected digit of 10 - 5 = 5, while a multiple of 10 expects 0.
                For i = 1 To 9
                    iNumTmp = CInt(Mid(sNumero, i, 1))
                    iTmp2 = CInt(Mid(sLetraRuc, i, 1))
                    iMulTmp = iNumTmp * iTmp2
                    If iMulTmp >= 10 Then iMulTmp = iMulTmp - 9
                    iMulLet = iMulLet + iMulTmp
                Next i
                iModulo = iMulLet Mod iTmp
                iDigCalculado = 0
                If iModulo > 0 Then iDigCalculado = iTmp - iModulo
                If iDigCalculado <> iDigito Then
                    If Not bSinMsg Then sCadena = "Dígito Verificador de Cédula " & sMsgComp & "es Incorrecto"
                    Return False
                End If
            Else
                '-----Cedula no Corresponde ----------------------------------------
                Dim iTerDig As Integer, bRucPub As Boolean
                iTerDig = Val(Mid(sNumero, 3, 1))
                ' A third digit of 7 or 8 is rejected outright; a 6 is first tried under the
                ' public-sector layout.
                If iTerDig = 7 Or iTerDig = 8 Then
                    If Not bSinMsg Then sCadena = "Estructura del RUC " & sMsgComp & "es Incorrecto, tercer dígito no corresponde a los permitidos"
                    Return False
                End If
                bRucPub = False
                If iTerDig = 6 Then bRucPub = True
1:
                ' The GoTo 1 retry re-enters here, so the weights, the modulus and the check-digit
                ' position are all reset for each attempt.
                Select Case iTerDig
                    Case 9   '-----RUC Normal
                        sLetraRuc = "432765432"
                        iTmp = 11
                        iDigito = Int(Mid(sNumero, 10, 1))
                    Case 6   '----RUC de Publicas
                        If bRucPub Then
                            ' The ninth weight is 0, so the ninth digit serves only as the check
                            ' digit.
                            sLetraRuc = "327654320"
                            iTmp = 11
                            iDigito = Int(Mid(sNumero, 9, 1))
                        Else
                            sLetraRuc = "212121212"  '----RUC de Naturales o Extranjeros
                            iTmp = 10
                            iDigito = Int(Mid(sNumero, 10, 1))
                        End If
                    Case Else
                        sLetraRuc = "212121212"
                        iTmp = 10
                        iDigito = Int(Mid(sNumero, 10, 1))
                End Select
                iDigCalculado = 0
                ' The sum is cleared here because a retry reaches this point with the previous
                ' attempt's total still in iMulLet.
                iMulLet = 0
                For i = 1 To 9
                    iNumTmp = CInt(Mid(sNumero, i, 1))
                    iTmp2 = CInt(Mid(sLetraRuc, i, 1))
                    iMulTmp = iNumTmp * iTmp2
                    ' Digit-sum reduction applies only to the modulus-10 layouts (third digit 0 to
                    ' 6 when not treated as public); the modulus-11 layouts add the raw products.
                    If iTerDig <= 6 And Not bRucPub Then
                        If iMulTmp >= 10 Then iMulTmp = iMulTmp - 9
                    End If
                    iMulLet = iMulLet + iMulTmp
                Next i
                ' With modulus 11, a total of 95 leaves 7 and expects 4; a remainder of 1 yields
                ' 10, which no single digit can match.
                iModulo = iMulLet Mod iTmp
                iDigCalculado = 0
                If iModulo > 0 Then iDigCalculado = iTmp - iModulo
                If iDigCalculado <> iDigito Then
                    ' A failed public-sector check is retried once under the 212121212 rule;
                    ' because bRucPub is now False, a second failure falls through to the error
                    ' message.
                    If iTerDig = 6 And bRucPub = True Then
                        bRucPub = False
                        GoTo 1
                    Else
                        If Not bSinMsg Then sCadena = "Dígito Verificador de RUC " & sMsgComp & "es Incorrecto"
                        Exit Function
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' The exception message is stored even when bSinMsg is True.
            sCadena = ex.Message
            Return False
        End Try
    End Function
End Class
