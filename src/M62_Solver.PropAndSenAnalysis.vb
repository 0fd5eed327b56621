Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms

Namespace Torlafen.Net
Partial Module M62_Solver

'************************************************************************************
'AnalProp()       Analysis of the prices' effect
'AnalProp2()      Analysis of the prices' effect - 2nd level
'AnalProp_Append()Append the values of sensitivity when analyzing the prices' effect
'************************************************************************************
Function AnalProp(ByVal strFile As String, ByVal intParIdx As Integer, ByVal strMenuItem As String) As Integer
'********************************************************
'Return values: 0=failed   110=undefined   111=running error   -1=succeeded
' Analysis of the prices' effect
'********************************************************
  Dim FileNum         As Integer
  Dim strPrint(,)     As String   'For the list of materials
  Dim dblSen()        As Double = {}
  Dim dblRes          As Double
  Dim intRows         As Integer
  Dim MaxCharLen3     As Integer
  Dim Tmp()           As String
  Dim Row             As Integer
  Dim Cel             As Integer
  Dim ParIdx          As Integer
  Dim PomQty          As Double
  Dim PomStr          As String = ""
  Dim PomWher         As String
  Dim PomVarDesc      As String
  Dim PomVarName      As String
  Dim PomStreamIdx    As Integer
  Dim PomCompIdx      As Integer
  Dim TransfIdx       As Integer
  Dim strNoteTmp(,)   As String 'The notes
  Dim PomComp         As String
  Dim PomSyPom        As Double
  Dim PomIt           As Integer
  Dim PomIt2          As Integer
  Dim PomSySource     As Double
  Dim PomSyNZ2        As Double

  Call CursorWait2Current()

  On Error GoTo LogError
 'Init
  AnalProp = 0

 'Open the output file
  FileNum = FreeFile()
  ' OpenMode.Output replaces any existing file of that name.
  FileOpen(FileNum, strFile, OpenMode.Output)

  Call SaveHeader(FileNum, " ")
  Call SaveImpTime(FileNum, " ")

 'Title
  Call PrintUnderlined(FileNum, " " & UCase(Msg(1043, -1)), "=")
  PrintLine(FileNum, " ")

  ' With nothing to evaluate, the function returns 0 here, while AnalSen returns 110 in the same
  ' case.
  If SLV.nSP = 0 Then 'There must be something to evaluate
    PrintLine(FileNum, " " & Msg(1044, -1))
  Else
    ' From here on, errors return 111 through LogError2. Earlier errors return 0 through LogError.
    On Error GoTo LogError2

    ' SY is the divisor of every percentage below, so a zero record must stop before any division.
    If IsEQZero(SLV.SY(intParIdx)) Then  'Check for zero record
      PrintLine(FileNum, " " & Trim(strMenuItem) & ": " & Msg(1045, -1))
      AnalProp = 110
      GoTo LogQuitOK
    End If

    Call FindCalculated(intParIdx, PomStr, PomStreamIdx, PomCompIdx, TransfIdx)

    Call EntitleVar(strMenuItem, PomStr, PomStreamIdx, PomCompIdx, TransfIdx, PomVarName, PomVarDesc, PomWher)

    PrintLine(FileNum, " " & PomVarName)
    PrintLine(FileNum, " " & PomVarDesc)
    PrintLine(FileNum, " " & PomWher)
    PrintLine(FileNum, " ")

   'The Senstivity
    PrintLine(FileNum, " " & UCase(Msg(1046, -1) & " " & Msg(1047, -1)) & ":")
    PrintLine(FileNum, " ")

    Call PrintUnderlined(FileNum, " " & Msg(1042, -1), "-")

   'Prepare the results
    intRows = BDT.Strm.N * (1 + BDT.C.N) + BDT.Reac.N * BDT.RNode.N + BDT.T.N + BDT.P.N + BDT.X.N + BDT.Eps.N + BDT.A.N
    ' The array is sized to the count of all listed items of every type. From here on, intRows is
    ' the index of the last filled row, and -1 means none.
    ReDim strPrint(intRows, 2)
    intRows = -1

   'Calculate the Sensitivity
    Call CalcSens(intParIdx, dblSen)

   'Recapitulate the prices' effect
    ParIdx = intParIdx
    dblRes = 0
    PomSySource = 0
    PomSyNZ2 = 0
    For Cel = 1 To SLV.NX
     'Process variable and its sensitivity
      PomQty = dblSen(Cel) * dblSen(Cel) * SLV.s(SLV.iPX(Cel))
      PomSyPom = PomQty / SLV.SY(intParIdx) * 100 'Prepare '% relative' value to possibly sort by %
      PomSySource = PomSySource + PomQty

     'Add something only if the SySource is at least 2% of SY
      If ((PomQty / SLV.SY(intParIdx)) > 1 / 100 * 2) Then

        PomSyNZ2 = PomSyNZ2 + PomQty

       'The price is appended for the stream
        Call AnalProp2(Cel, BDT.Strm.Tp, "S", SLV.iHmot, PomSyPom, PomQty, dblRes, strPrint, intRows)

       'The price is appended for a component in the stream (note that only the results diff to effect the SUM relation are shown)
        For PomIt = 1 To BDT.Strm.N
         'Note - changed 05-10-2005
         '=====================================
          If SLV.BilSlo = 1 Then
           '.Sum of compontents of an unbalanced stream does not equal its stream - don't show any component effect
           '.More: This can be turned off in Options by making the StrEq array for the none-balanced stream True
            If AreCompsBalanced(PomIt) Then
              For PomIt2 = 1 To BDT.C.N
                ' Only the first letter of the type code is compared, so only items whose type
                ' starts with ValTP.M are listed.
                PomComp = Left(BDT.C.Tp(PomIt, PomIt2), 1)
               'Proceed the price of this component only if the sorot:site is defined
                If PomComp = ValTP.M Then
                  If SLV.iPX(Cel) = SLV.iKonc(PomIt, PomIt2) Then
                    Call AnalProp_Append("C", PomIt, PomIt2, PomSyPom, strPrint, intRows)
                    ' A Cel that matches several listed items adds PomQty once per match, so
                    ' dblRes counts every printed row.
                    dblRes = dblRes + PomQty
                  End If
                End If
              Next PomIt2
            End If
          End If
        Next PomIt

       'Also append the price of a reactant in the reaction
        If SLV.BilSlo = 1 And BDT.Reac.N > 0 Then
          For PomIt = 1 To BDT.RNode.N
            For PomIt2 = 1 To BDT.RNode.NR(PomIt)
              If SLV.iPX(Cel) = SLV.IRPOS(PomIt, PomIt2) Then 'If this reactant is included in the studied parameter list
                Call AnalProp_Append("NR", PomIt, PomIt2, PomSyPom, strPrint, intRows)
                dblRes = dblRes + PomQty
              End If
            Next PomIt2
          Next PomIt
        End If

       'Append the T,P,X,EPS
        Call AnalProp2(Cel, BDT.T.Tp, "T", SLV.iTep, PomSyPom, PomQty, dblRes, strPrint, intRows)
        Call AnalProp2(Cel, BDT.p.Tp, "P", SLV.iTlak, PomSyPom, PomQty, dblRes, strPrint, intRows)
        Call AnalProp2(Cel, BDT.X.Tp, "X", SLV.iVlh, PomSyPom, PomQty, dblRes, strPrint, intRows)
        Call AnalProp2(Cel, BDT.Eps.Tp, "EPS", SLV.iEps, PomSyPom, PomQty, dblRes, strPrint, intRows)

       'And the A-vars (that are Measured or Calculated)
        Call AnalProp2(Cel, BDT.A.Tp, "V", SLV.iRuz, PomSyPom, PomQty, dblRes, strPrint, intRows)
        ' Entries past BDT.A.N are scanned here with the same measured-type test and reported
        ' through AnalProp_Append.
        For PomIt = BDT.A.N + 1 To BDT.A.N + BDT.nViA
          PomComp = Left(BDT.A.Tp(PomIt), 1)
          If PomComp = ValTP.M Then
            If SLV.iPX(Cel) = SLV.iRuz(PomIt) Then
              Call AnalProp_Append("V", PomIt, 0, PomSyPom, strPrint, intRows)
              dblRes = dblRes + PomQty
            End If
          End If
        Next PomIt

      End If

    Next Cel

    If intRows >= 0 Then
     'Sort
      Call RedimPreserveStr2(strPrint, intRows, 2)
      Call SortAndOrderArray(0, strPrint, 0)
      PropRows = CType(strPrint.Clone(), String(,))
      PropTitle = {UCase(Msg(1043, -1)) & ": " & Trim(PomWher), Msg(1035, -1), "%", Msg(124, -1)}

     'Prepare
      ReDim Tmp(intRows)
      For Row = 0 To intRows
        Tmp(Row) = Trim(strPrint(Row, 0) & strPrint(Row, 1))
        If (MaxCharLen3 < Len(Tmp(Row))) Then
          MaxCharLen3 = Len(Tmp(Row))
        End If
      Next Row
      For Row = 0 To intRows
        ' Each row is padded with up to 20 spaces and cut to the longest length, so the last
        ' column lines up.
        Tmp(Row) = Left(Tmp(Row) & Space(20), MaxCharLen3)
        PrintLine(FileNum, "  " & Tmp(Row) & "  " & strPrint(Row, 2))
      Next Row
    End If

    PrintLine(FileNum, " ")

    ReDim strNoteTmp(-1, -1)
    Call NotesOnTypes(strPrint, 0, strNoteTmp)

   'Sum
    ReDim strPrint(0, 1)
    intRows = -1
    ' PomSyPom now holds the total of all listed contributions as a percent of SY, and the check
    ' further down tests this value.
    PomSyPom = dblRes / SLV.SY(intParIdx) * 100
    ' With an empty type only the sum label is written, so the index passed here is not used.
    Call AnalProp_Append("", PomIt, 0, PomSyPom, strPrint, intRows)

    Row = 0
    PrintLine(FileNum, strPrint(Row, 0) & strPrint(Row, 1))
    PrintLine(FileNum, " ")

   'Notes
    PrintLine(FileNum, " " & Msg(1038, -1))
    ' The list ends at the first row with an empty name; any rows after it are ignored.
    For Row = 0 To UBound(strNoteTmp, 1)
      If (strNoteTmp(Row, 0) = "") Then Exit For
      PrintLine(FileNum, "  " & strNoteTmp(Row, 0) & strNoteTmp(Row, 1))
    Next Row
    PrintLine(FileNum, " ")

   'Check
    Call PrintUnderlined(FileNum, " " & Msg(1141, -1), "-")
    PrintLine(FileNum, "  " & Msg(1051, -1))
    PrintLine(FileNum, " ")

   'Check that the sum(dblSen of stream balances) is within some range around 100%
    If (80 < PomSyPom And PomSyPom < 120) Then
    Else
      ' A total outside 80 % to 120 % is treated as a running error and the function returns 111.
      ' Contributions below the 2 % cutoff are left out of the total, so many small inputs can
      ' push it under 80.
      ShowError(Msg(800, -1).ToUpper & "  " & Msg(1068, -1), "")
      GoTo LogError2
    End If

   'Quite routine - solved without problems
    PrintLine(FileNum, " " & Msg(1089, -1))
    PrintLine(FileNum, " ")
    ' True stored in an Integer is -1, the success code.
    AnalProp = True

  End If

