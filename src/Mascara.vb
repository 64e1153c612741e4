' Stand-alone validators live here. One matches an e-mail address against a regular expression.
' The rest recompute the two mod-11 check digits of an 11-digit CPF or a 14-digit CNPJ and compare
' them with the number's last two digits. ValidaCPFCNPJ routes to ValidaCPF or ValidaCNPJ by a
' type string. ValidarCpfX and ValidarCNPJ2 are separate versions with their own input handling.
' On non-digit or short input, ValidaCNPJ reads the bad positions as zeros, while the other digit
' validators throw.
Imports System.Text.RegularExpressions


<CLSCompliantAttribute(False)> Module Mascara
    Public Function ValidarEmail(strEmail As String) As Boolean
        Return Regex.IsMatch(strEmail, "^[-a-z0-9~!$%^&*_=+}{\'?]+(\.[-a-z0-9~!$%^&*_=+}{\'?]+)*@([a-z0-9_][-a-z0-9_]*(\.[-a-z0-9_]+)*\.(aero|arpa|biz|com|coop|edu|gov|info|int|mil|museum|name|net|org|pro|travel|mobi|[a-z][a-z])|([0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}))(:[0-9]{1,5})?(/[-a-z0-9_:\@&?=+,.!/~*\'%$]*)?$", RegexOptions.IgnoreCase)
    End Function
    Public Function ValidaCPFCNPJ(ByVal varNumero As String, ByVal varTipo As String) As Boolean
        ' The type must be exactly "CPF" or "CNPJ", and the comparison is case-sensitive. Any
        ' other value returns False without looking at the number.
        Select Case varTipo
            Case "CPF"
                Return ValidaCPF(varNumero)
            Case "CNPJ"
                Return ValidaCNPJ(varNumero)
            Case Else
                Return False
        End Select
    End Function
    Public Function ValidaCPF(cpf As String) As Boolean
        ' Only surrounding whitespace, dots and dashes are removed. Any other non-digit makes
        ' Integer.Parse throw FormatException, fewer than 11 characters throws
        ' IndexOutOfRangeException, and characters after the eleventh are ignored.
        cpf = cpf.Trim.Replace(".", "").Replace("-", "")

        ' Example 111.444.777-35: weights 10 down to 2 on the first nine digits give 162. Then 162
        ' Mod 11 = 8, so the tenth digit must be 11 - 8 = 3.
        Dim conta1 As Integer = ((Integer.Parse(cpf(0)) * 10) + (Integer.Parse(cpf(1)) * 9) + (Integer.Parse(cpf(2)) * 8) + (Integer.Parse(cpf(3)) * 7) + (Integer.Parse(cpf(4)) * 6) + (Integer.Parse(cpf(5)) * 5) + (Integer.Parse(cpf(6)) * 4) + (Integer.Parse(cpf(7)) * 3) + (Integer.Parse(cpf(8)) * 2))
        Dim resto As Integer = conta1 Mod 11

        ' A remainder of 0 or 1 would give 11 or 10, which are not single digits, so the expected
        ' digit is 0 in that case.
        If (resto < 2) Then
            If (Integer.Parse(cpf(9)) <> 0) Then
                Return False
            End If
        Else
            If (Integer.Parse(cpf(9)) <> (11 - resto)) Then
                Return False
            End If
        End If

        ' The second sum uses weights 11 down to 2 over ten digits, including the first check
        ' digit. For the example the sum is 204, 204 Mod 11 = 6, and the last digit must be 5.
        Dim conta2 As Integer = ((Integer.Parse(cpf(0)) * 11) + (Integer.Parse(cpf(1)) * 10) + (Integer.Parse(cpf(2)) * 9) + (Integer.Parse(cpf(3)) * 8) + (Integer.Parse(cpf(4)) * 7) + (Integer.Parse(cpf(5)) * 6) + (Integer.Parse(cpf(6)) * 5) + (Integer.Parse(cpf(7)) * 4) + (Integer.Parse(cpf(8)) * 3) + (Integer.Parse(cpf(9)) * 2))
        resto = conta2 Mod 11

        If (resto < 2) Then
            If (Integer.Parse(cpf(10)) <> 0) Then
                Return False
            End If
        Else
            If (Integer.Parse(cpf(10)) <> (11 - resto)) Then
                Return False
            End If
        End If

        Return True
    End Function
    Function ValidaCNPJ(varCnpj As String) As Boolean
        Dim i, resto As Integer
        Dim ArrayN() As Integer = New Integer(13) {}
        Dim ArrayP() As Integer = New Integer(12) {}
        Dim ArrayS() As Integer = New Integer(12) {}
        Dim dv1a, dv2a As Integer

        ' A Nothing argument makes Trim throw, and text of only spaces returns False.
        If varCnpj.Trim = "" Then
            Return False
        End If

        'atribui os valores contidos no cnpj;
        For i = 0 To 13
            ' Punctuation is not removed here. Val turns a non-digit, or a position past the end
            ' (where Mid gives an empty string), into 0. Formatted or short input is therefore
            ' checked against those zeros rather than rejected up front.
            ArrayN(i) = CInt(Val(Mid(varCnpj, i + 1, 1)))
        Next

        'P são os pesos que serão aplicado em cada algarismo do CNPJ;
        ArrayP(0) = 5
        ArrayP(1) = 4
        ArrayP(2) = 3
        ArrayP(3) = 2
        ArrayP(4) = 9
        ArrayP(5) = 8
        ArrayP(6) = 7
        ArrayP(7) = 6
        ArrayP(8) = 5
        ArrayP(9) = 4
        ArrayP(10) = 3
        ArrayP(11) = 2
        ' Weight 0 keeps the thirteenth digit, which is the first check digit, out of the first
        ' sum.
        ArrayP(12) = 0

        'Calculo dos dois dígitos verificadores

        'Calculo do primeiro dígito verificador

        For i = 0 To 12
            ArrayS(i) = ArrayP(i) * ArrayN(i)
        Next

        resto = 0
        For i = 0 To 12
            resto = resto + ArrayS(i)
        Next

        resto = resto Mod 11

        ' Example 11222333000181: the weighted sum is 102, 102 Mod 11 = 3, so dv1a = 11 - 3 = 8,
        ' matching the thirteenth digit.
        If ((resto = 0) OrElse (resto = 1)) Then
            dv1a = 0
        Else
            dv1a = 11 - resto
        End If

        'Calculo do segundo dígito verificador
        'P são os pesos que serão aplicado em cada algarismo do CNPJ incluindo o primeiro dígito verficador;

        ArrayP(0) = 6
        ArrayP(1) = 5
        ArrayP(2) = 4
        ArrayP(3) = 3
        ArrayP(4) = 2
        ArrayP(5) = 9
        ArrayP(6) = 8
        ArrayP(7) = 7
        ArrayP(8) = 6
        ArrayP(9) = 5
        ArrayP(10) = 4
        ArrayP(11) = 3
        ArrayP(12) = 2

        ' The second pass shifts the weights by one place and gives the thirteenth digit weight 2.
        ' For the example the sum is 120, 120 Mod 11 = 10, so dv2a = 1.
        For i = 0 To 12
            ArrayS(i) = ArrayP(i) * ArrayN(i)
        Next

        resto = 0
        For i = 0 To 12
            resto = resto + ArrayS(i)
        Next

        resto = resto Mod 11

        If ((resto = 0) OrElse (resto = 1)) Then
            dv2a = 0
        Else
            dv2a = 11 - resto
        End If

        If (dv1a = ArrayN(12)) AndAlso (dv2a = ArrayN(13)) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function ValidarCpfX(cpf As String) As Boolean

        Dim i As Integer, mult As Integer, soma As Integer, nDigResult As String

        ' There is no Trim here. Surrounding spaces are accepted by Long.Parse, but they then fail
        ' the length test.
        cpf = cpf.Replace(".", "").Replace("-", "")

        ' Parsing comes before the length test. Non-numeric text therefore throws FormatException
        ' and values beyond the Long range throw OverflowException, instead of returning False. An
        ' all-zero number returns False.
        If Long.Parse(cpf) = 0 Then Return False

        If cpf.Length <> 11 Then Return False
        ' Numbers made of one repeated digit have matching check digits (11111111111 sums to 54,
        ' and 54 Mod 11 = 10 gives 1), so they are rejected explicitly. The all-zero case was
        ' already caught above.
        If cpf = "11111111111" OrElse cpf = "22222222222" OrElse cpf = "33333333333" OrElse cpf = "44444444444" OrElse
           cpf = "55555555555" OrElse cpf = "66666666666" OrElse cpf = "77777777777" OrElse cpf = "88888888888" OrElse
           cpf = "99999999999" Then
            Return False
        End If

        mult = 10
        soma = 0
        For i = 0 To 8
            soma += Integer.Parse(cpf.Chars(i)) * (mult - i)
        Next
        ' (soma * 10) Mod 11, then Mod 10, equals 11 - (soma Mod 11) for remainders of 2 and up,
        ' and gives 0 for remainders of 0 or 1. For 162: 1620 Mod 11 = 3.
        nDigResult = (((soma * 10) Mod 11) Mod 10).ToString()

        If (cpf.Substring(9, 1) <> nDigResult) Then Return False
        mult = 11
        soma = 0
        For i = 0 To 9
            soma += Integer.Parse(cpf.Chars(i)) * (mult - i)
        Next
        nDigResult = (((soma * 10) Mod 11) Mod 10).ToString()

        If (cpf.Substring(10, 1) <> nDigResult) Then Return False

        Return True
    End Function
    Public Function ValidarCNPJ2(CNPJ As String) As Boolean
        ' Only dots and dashes are removed. Any other separator, such as a slash, leaves the
        ' length different from 14, and the method returns False.
        CNPJ = CNPJ.Replace(".", "").Replace("-", "")
        Dim Mult, Soma, Digito, i, resto As Integer
        Dim Multiplicador As String, Numi As Char
        If CNPJ.Length <> 14 Then
            Return False
        End If

        Multiplicador = "543298765432"
        Soma = 0
        For i = 0 To 11
            ' Each weight is parsed from a digit character of Multiplicador, giving the same
            ' 5,4,3,2,9,8,7,6,5,4,3,2 sequence that ValidaCNPJ puts in ArrayP. A non-digit in the
            ' number throws FormatException.
            Mult = Integer.Parse(Multiplicador.Chars(i))
            Numi = CNPJ.Chars(i)
            Soma = Soma + (Integer.Parse(Numi) * Mult)
        Next

        resto = ((Soma Mod 11))
        If (resto < 2) Then Digito = 0 Else Digito = (11 - resto)

        ' A Char is compared with the string form of Digito. Digito is at most 9, so it is always
        ' one character.
        If Not (CNPJ.Chars(12) = CStr(Digito)) Then Return False

        Multiplicador = "6543298765432"
        Soma = 0
        For i = 0 To 12
            Mult = Integer.Parse(Multiplicador.Chars(i))
            Numi = CNPJ.Chars(i)
            Soma = Soma + (Integer.Parse(Numi) * Mult)
        Next

        resto = ((Soma Mod 11))
        If (resto < 2) Then Digito = 0 Else Digito = 11 - resto

        If Not (CNPJ.Chars(13) = CStr(Digito)) Then Return False

        Return True
    End Function

End Module
