Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Module M66_Calc

    ''' <summary>
    ''' Calculo da entalpia ideal para gás ou líquido
    ''' nota: pressão em bara
    '''       denominação bara usada para aproveitamento
    '''       de rotinas para gerar tabelas
    ''' </summary>
    ''' <param name="intReg"></param>
    ''' <param name="Tid"></param>
    ''' <param name="Xid"></param>
    ''' <param name="P"></param>
    ''' <param name="S"></param>
    ''' <returns></returns>
    Public Function IdealExpansionEnth(ByVal intReg As Integer, ByRef Tid As Double, ByRef Xid As Double,
                                       ByVal P As Double, ByVal S As Double, nIter As Integer) As Double
        Dim i As Integer, CError As Boolean
        Dim deltaT As Double
        Dim deltaS As Double
        Dim deltaF As Double
        Dim deltaH As Double
        Dim dF_dT As Double
        Dim SID2 As Double
        Dim HID2 As Double
        Dim HID As Double
        Dim SID As Double '       entropia
        Dim HOut As Double '       entalpia

        ' Only regions 3 and 4 are handled. Any other value beeps and returns 0, with Tid and Xid
        ' left untouched.
        If intReg = 3 Then

            '       agua líquida
        ElseIf intReg = 4 Then

        Else
            Call M84_Libra2.ErrBeep()

            GoTo 1
        End If

        '       primeiro passo
        SID = S
        '       valores de entrada
        HID = Tid
        HID2 = Xid
        deltaT = 0.00000001
        '       laço iterativo
        For i = 0 To nIter
            HID += deltaT
            HID2 += deltaT

            '           entropia ideal
            If intReg = 3 Then
                SID2 = M40_FCH.GetEntroWater(-3, HID, P, 0, CError)
            ElseIf intReg = 4 Then
                SID2 = M40_FCH.GetEntroWater(-1, 0, P, HID2, CError)
            End If
            '           derivada
            deltaF = SID2 - SID
            deltaS = SID2 - S
            '           ---
            '           verificação de erro
            If Math.Abs(deltaS) <= deltaT Then
                Exit For
            End If

            '           derivadas
            dF_dT = deltaF / deltaT
            '           iteração de Newton
            If M82_Libra.IsNonZero(dF_dT) Then
                deltaH = deltaS / dF_dT
            Else
                ' A zero slope would divide by zero, so a fixed nudge of 2e-8 moves the point and
                ' the next pass gets a new slope.
                deltaH = deltaT * 2.0
            End If
            ' Subtracting deltaT as well removes the perturbation added at the top of the loop, so
            ' the Newton step starts from the unperturbed point and does not drift by 1e-8 each
            ' pass.
            HID = HID - deltaH - deltaT
            HID2 = HID2 - deltaH - deltaT
            '           ---
            '           valor suposto:
            If intReg = 3 Then
                ' Entropy at the new point becomes the base for the next forward difference, so
                ' deltaF / deltaT is the slope over exactly one deltaT.
                SID = M40_FCH.GetEntroWater(-3, HID, P, 0, CError)
            ElseIf intReg = 4 Then
                SID = M40_FCH.GetEntroWater(-1, 0, P, HID2, CError)
            End If
        Next

        '       retorno
        If intReg = 3 Then
            '       calculo
            HOut = M40_FCH.GetEnthWater(-3, HID, P, 0, 0, CError, 0)
            ' Only the input that matches intReg is written back: Tid for 3, Xid for 4.
            Tid = HID
        ElseIf intReg = 4 Then
            HOut = M40_FCH.GetEnthWater(-1, 0, P, HID2, 0, CError, 0)
            Xid = HID2
        End If
        '       retorno principal:
        IdealExpansionEnth = HOut