' Reached on a zero record (110) and after a successful run.
LogQuitOK:
  FileClose(FileNum)
  Call CursorDefault2Current()
  Exit Function

LogError:
  Call QuitProcess("AnalProp")
  PrintLine(FileNum, " " & Msg(1163, -1))
  PrintLine(FileNum, " ")
  FileClose(FileNum)
  AnalProp = 0
  Call CursorDefault2Current()
  Exit Function

LogError2:
  ' The range check jumps here with no error raised, so Err.Number is 0 and QuitProcess is
  ' skipped; only a real run-time error is reported through it.
  If (Err.Number > 0) Then Call QuitProcess("AnalProp")
  PrintLine(FileNum, " " & Msg(1163, -1))
  PrintLine(FileNum, " ")
  FileClose(FileNum)
  AnalProp = 111
  Call CursorDefault2Current()
  Exit Function

End Function 'AnalProp()

''' <summary>
''' For each measured item of type Tp that matches SLV.iPX(k), Hodnota is printed as the percent and
''' syPom is added to PomSum1.
''' </summary>
Sub AnalProp2(ByVal k As Integer, ByVal ValTP2() As String, ByVal Tp As String, ByVal iVar() As Integer, ByVal Hodnota As Double, ByVal syPom As Double, ByRef PomSum1 As Double, ByRef strPrint(,) As String, ByRef intRows As Integer)
' Analysis of the prices' effect - 2nd level
  Dim PomIdx    As String
  Dim PomIt     As Integer
  Dim PomIt2    As Integer

  ' ValTP2 and iVar are read from index 1 up to this count, so both must have at least that many
  ' elements.
  PomIt2 = GetVarCount(Tp)

  For PomIt = 1 To PomIt2
    PomIdx = Left(ValTP2(PomIt), 1)
    If PomIdx = ValTP.M Then
      If SLV.iPX(k) = iVar(PomIt) Then
        Call AnalProp_Append(Tp, PomIt, 0, Hodnota, strPrint, intRows)
        PomSum1 = PomSum1 + syPom
      End If
    End If
  Next PomIt

