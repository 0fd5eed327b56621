Namespace Torlafen.Net
Partial Module M66_Calc
    ' ErrNum value of a formula step that went through without error.
    Const noerror As Integer = 0

    ' Steam table regions as RegionASME97 numbers them.
    Enum SteamRegion
        Region1 = 1
        Region2 = 2
        Region3 = 3
        Region4 = 4
    End Enum

    Dim STN As Integer
    Dim STO As Integer
    Dim StackNum() As Double
    Dim StackOper() As String

    Dim DelkaFunkce As Integer
    Dim Zavorky As Integer
    Dim Promennych As Integer

    Dim L_ArgsToBasic As Boolean
    Dim L_VarsToBasic As Boolean
    Dim L_InputVals As Boolean

    Public Function ConvertReferences(strFormula As String, blnToIdx As Boolean) As String
        Dim Out As String
        'z odkazu z deklarace na odkazy do vypoctu hodnot
        Dim strFunction As String
        Dim strRef1 As String, strRef2 As String, strRef3 As String, indexBegin As Integer, indexEnd As Integer

        ' Uppercasing lets the "[IEE(", "[AVG(" and "<" markers match however the user typed them;
        ' the returned formula is uppercase too.
        Out = UCase(Trim(strFormula))
        If Out = "" Then Return ""

        strRef2 = ""
        Do
            strFunction = GetSubstring(Out, "[", "([", 0, 0)
            If strFunction = "IEE" Then
                strRef1 = GetSubstring(Out, "[IEE(", ")]", indexBegin, indexEnd)
                strRef1 = ConvertReferences(strRef1, blnToIdx) 'rekurze kvuli vnoreni

                strRef2 += Left(Out, indexBegin - 1) + "[IEE(" + strRef1 + ")]"
            ElseIf strFunction = "AVG" Then
                strRef1 = GetSubstring(Out, "[AVG(", ")]", indexBegin, indexEnd)
                strRef1 = ConvertReferences(strRef1, blnToIdx) 'rekurze kvuli vnoreni

                strRef2 += Left(Out, indexBegin - 1) + "[AVG(" + strRef1 + ")]"
            Else
                'hledam prvni vyskyt radkoveho odkazu
                strFunction = GetSubstring(Out, "[", "<", 0, 0)
                If strFunction = "" Then Exit Do

                strRef1 = GetSubstring(Out, "<", ">", indexBegin, indexEnd)
                If strRef1 = "" Then Exit Do

                strRef3 = ConvertReferences2(strFunction, strRef1, blnToIdx)
                strRef2 += Left(Out, indexBegin - 1) + "<" + strRef3 + ">]"
            End If
            ' Drops the processed part so the next pass searches only the rest; each branch must
            ' leave indexEnd past its match.
            Out = Mid(Out, indexEnd + 1)
        Loop

        ' Text after the last reference, or the whole formula when none is found, is appended
        ' unchanged.
        If Out <> "" Then strRef2 += Out

        'osetreni carky (nemecky jazyk v deklaracih) pri prevodu promennych
        strRef2 = ReplaceCode(strRef2, ",", ".")

        Return strRef2
    End Function

End Module
End Namespace