1:
    End Function


    ''' <summary>
    ''' Checa se o estilo das formulas eh suportado
    ''' e se nao ha parenteses ou chaves faltando
    ''' </summary>
    ''' <param name="strFormula"></param>
    ''' <returns></returns>
    Public Function CheckStructure(ByVal strFormula As String) As String
        Dim j As Integer, i As Integer, NumPar As Integer
        Dim strChar As String
        Dim strElem As String
        Dim chrPar As String = "([<>]):,{}"
        Dim ArrCount(Len(chrPar)) As Integer
        Dim ArrCount2(Len(chrPar)) As Integer
        Dim strStr As String
        Dim strStr2 As String
        '       valor 13-jan-2021
        Dim strChecked As String
        Dim strVariable As String

        '       deleta espaços em branco
        strStr = VB.UCase(VB.Trim(strFormula))

        '       se valor nulo
        If strStr = "" Then
            CheckStructure = ""
            Exit Function
        End If

        '       abre argumento de função
        strStr2 = ""
        '       VALOR 13-jan-2021
        strChecked = ""
        ' NumPar numbers the placeholders in order of appearance.
        NumPar = 0
        Do
            '       procura e troca os simbolos
            '       até que 'strStr' seja vazia
            strElem = M82_Libra.GetSubstring(strStr, "[", "([")
            If strElem = "IEE" Then  '       operador IEE
                '       troca a formula por IEE por um nome variavel
                strVariable = M82_Libra.GetSubstring(strStr, "[IEE(", ")]", i, j)
                '       checa a função
                strChecked = CheckStructure2(strVariable)
                If strChecked <> "" Then
                    Exit Do
                End If
            ElseIf strElem = "AVG" Then  '       operador de media
                '       troca a formula por media por um nome variavel
                strVariable = M82_Libra.GetSubstring(strStr, "[AVG(", ")]", i, j)
                '       checa a função
                strChecked = CheckStructure2(strVariable)
                If strChecked <> "" Then
                    Exit Do
                End If
            ElseIf strElem = "AVGT" Then  '       operador de media temporal
                '       troca a formula por media por um nome variavel
                strVariable = M82_Libra.GetSubstring(strStr, "[AVGT(", ")]", i, j)
                '        checa a função
                strChecked = CheckAVGT(strVariable)
                ' An AVGT element returns its own result at once, and nothing after it in the
                ' formula is checked.
                CheckStructure = strChecked
                Exit Function
            Else
                '       procura a substring:
                strElem = M82_Libra.GetSubstring(strStr, "[", "<", i, 0)
                If strElem = "" Then  '       se nao foi localizado, sai do laço
                    Exit Do
                End If
                strVariable = M82_Libra.GetSubstring(strStr, "<", ">", 0, j)
                If strVariable = "" Then
                    '       falta parenteses: nao pode ter esta situação
                    Exit Do
                End If
                strVariable = Mid(strStr, i, j - i + 1)

                '       checa a função
                strChecked = CheckStructure2(strVariable)
                If strChecked <> "" Then
                    Exit Do
                End If
            End If
            NumPar = NumPar + 1
            ' Each checked element is replaced by a numbered "(n)" token, so the final check on
            ' the rebuilt formula sees one balanced pair instead of the element's inner brackets.
            strStr2 = strStr2 & VB.Left(strStr, i - 1) & "(" & NumPar & ")"
            strStr = Mid(strStr, j + 1)
        Loop While strStr <> ""
        '        retorno
        '       o que sobrou nao sera avaliado
        If strStr <> "" Or strChecked = "" Then
            ' The placeholders are checked together with the part that was not scanned.
            strChecked = CheckStructure2(strStr2 & strStr)
        End If
        CheckStructure = strChecked
    End Function


    ''' <summary>
    ''' checa a estrutura da formula:
    ''' verifica se ha parenteses, chaves ou colchetes faltando
    ''' </summary>
    ''' <param name="strFormula"></param>
    ''' <returns></returns>
    Public Function CheckStructure2(ByVal strFormula As String) As String
        Dim strOut As String
        Dim j As Integer, i As Integer
        Dim strChar As String
        Dim strChecked As String = ""
        Dim chrPar As String = "([<>]):,{}"
        Dim ArrCount(Len(chrPar)) As Integer
        Dim ArrCount2(Len(chrPar)) As Integer
        Dim strStr As String
        Dim strPar As String

        '       deleta espaços em branco
        strStr = VB.UCase(VB.Trim(strFormula))

        '       se valor nulo
        If strStr = "" Then
            CheckStructure2 = ""
            Exit Function
        End If

        '       procura por pares nao fechados
        Dim ArrayStr() As String = {")(", "()", "][", "[]", "><", "<>", "}{", "{}"}
        For i = 0 To UBound(ArrayStr)
            j = InStr(strStr, ArrayStr(i))
            If j > 0 Then '       par nao fechado
                strChecked = M11_DESC2.Msg(1274, -1) & ": '" & ArrayStr(i) & "'" & vbCrLf
                CheckStructure2 = strChecked
                Exit Function
            End If
        Next

        '       procura e troca os simbolos
        '       simbolos sao [<>]: substituidos por apenas 1 caracter
        '       sao aceitos apenas simbolos fechados, tipo <>, para fechar
        '       a estrutura da formula salva no BD
        strOut = ""
        For i = 1 To Len(strStr)
            strChar = Mid(strStr, i, 1)
            ' The position in chrPar is the counter index: 1 "(", 2 "[", 3 "<", 4 ">", 5 "]", 6
            ' ")", 7 ":", 8 ",", 9 "{", 10 "}". The checks below pair 1/6, 2/5, 3/4 and 9/10.
            j = InStr(chrPar, strChar)
            If j > 0 Then '       caracter reconhecido
                strOut = strOut & strChar
                ArrCount(j) = ArrCount(j) + 1
            End If
        Next
        '       restante:
        strStr = strOut

        '       verifica se fecharam os parenteses
        strPar = ""
        ' Only counts are compared, not order. Each mismatch overwrites strPar, so only the last
        ' unbalanced kind is named. For "[A<1>]+(B" the skeleton is "[<>](" and " ( )" is
        ' reported.
        If ArrCount(1) <> ArrCount(6) Then
            strPar = " ( )"
        End If
        If ArrCount(2) <> ArrCount(5) Then
            strPar = " [ ]"
        End If
        If ArrCount(3) <> ArrCount(4) Then
            strPar = " < >"
        End If
        If ArrCount(9) <> ArrCount(10) Then
            strPar = " { }"
        End If
        If strPar <> "" Then '       erro
            strChecked = strChecked & M11_DESC2.Msg(238, -1) & strPar & vbCrLf
            CheckStructure2 = strChecked
            Exit Function
        End If

        '       pruna a formula
        strStr = M82_Libra.PrunedText(strStr, "<:::::>")
        strStr = M82_Libra.PrunedText(strStr, "<::::>")
        strStr = M82_Libra.PrunedText(strStr, "<:::>")
        strStr = M82_Libra.PrunedText(strStr, "<::>")
        strStr = M82_Libra.PrunedText(strStr, "<:>")
        strStr = M82_Libra.PrunedText(strStr, "<>")
        strStr = M82_Libra.PrunedText(strStr, "[]")
        strStr = M82_Libra.PrunedText(strStr, "()")
        strStr = M82_Libra.PrunedText(strStr, "{}")
        strStr = M82_Libra.PrunedText(strStr, "()")
        strStr = M82_Libra.PrunedText(strStr, "::")

        If strStr = "" Then
            strChecked = ""
        Else
            '    outra condição de erro
            strChecked = strChecked & M11_DESC2.Msg(237, -1) & " ([<>])" & vbCrLf
        End If
        CheckStructure2 = strChecked
    End Function

    ''' <summary>
    ''' verifica a presença de virgula na formula
    ''' </summary>
    ''' <param name="strFormula"></param>
    ''' <returns></returns>
    Public Function CheckComma(ByVal strFormula As String) As String
        Dim i As Integer

1:      '       procura e troca os simbolos
        '       virgula nao pode existir
        i = InStr(strFormula, ",")
        Dim strMsg As String = ""

        ' A comma anywhere in the text yields message 239. With no comma the result is "".
        If i > 0 Then
            strMsg = M11_DESC2.Msg(239, -1)
        End If
        CheckComma = strMsg
    End Function

    ''' <summary>
    ''' verificação da função AVGT
    ''' </summary>
    ''' <param name="strArg"></param>
    ''' <returns></returns>
    Public Function CheckAVGT(ByVal strArg As String) As String
        Dim j As Integer, i As Integer, ParLen As Integer, POSP As Integer
        Dim strChar As String
        Dim strM(-1) As String
        Dim strMsg As String = ""

        '       contar posições que tem "["
        '       contar posições que tem "]"