End Sub 'AnalProp2()

''' <summary>
''' An empty QTP marks the sum row: it is labelled with the sum message, and column 2 is left unset.
''' </summary>
Sub AnalProp_Append(ByVal QTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal dblVal As Double, ByRef strPrint(,) As String, ByRef intRows As Integer)
' Append the values of sensitivity when analyzing the prices' effect
  Dim strDesc      As String
  Dim strInfo      As String = ""
  Dim PomStreamIdx As Integer
  Dim PomCompIdx   As Integer

  If QTP <> "" Then
    strDesc = GetItemDesc(QTP, Idx, Idx2)
    strInfo = GetVarDesc(QTP, Idx, Idx2)
   'Check whether it is a virtual output from Solve2() ("V1" instead of "C2,6")
    If QTP = VarTP.V Then
      ' Indices above BDT.A.N are virtual outputs. They are printed under the stream or component
      ' they come from.
      If Idx > BDT.A.N Then
       'Find the variable from which the virtual variable originates
        Call AnalVirtAux(strDesc, PomStreamIdx, PomCompIdx)
        If PomCompIdx = 0 Then 'It is a stream property
          strDesc = GetItemDesc("S", PomStreamIdx, 0)
          strInfo = GetVarDesc("S", PomStreamIdx, 0)
        Else
          strDesc = GetItemDesc("C", PomStreamIdx, PomCompIdx)
          strInfo = GetVarDesc("C", PomStreamIdx, PomCompIdx)
        End If
      End If
    End If
  Else
    strDesc = Msg(1050, -1) 'Sum
  End If

  intRows = intRows + 1
  strPrint(intRows, 0) = FmtTxt(strDesc, 23, True, "", 2)
  strPrint(intRows, 1) = FmtNum(dblVal, 9, 0, "", 0) & " %"
  If (QTP <> "") Then strPrint(intRows, 2) = strInfo

End Sub 'AnalProp_Append()

Function AnalSen(ByVal strFile As String, ByVal intParIdx As Integer, ByVal strMenuItem As String) As Integer
'********************************************************
' Analysis of the Sensitivity
'   Output:  Sensibility - change of S for 10% change of each Y and each X, which factually
'                          says how strongly is each variable determined by Y and X
'********************************************************
  Dim Cel           As Integer
  Dim ParIdx        As Integer
  Dim FileNum       As Integer
  Dim PomStreamIdx  As Integer
  Dim PomCompIdx    As Integer
  Dim TransfIdx     As Integer
  Dim PomStr        As String = ""
  Dim PomWher       As String
  Dim PomVarName    As String
  Dim PomVarDesc    As String

  Dim PomVarUT      As String = ""
  Dim PomVarFact    As Double
  Dim PomError0     As Integer
  Dim intRows       As Integer
  Dim strLength()   As String
  Dim MaxCharLen3   As Integer
  Dim strNoteTmp(,) As String   'The notes (WITHOUT the units of the variants)

  Call CursorWait2Current()

  On Error GoTo LogError
 'Init
  AnalSen = 0 'Failed

 'Open the output file
  FileNum = FreeFile()
  FileOpen(FileNum, strFile, OpenMode.Output)

  Call SaveHeader(FileNum, " ")
  Call SaveImpTime(FileNum, " ")

 'Title
  Call PrintUnderlined(FileNum, " " & Msg(1064, -1), "=")
  PrintLine(FileNum, " ")

  If SLV.nSP = 0 Then 'This should not occur here but well
    PrintLine(FileNum, " " & Msg(1044, -1))
    AnalSen = 110 'Undefined
    GoTo LogQuitOK

  Else
    ParIdx = intParIdx
   'Check for zero record
    If IsEQZero(SLV.SY(ParIdx)) Then
      PrintLine(FileNum, " " & Trim(strMenuItem) & ": " & Msg(1045, -1))
      AnalSen = 110
      GoTo LogQuitOK
    End If

    Call FindCalculated(ParIdx, PomStr, PomStreamIdx, PomCompIdx, TransfIdx)

    Call EntitleVar(strMenuItem, PomStr, PomStreamIdx, PomCompIdx, TransfIdx, PomVarName, PomVarDesc, PomWher)

    PrintLine(FileNum, " " & PomVarName)
    PrintLine(FileNum, " " & PomVarDesc)
    PrintLine(FileNum, " " & PomWher)
    PrintLine(FileNum, " ")

   'The Senstivity
    PrintLine(FileNum, " " & UCase(Msg(1066, -1)) & ":")
    PrintLine(FileNum, " ")

    If PomCompIdx = 0 Then
      PomVarUT = GetVarUnit(PomStr, PomStreamIdx)
    Else
      PomVarUT = BDT.U.Conc
    End If
    PomVarFact = GetVarFact(PomStr, PomStreamIdx, "", 0) 'Converts the units into SI

    If PomStr = "S" OrElse PomStr = "HF" OrElse PomStr = "MF" OrElse PomStr = "M" Then
      PomVarFact = PomVarFact * BDT.StockFact
     'PomStockFact is used so when the user changes the QUnit to STD in BackMix(),
     ' the SolCalcTEP() properly converts the units of the input data and computes with it
     'Note that note PomStockFact is not considered in the GetVarFact function, which is also used
     ' for conversions in Option #2 in the [Units] window and in the List of variables
    End If


    Call PrintUnderlined(FileNum, " " & Msg(1063, -1), "-")

   'Calculate the sensitivity
    On Error GoTo LogError2
    ReDim strNoteTmp(-1, -1)
    PomError0 = AnalSen2(intParIdx, intRows, PomVarUT, PomVarFact, strNoteTmp)
    SenRows = CType(strNoteTmp.Clone(), String(,))
    SenTitle = {UCase(Msg(1064, -1)) & ": " & Trim(PomWher), Msg(1035, -1), Msg(1046, -1), Msg(164, -1), Msg(124, -1)}
    ' AnalSen2 returns True (-1) only when at least one row was filled, so with no rows nothing is
    ' printed between the headers.
    If PomError0 = True Then
      ReDim strLength(intRows)
      For Cel = 0 To intRows
        strLength(Cel) = Trim(strNoteTmp(Cel, 0) & strNoteTmp(Cel, 1) & strNoteTmp(Cel, 2))
        If (MaxCharLen3 < Len(strLength(Cel))) Then
          MaxCharLen3 = Len(strLength(Cel))
        End If
      Next Cel
      For Cel = 0 To intRows
        strLength(Cel) = Left(strLength(Cel) & Space(20), MaxCharLen3)
        PrintLine(FileNum, "  " & strLength(Cel) & "  " & strNoteTmp(Cel, 3))
      Next Cel
    End If
    PrintLine(FileNum, " ")

   'Notes
    PrintLine(FileNum, " " & Msg(1038, -1))
    Dim strNoteVar(,) As String    'The name and type of the studied variable
    Dim strNoteTmp2(,) As String   'The units of the types (Val, ..)
    ReDim strNoteVar(-1, -1)
    ReDim strNoteTmp2(-1, -1)
    ' The notes for the listed types must be collected before the next ReDim, because it discards
    ' the listed rows.
    NotesOnTypes(strNoteTmp, 0, strNoteTmp2)
    ' The array is reused to carry only the studied variable's type, so that its name and type
    ' note come first.
    ReDim strNoteTmp(0, 2)
    strNoteTmp(0, 0) = PomStr
    NotesOnTypes(strNoteTmp, 0, strNoteVar) ' Only for name and type ("P  ")
    PrintLine(FileNum, "  " & strNoteVar(0, 0) & strNoteVar(0, 1))
    For Cel = 0 To UBound(strNoteTmp2, 1)
      If (strNoteTmp2(Cel, 0) = "") Then Exit For
      PrintLine(FileNum, "  " & strNoteTmp2(Cel, 0) & strNoteTmp2(Cel, 1))
    Next Cel
    PrintLine(FileNum, " ")

    On Error GoTo LogError
   'The check is not necessary since it should be always < 100
   ' because of the linearity of the model (doesn't hold true for SolXi())

   'Successfully Solved
    PrintLine(FileNum, " " & Msg(1089, -1))
    PrintLine(FileNum, " ")
    AnalSen = True

  End If

LogQuitOK:
  FileClose(FileNum)
  Call CursorDefault2Current()
  Exit Function

LogError:
  Call QuitProcess("AnalSen")
  PrintLine(FileNum, " " & Msg(1163, -1))
  PrintLine(FileNum, " ")
  FileClose(FileNum)
  Call CursorDefault2Current()
  Exit Function

LogError2:
  Call QuitProcess("AnalSen")
  PrintLine(FileNum, " " & Msg(1163, -1))
  PrintLine(FileNum, " ")
  FileClose(FileNum)
  AnalSen = 111
  Call CursorDefault2Current()
  Exit Function

End Function 'AnalSen()

''' <summary>
''' The function returns -1 when rows were filled and 0 otherwise. The strPrint passed in is
''' replaced by an array sized here.
''' </summary>
Function AnalSen2(ByVal intParIdx As Integer, ByRef intRows As Integer, ByVal VarUT As String, ByVal VarFact As Double, ByRef strPrint(,) As String) As Integer
'********************************************************
' Analysis of the Sensitivity - 2nd level
' VarUT, VarFact  ratio between the units selected by the user and the SI units
'Result:
' strPrint        [Var]    [UT]    [UnitSy]  [Value of Sensitivity]
'   Var    Var. name
'   UT     Unit printed after the variable name
'   UnitSy Unit of the studied variable, multiplied by such a value so it is like % (it is because of the user willing
'           to have the sensitivity for prices in DEM/1000m3 instead of DEM/m3 for example). In the case of SolXi() and
'           variables of type "S", the difference betwen VariantValueIn_SI_units and VariantValueInUserChosenUnits is
'           taken into account in the conversion too  (~"SySen() =/= dblSenVal * Pom").
'           The sensitivity is added if the user selects the REVERSE order too then
'   Value  value of the sensitivity
'********************************************************
  Dim Cel       As Integer
  Dim PomIt     As Integer
  Dim PomIt2    As Integer
  Dim ParIdx    As Integer
  Dim dblSen()  As Double = {} 'For the list of materials

  AnalSen2 = 0 'init
  Call CalcSens(intParIdx, dblSen)

 'Initialize the list of variables
  ParIdx = intParIdx

  Dim PomComp As String = ""

 'Prepare
  intRows = BDT.Strm.N * (1 + BDT.C.N) + BDT.Reac.N * BDT.RNode.N + BDT.T.N + BDT.p.N + BDT.X.N + BDT.Eps.N + BDT.A.N
  ReDim strPrint(intRows, 3)
  intRows = -1

  For Cel = 1 To SLV.NX

   'Process variable and its sensitivity
    Call AnalSen3(Cel, BDT.Strm.Tp, "S", SLV.iHmot, VarUT, VarFact, dblSen, strPrint, intRows)
    For PomIt = 1 To BDT.Strm.N
      If SLV.BilSlo = 1 Then
        If AreCompsBalanced(PomIt) Then
          For PomIt2 = 1 To BDT.C.N
            PomComp = Left(BDT.C.Tp(PomIt, PomIt2), 1)
            If PomComp = ValTP.M And SLV.iPX(Cel) = SLV.iKonc(PomIt, PomIt2) Then
              ' Every row uses the negated sensitivity, the same sign as AnalSen3, so rows of all
              ' types share one sign convention.
              Call AnalSen_Append("C", PomIt, PomIt2, VarUT, VarFact, -dblSen(Cel), strPrint, intRows)
            End If
          Next PomIt2
        End If
      End If
    Next PomIt
    If SLV.BilSlo = 1 And BDT.Reac.N > 0 Then
      For PomIt = 1 To BDT.RNode.N
        For PomIt2 = 1 To BDT.RNode.NR(PomIt)
          If SLV.iPX(Cel) = SLV.IRPOS(PomIt, PomIt2) Then
            Call AnalSen_Append("NR", PomIt, PomIt2, VarUT, VarFact, -dblSen(Cel), strPrint, intRows)
          End If
        Next PomIt2
      Next PomIt
    End If

    Call AnalSen3(Cel, BDT.T.Tp, "T", SLV.iTep, VarUT, VarFact, dblSen, strPrint, intRows)
    Call AnalSen3(Cel, BDT.p.Tp, "P", SLV.iTlak, VarUT, VarFact, dblSen, strPrint, intRows)
    Call AnalSen3(Cel, BDT.X.Tp, "X", SLV.iVlh, VarUT, VarFact, dblSen, strPrint, intRows)
    Call AnalSen3(Cel, BDT.Eps.Tp, "EPS", SLV.iEps, VarUT, VarFact, dblSen, strPrint, intRows)
    Call AnalSen3(Cel, BDT.A.Tp, "V", SLV.iRuz, VarUT, VarFact, dblSen, strPrint, intRows)
   'Add the a-Vars
    For PomIt = BDT.A.N + 1 To BDT.A.N + BDT.nViA
      PomComp = Left(BDT.A.Tp(PomIt), 1)
      If PomComp = ValTP.M And SLV.iPX(Cel) = SLV.iRuz(PomIt) Then
        Call AnalSen_Append("V", PomIt, 0, VarUT, VarFact, -dblSen(Cel), strPrint, intRows)
      End If
    Next PomIt

  Next Cel

  If intRows >= 0 Then
   'Sort to be ordered alphabetically
    Call RedimPreserveStr2(strPrint, intRows, 3)
    Call SortAndOrderArray(0, strPrint, 0)
    AnalSen2 = True
  Else
    ' When no rows were filled, the function returns 0 and strPrint keeps its full size with empty
    ' rows.
    Exit Function
  End If

End Function 'AnalSen2()

Sub AnalSen3(ByVal k As Integer, ByVal ValTP2() As String, ByVal Tp As String, ByVal iVar() As Integer, ByVal VarUT As String, ByVal VarFact As Double, ByVal dblSen() As Double, ByRef strPrint(,) As String, ByRef intRows As Integer)
' Analysis of the Sensitivity - 2nd level
  Dim PomIdx As String
  Dim PomIt2 As Integer
  Dim PomIt  As Integer

  PomIt2 = GetVarCount(Tp)

  For PomIt = 1 To PomIt2
    PomIdx = Left(ValTP2(PomIt), 1)
    If PomIdx = ValTP.M Then
      If SLV.iPX(k) = iVar(PomIt) Then
        Call AnalSen_Append(Tp, PomIt, 0, VarUT, VarFact, -dblSen(k), strPrint, intRows)
      End If
    End If
  Next PomIt

End Sub 'AnalSen3

'================================
Sub AnalSen_Append(ByVal QTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal VarUT As String, ByVal VarFact As Double, ByVal dblSenVal As Double, ByRef strPrint(,) As String, ByRef intRows As Integer)
'================================
' Append the values of sensitivity when analyzing the Sensitivity
  Dim PomVar    As String = GetItemDesc(QTP, Idx, Idx2)
  Dim PomUnits  As String = GetVarDesc(QTP, Idx, Idx2)
  Dim PomVarUT2 As String
  Dim PomVarFact2   As Double
  Dim PomStreamIdx  As Integer
  Dim PomCompIdx    As Integer
 'Check whether it is a virtual output from Solve2() ("V1" instead of "C2,6")
  If QTP = VarTP.V Then
    ' Virtual outputs past BDT.A.N take the name and description of their source stream or
    ' component. The unit and factor below still use QTP and Idx.
    If Idx > BDT.A.N Then
     'Check to which stream the output variable corresponds
      Call AnalVirtAux(PomVar, PomStreamIdx, PomCompIdx)
      If PomCompIdx = 0 Then
        PomVar = GetItemDesc("S", PomStreamIdx, 0)
        PomUnits = GetVarDesc("S", PomStreamIdx, 0)
      Else
        PomVar = GetItemDesc("C", PomStreamIdx, PomCompIdx)
        PomUnits = GetVarDesc("C", PomStreamIdx, PomCompIdx)
      End If
    End If
  End If

  ' The printed unit is the studied variable's unit per unit of the input, matching the conversion
  ' below.
  PomVarUT2 = "[" & VarUT & "] / " & "[" & GetVarUnit(QTP, Idx) & "]"
  PomVarFact2 = GetVarFact(QTP, Idx, "", 0)

  Dim PomSySen As Double
  ' The sensitivity is divided by the studied variable's factor and multiplied by the input's
  ' factor. With 2, VarFact = 1000 and an input factor of 1, the result is 0.002, printed with
  ' three decimals.
  PomSySen = dblSenVal / VarFact * PomVarFact2

  intRows = intRows + 1
  strPrint(intRows, 0) = FmtTxt(PomVar, 23, True, "", 2)
  strPrint(intRows, 1) = FmtNum(PomSySen, 9, 3, "", 0)
  strPrint(intRows, 2) = "  " & PomVarUT2
  strPrint(intRows, 3) = "  " & PomUnits

End Sub 'AnalSen_Append

End Module
End Namespace