1:      '       VALIDADOR MOVIDO 11-jan-2020
        ' Only the net count of "[" against "]" is checked, so "][" passes here.
        j = 0
        For i = 1 To Len(strArg)
            strChar = Mid(strArg, i, 1)
            If strChar = "[" Then
                j = j + 1
            ElseIf strChar = "]" Then
                j = j - 1
            End If
        Next

        '       checa se algum colchetes falta
        If j <> 0 Then
            strMsg = M11_DESC2.Msg(237, -1) & " [ ]"
            CheckAVGT = strMsg
            Exit Function
        End If

        '       distancia o argumento da funcão com o separador
        M82_Libra.LineDemount2(strArg, strM, ":", "[]")

        '       checando os valores entre separadores
        '       atribui a mensagem da função AVGT
        j = UBound(strM)
        '       valor 11-jan-2020
        ReDim Preserve strM(5)
        strMsg = ""

        For i = 1 To j
            ' Every field starts as an error and passes only if its case clears the message.
            ' Fields beyond the fifth fall to Case Else and always fail.
            strMsg = vbCrLf & M11_DESC2.Msg(952, -1) & ": " & vbCrLf _
            & M11_DESC2.Msg(996, -1)

            Select Case i
                '       verificação da primeira ""
                'VALOR 11-jan-2020
                Case 1
                    strMsg = M11_DESC2.Msg(996, -1)
                    If strM(i) <> "" Then
                        strMsg = ""
                    End If
                '       verificação da variavel principal - códigos interpretados
                Case 2
                    ' Colons inside this field become "|" for the structure check and are restored
                    ' after it.
                    strM(i) = M82_Libra.ReplaceCode(strM(i), ":", "|")

                    If strM(i) = "" Then

                    '       se verificações nao avançam, retira valores inteiros
                    '       valores nao nulos para deneminadores:
                    '       deixa passar
                    Else
                        ' An empty field, ";;", or a leading or trailing ";" keeps the error.
                        If InStr(strM(i), ";;") > 0 Then
                            GoTo NextStep
                        ElseIf VB.Left(strM(i), 1) = ";" Then
                            GoTo NextStep
                        ElseIf VB.Right(strM(i), 1) = ";" Then
                            GoTo NextStep
                        Else
                            strMsg = ""
                            GoTo NextStep
                        End If
                    End If

NextStep:
                '       verificação do valor positivo
                Case 3
                    strMsg = M11_DESC2.Msg(996, -1)
                    If strM(i) <> "" Then
                        strMsg = ""
                    End If
                '       verificação da classificação: não é necessário
                '       verificação dos limites
                Case 4, 5
                    ' Fields 4 and 5 are accepted whatever they hold, but they still go through
                    ' the structure check.
                    strMsg = ""
                Case Else
            End Select

            If strMsg <> "" Then
                CheckAVGT = strMsg
                Exit Function
            End If

            strMsg = CheckStructure2(strM(i))
            If strMsg <> "" Then
                CheckAVGT = strMsg
                Exit Function
            End If

            '       resultado pode ser reduzido
            strM(i) = M82_Libra.ReplaceCode(strM(i), "|", ":")

        Next

        '       Merge da formula
        '       separa
        j = UBound(strM)
        For i = 1 To j
            If strM(i) <> "" Then
                strM(i) = "[" & strM(i) & "]"
            End If
        Next

        '       atribuição de valor
        strArg = M82_Libra.JoinStrings3(":", strM)
        ' If the split yields no fields, the loop does not run and "" is returned.
        CheckAVGT = strMsg
    End Function

    ''' <summary>
    ''' checa se todas as variaveis seguem a logica do nome de variavel padrão
    ''' '"[TP<RATE>]"
    ''' OBSOLETO quando for aberto BD original,
    ''' que é uma versão antiga
    ''' </summary>
    ''' <param name="VarTP"></param>
    ''' <param name="RatePos"></param>
    ''' <param name="ConcPos"></param>
    ''' <returns></returns>
    Public Function GetVariable(ByVal VarTP As String, ByVal RatePos As Integer, ByVal ConcPos As Integer) As String
        Dim C1 As String
        Dim strV As String
        Dim strOut As String

        ' VB.Str puts a leading space before non-negative numbers, hence the Trim. For example,
        ' "S", 3, 0 gives "[S<3>]" and "S", 3, 7 gives "[S<3:7>]".
        C1 = VB.Trim(VB.Str(RatePos))
        ' Any non-zero ConcPos, including a negative one, adds the second part.
        If ConcPos = 0 Then
            strOut = "[" & VarTP & "<" & C1 & ">]"
        Else
            strV = VB.Trim(VB.Str(ConcPos))
            strOut = "[" & VarTP & "<" & C1 & ":" & strV & ">]"
        End If
        GetVariable = M11_DESC2.Msg(184, -1) & " " & ConvertReferences(strOut, False)
    End Function

    ''' <summary>
    ''' OBSOLETO
    ''' retorna como uma variavel do tipo strVariable no formato [S<0>]
    ''' </summary>
    ''' <param name="RatePos"></param>
    ''' <param name="ConcPos"></param>
    ''' <param name="strTP"></param>
    ''' <returns></returns>
    Public Function GetVarCode(ByVal RatePos As Integer, ByVal ConcPos As Integer, ByVal strTP As String) As String
        Dim strCode1 As String
        Dim strCode2 As String
        Dim strCode3 As String

        '     valor 11-jan-2021
        If strTP = "MF" Then
            strTP = "S"
        End If
        If strTP = "HF" Then
            strTP = "S"
        End If

        strCode1 = M54_Import.GetVarID(strTP, RatePos, 0)
        If ConcPos > 0 Then
            ' With a concentration, the base part always uses the S identifier, whatever strTP is.
            strCode1 = M54_Import.GetVarID("S", RatePos, 0)
        End If

        strCode2 = "[" & strTP & "<" & strCode1 & ">]"

        If ConcPos > 0 Then
            strCode1 = M54_Import.GetVarID(strTP, RatePos, ConcPos)
            strCode3 = "[" & strTP & "<" & strCode1 & ">]"
            strCode2 = MergeCodes(strTP, strCode2, strCode3)
        End If

        GetVarCode = strCode2
    End Function

    ''' <summary>
    '''  OBSOLETO
    ''' retorno mistura dois codes em um só
    ''' [S<0>] : [S<1>] -> [S<0:1>]
    ''' </summary>
    ''' <param name="NewTP"></param>
    ''' <param name="strCode1"></param>
    ''' <param name="strCode2"></param>
    ''' <returns></returns>
    Public Function MergeCodes(ByVal NewTP As String, ByVal strCode1 As String, ByVal strCode2 As String) As String
        Dim strCode3 As String
        Dim strIN As String

        strIN = VB.Trim(strCode1)
        ' If either code is empty after trimming, the result is "".
        If strIN = "" Then
            MergeCodes = ""
            Exit Function
        End If
        strCode3 = VB.Trim(strCode2)
        If strCode3 = "" Then
            MergeCodes = ""
            Exit Function
        End If

        '       procura pelos valores entre os separadores
        strIN = M82_Libra.GetSubstring(strIN, "<", ">")
        strCode3 = M82_Libra.GetSubstring(strCode3, "<", ">")
        strCode3 = "<" & strIN & ":" & strCode3 & ">"
        '       resultado
        If NewTP <> "" Then
            strCode3 = "[" & NewTP & strCode3 & "]"
        End If
        MergeCodes = strCode3
    End Function

    ''' <summary>
    ''' lê as variaveis presentes na formula
    ''' </summary>
    ''' <param name="strFormula"></param>
    ''' <param name="blnToIdx"></param>
    ''' <param name="VarTP"></param>
    ''' <param name="VarPos"></param>
    ''' <param name="VarPos2"></param>
    Public Sub VariablesInUDE(ByVal strFormula As String, ByVal blnToIdx As Boolean,
                              ByRef VarTP() As String, ByRef VarPos() As Integer, ByRef VarPos2() As Integer)
        Dim j As Integer, i As Integer
        Dim strStr As String
        Dim strSubStr As String
        Dim strTP As String

        '       no inicio nenhum parenteses foi aberto
        ReDim VarTP(0)
        ReDim VarPos(0)
        ReDim VarPos2(0)

        '       deleta espaços em branco
        strStr = VB.UCase(VB.Trim(strFormula))
        If strStr = "" Then Exit Sub

1:      '       procura por '[' e '<' retorna o valor entre os parenteses
        strTP = M82_Libra.GetSubstring(strStr, "[", "<")
        If strTP = "" Then '       saida
            Exit Sub
        End If
        strSubStr = M82_Libra.GetSubstring(strStr, "<", ">", i, j)
        If strSubStr = "" Then '       saida
            Exit Sub
        End If

        '       procurando variaveis
        VariablesInUDE2(strTP, strSubStr, blnToIdx, VarTP, VarPos, VarPos2)
        '       proximo caracter
        strStr = Mid(strStr, j + 1)
        GoTo 1
    End Sub


End Module
End Namespace
