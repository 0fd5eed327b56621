' Loads manually entered rows of the shared string grid Grid2D into the BDT variable tables,
' writes history records from them, and builds import references and label captions. Each grid row
' carries a type code in column 6 and integer indices in columns 7 and 8, which select the BDT
' table and slot. SaveManualValuesToHist first runs UseManualValues, snapshots BDT, then for each
' row copies the opening value into its closing slot through OpeningAsClosing or
' OpeningAsClosingC, saves a history record and restores BDT from the snapshot.
' SetMissingToNonmeas and SetVarNonmeas switch rows of a missing-value grid to ValTP.n and write
' the new type and error text back into that grid.
Namespace Torlafen.Net
Partial Module M54_Import

   '==================================================================================================
   Public Sub UseManualValues(Optional InclVTP As Boolean = False)
      '==================================================================================================
      ' data from Grid2D
      '   grid: 0=type; 1=value; 2=error; 3=Valtp; 4=errspec; 5=errval; 6=alias; 7=strm/prim; 8=comp; 
      '   - input values and error specs go to BDT
      '   - but BDT.VTp()s are copied to grid only if InclVTP = True
      '   - and error values are always computet in a raw and put into grid 5
      '==================================================================================================
      Dim gV, gS, gE As Integer
      ' Grid column indices: 3 is read as the value type, 4 as the number handed to IsAppDbl, and
      ' 5 as the error value text.
      gV = 3
      gS = 4
      gE = 5
      For i As Integer = 0 To UBound(Grid2D)
         ' UBound is fixed for the loop, so this can only be true on the first pass: a one-row
         ' grid whose first cell is blank is treated as empty.
         If UBound(Grid2D) = 0 And Trim(Grid2D(0, 0)) = vbNullString Then Exit Sub
         Dim Tp As String = Grid2D(i, 6)
         ' Val reads the leading number and yields 0 for non-numeric text, so a blank index column
         ' addresses slot 0.
         Dim Str As Integer = Val(Grid2D(i, 7))
         Dim Cp As Integer = Val(Grid2D(i, 8))
         ' The type code is matched as stored, untrimmed and case-sensitive, so a row whose code
         ' matches no case writes nothing.
         Select Case Tp
            Case "S", "M"  ' stream value, temp flow
               ' The value type is overwritten only when InclVTP is True, whereas the value and
               ' the error are written on every call.
               If InclVTP Then BDT.Strm.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.Strm.InV(Str)) Then
               End If
               ' The error is derived from the value-type text and the error text together, so the
               ' result depends on columns 3 and 5.
               BDT.Strm.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "MF", "HF"  ' molar flow, heat flow
               If InclVTP Then BDT.Strm.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.Strm.InV(Str)) Then
               End If
               BDT.Strm.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "C"  ' conc flow
               ' Concentration rows index BDT.C by BDT.MS of the stream index, not by the raw
               ' column 7 value; the component comes from column 8.
               Str = BDT.MS(Str)
               If InclVTP Then BDT.C.Tp(Str, Cp) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.C.InV(Str, Cp)) Then
               End If
               BDT.C.MErr(Str, Cp) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "T"  ' temp value
               If InclVTP Then BDT.T.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.T.InV(Str)) Then
               End If
               BDT.T.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "P"  ' press value
               If InclVTP Then BDT.P.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.P.InV(Str)) Then
               End If
               BDT.P.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "X"  ' steam quality
               If InclVTP Then BDT.X.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.X.InV(Str)) Then
               End If
               BDT.X.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "EPS"  ' EntrainFactor
               If InclVTP Then BDT.Eps.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.Eps.InV(Str)) Then
               End If
               BDT.Eps.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
            Case "V"  ' velocity
               ' Velocity rows are stored in the BDT.A table.
               If InclVTP Then BDT.A.Tp(Str) = UCase(Grid2D(i, gV))
               If Not IsAppDbl(Grid2D(i, gS), BDT.A.InV(Str)) Then
               End If
               BDT.A.MErr(Str) = GetErrVal(Grid2D(i, gV), Grid2D(i, gE))
         End Select
      Next
   End Sub

   '==================================================================================================
   Public Sub SaveManualValuesToHist()
      '==================================================================================================
      Dim gV, gS, gE As Integer
      gV = 3
      gS = 4
      gE = 5
      ' Called with InclVTP False, so grid values and errors reach BDT but value types are left as
      ' they are.
      UseManualValues()
      ' Without history nothing is saved, yet BDT already holds the grid values loaded just above.
      If Not IsHistCreated() Then
         ErrBeep()
         Exit Sub  'no history data- nothing to do (no message)
      End If
      ' Only the first 16 characters of BalTime1 are used to form the date for the history
      ' records.
      Dim strDTM As String = Left(BDT.BalTime1, 16)
      Dim WinDTM As Date = GetWinDateTime(strDTM, False)
      Dim BegDtm As Date = GetBegDtm(WinDTM)
      Dim Uni As String = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
      ' The snapshot is taken after UseManualValues, so each restore returns BDT to the
      ' grid-loaded state rather than the state before this call.
      Dim XBDT As TypeBDT = CType(CloneObj(BDT), TypeBDT)  ' remember BDT content
      '...................................................................
      For i As Integer = 0 To UBound(Grid2D)
         Try
            ' Same single-blank-row test as in UseManualValues; it can only be true on the first
            ' pass.
            If UBound(Grid2D) = 0 And Trim(Grid2D(0, 0)) = vbNullString Then Exit For
            Dim Tp As String = Grid2D(i, 6)
            Dim Str As Integer = Val(Grid2D(i, 7))
            Dim Cp As Integer = Val(Grid2D(i, 8))
            Select Case Tp
               ' Only these type codes produce history records; rows coded MF or HF match no case
               ' here and save nothing.
               Case "S", "M"  ' stream value
                  ' Str is passed ByRef as the closing index, so after this call it holds the
                  ' closing slot that SaveHistSRec then writes.
                  OpeningAsClosing("S", BDT.Strm.ID(Str), Str, 0, Str)
                  SaveHistSRec(False, BegDtm, Str, Uni)
               Case "C"  ' conc value
                  ' A concentration record is saved only when BDT.EnS of the stream is 0; Str and
                  ' Cp both come back as closing indices.
                  If BDT.EnS(Str) = 0 Then
                     OpeningAsClosingC(BDT.C.ID(Cp), Str, Cp, Str, Cp)
                     SaveHistCRec(False, BegDtm, Str, Cp)
                  End If
               Case "T"  ' temp value
                  OpeningAsClosing("T", BDT.T.ID(Str), Str, 0, Str)
                  SaveHistTRec(False, BegDtm, Str)
               Case "P"  ' press value
                  OpeningAsClosing("P", BDT.P.ID(Str), Str, 0, Str)
                  SaveHistPRec(False, BegDtm, Str)
               Case "X"  ' steam quality
                  OpeningAsClosing("X", BDT.X.ID(Str), Str, 0, Str)
                  SaveHistXRec(False, BegDtm, Str)
               Case "EPS"  ' entrain factor
                  OpeningAsClosing("EPS", BDT.Eps.ID(Str), Str, 0, Str)
                  SaveHistEpsRec(False, BegDtm, Str)
               Case "V"  ' forced velocity
                  OpeningAsClosing("V", BDT.A.ID(Str), Str, 0, Str)
                  SaveHistVRec(False, BegDtm, Str)
            End Select
            '................................................
            BDT = CType(CloneObj(XBDT), TypeBDT)
         Catch ex As Exception
            ' A row that throws is skipped with a beep; BDT is restored and the next row follows.
            ErrBeep()
            ' A failed row still restores the snapshot so the following rows start from the same
            ' BDT state.
            BDT = CType(CloneObj(XBDT), TypeBDT)
         End Try
      Next i
      '...................................................................
   End Sub

   '==================================================================================================
   Public Sub OpeningAsClosing(ByVal VarType As String, ByVal strOpeningID As String,
                   ByVal OpeningIdx As Integer, ByVal OpeningIdx2 As Integer, ByRef ClosingIdx As Integer)
      '==================================================================================================
      Dim strClosingID As String = ""  ' converts opening val of row1 to closing val of row2
      ' The closing slot gets the opening input value as both input and output, the ValTP.f type
      ' and a zero error.
      Dim x As Double
      ' IDs without the "&PZ" marker map onto themselves; otherwise the part returned by
      ' LineSplitting is looked up by GetVarPos to find the closing slot.
      If InStr(strOpeningID, "&PZ") = 0 Then
         strClosingID = strOpeningID
         ClosingIdx = OpeningIdx
      Else
         LineSplitting(strOpeningID, "&PZ", strClosingID, "")
         ClosingIdx = GetVarPos(VarType, strClosingID, "")
      End If
      ' The value is read before any write, so when closing and opening are the same slot the
      ' copied value is unchanged.
      x = GetVarInpValue(VarType, OpeningIdx, OpeningIdx2)
      SetVarInpValue(VarType, ClosingIdx, OpeningIdx2, x)
      SetVarOutValue(VarType, ClosingIdx, OpeningIdx2, x)
      SetValType(VarType, ClosingIdx, OpeningIdx2, ValTP.f)  ' filled by history
      SetVarError(VarType, ClosingIdx, OpeningIdx2, 0.0)
   End Sub

   '==================================================================================================
   Public Sub OpeningAsClosingC(ByVal strOpeningID As String,
                 ByVal OpeningIdx As Integer, ByVal OpeningIdx2 As Integer,
                 ByRef ClosingIdx As Integer, ByRef ClosingIdx2 As Integer)
      '==================================================================================================
      Dim strClosingID As String = ""  ' converts opening val of row1 to closing val of row2
      ' Resolves the closing component index here, while the closing stream index is resolved by
      ' the nested OpeningAsClosing call.
      Dim x As Double
      If InStr(strOpeningID, "&PZ") = 0 Then
         strClosingID = strOpeningID
         ClosingIdx2 = OpeningIdx2
      Else
         LineSplitting(strOpeningID, "&PZ", strClosingID, "")
         ' GetVarPos with type "C" yields a component position, which becomes ClosingIdx2.
         ClosingIdx2 = GetVarPos("C", strClosingID, "")
      End If
      ' The concentration is read before the stream conversion below writes anything into BDT.
      x = GetVarInpValue("C", OpeningIdx, OpeningIdx2)
      ' The stream itself is converted as type "S" as well, so its value, type and error in the
      ' closing stream slot are overwritten too.
      OpeningAsClosing("S", BDT.Strm.ID(OpeningIdx), OpeningIdx, 0, ClosingIdx)
      ClosingIdx = BDT.MS(ClosingIdx)  ' variable ClosingIdx was mainstream before
      ' The concentration is written at the closing stream slot but at the opening component index
      ' OpeningIdx2; ClosingIdx2 is returned without being used here.
      SetVarInpValue("C", ClosingIdx, OpeningIdx2, x)
      SetVarOutValue("C", ClosingIdx, OpeningIdx2, x)
      SetValType("C", ClosingIdx, OpeningIdx2, ValTP.f)  ' filled by history
      SetVarError("C", ClosingIdx, OpeningIdx2, 0.0)
   End Sub

   '==================================================================================================
   Public Sub SetMissingToNonmeas(ByRef Miss2D(,) As String)
      '==================================================================================================
      ' missing values are not measured, values supposed to be estimated or calc. etc.; not important
      '   grid columns: 0=type; 1=value; 2=error; 3=Valtp; 4=errspec; 5=errval; 6=alias; 7=strm/prim; 8=comp; 
      '   - BDT values from grid are already established, actual values are not modified
      '==================================================================================================
      If Trim(Miss2D(0, 0)) = vbNullString Then Exit Sub
      ' set missing values to default and recalc errors
      For i As Integer = 0 To UBound(Miss2D)
         ' Unlike UseManualValues, the type code is trimmed and upper-cased here before dispatch.
         Dim Tp As String = UCase(Trim(Miss2D(i, 6)))
         Dim Str As Integer = Val(Miss2D(i, 7))
         Dim Cp As Integer = Val(Miss2D(i, 8))
         SetVarNonmeas(Tp, Str, Cp)
         ' Column 3 is refreshed from BDT, so rows that SetVarNonmeas skipped show their unchanged
         ' type.
         Miss2D(i, 3) = GetValType(Tp, Str, Cp)
         ' Column 5 is rebuilt from the new type and BDT's current error, which SetVarNonmeas may
         ' have reset to 0.
         Miss2D(i, 5) = GetErrStr(Miss2D(i, 3), GetVarError(Tp, Str, Cp))
      Next
   End Sub

   '==================================================================================================
   Public Sub SetVarNonmeas(ByVal VarTP As String, ByVal i As Integer, ByVal j As Integer)
      '==================================================================================================
      ' change varTp to nonmeas entirely, provide default value,
      ' units in Grids are not converted- so not in BDT either; so same unit as in grid (UnitNonmeas)
      '==================================================================================================
      Dim x As Double
      ' Variables whose type is already ValTP.z are left untouched; any other type, including
      ' unknown codes reaching Case Else, is converted.
      Select Case VarTP
         Case "S", "MF", "HF", "M"
            If BDT.Strm.Tp(i) = ValTP.z Then Exit Sub
         Case "C"
            ' Concentrations are converted only where the stream index equals its BDT.MS entry.
            If i <> BDT.MS(i) Then Exit Sub
            If BDT.C.Tp(i, j) = ValTP.z Then Exit Sub
         Case "T"
            If BDT.T.Tp(i) = ValTP.z Then Exit Sub
         Case "P"
            If BDT.P.Tp(i) = ValTP.z Then Exit Sub
         Case "X"
            If BDT.X.Tp(i) = ValTP.z Then Exit Sub
         Case "EPS"
            If BDT.Eps.Tp(i) = ValTP.z Then Exit Sub
         Case "V"
            If BDT.A.Tp(i) = ValTP.z Then Exit Sub
         Case Else
      End Select
      ' The type is set first, so the zero error and ImproveZeroGuess below act on a ValTP.n
      ' variable.
      SetValType(VarTP, i, j, ValTP.n)   ' if not, nonmeas
      SetVarError(VarTP, i, j, 0.0)     ' set default error for ValTP.n
      ' The current input value is passed through ImproveZeroGuess for ValTP.n and written back in
      ' place.
      x = GetVarInpValue(VarTP, i, j)
      ImproveZeroGuess(VarTP, ValTP.n, "", x)
      SetVarInpValue(VarTP, i, j, x)
   End Sub

   '==================================================================================================
   Public Function IMP_Pack(ByVal SrcID As String, ByVal MTag As String, ByVal MUnit As String,
                  ByVal MinVal As String, ByVal LastVal As String, ByVal MasterTag As String) As String
      '==================================================================================================
      ' minval  = "L->9999" || ""
      '==================================================================================================
      SrcID = Trim(SrcID)
      ' A blank source or tag returns Nothing, the default of a String function exited early.
      If SrcID = vbNullString Then Exit Function
      MTag = Trim(MTag)
      If MTag = vbNullString Then Exit Function
      Dim strRes As String
      strRes = SrcID & ":" & MTag
      MUnit = Trim(MUnit)
      ' MinVal and the "L" flag are appended only when a unit is given. Example: " DB1 ", "T100",
      ' "°C", "", "x", "" gives "DB1:T100[°C]L".
      If MUnit <> vbNullString Then
         strRes &= "[" & MUnit & "]"
         strRes &= MinVal
         If LastVal <> vbNullString Then strRes &= "L"
      End If
      MasterTag = Trim(MasterTag)
      If MasterTag <> vbNullString Then  ' wert[(Si)]-> replace
         ' The master tag is rewritten by ConvertReferences before it is appended to the result.
         MasterTag = ConvertReferences(MasterTag, True) ' $wert;[(Si)]->$i.wert 
         strRes &= MasterTag
      End If
      Return Trim(strRes)
   End Function


   '==================================================================================================
   Public Sub SetVarImpRef(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal strRef As String)
      '==================================================================================================
      Select Case VarTP
         Case "S", "MF", "HF", "M"
            BDT.Strm.ImpRef(Idx) = strRef
         Case "C"
            ' Concentration references are stored only where the stream index equals its BDT.MS
            ' entry; other types are stored unconditionally.
            If Idx = BDT.MS(Idx) Then
               BDT.C.ImpRef(Idx, Idx2) = strRef
            End If
         Case "T"
            BDT.T.ImpRef(Idx) = strRef
         Case "P"
            BDT.P.ImpRef(Idx) = strRef
         Case "X"
            BDT.X.ImpRef(Idx) = strRef
         Case "EPS"
            BDT.Eps.ImpRef(Idx) = strRef
         Case "V"
            BDT.A.ImpRef(Idx) = strRef
         ' "QMIN" and unknown codes store nothing.
         Case "QMIN"
         Case Else
      End Select
   End Sub


   '==================================================================================================
   Public Function GetAnyForImport() As String
      '==================================================================================================
      Dim NS As Integer = 0
      Dim VarType As String = ""
      ' Checks the tables in fixed order and returns the first type with entries; concentrations
      ' are not considered, and "" means every table checked is empty.
      If BDT.Strm.n > 0 Then
         NS = BDT.Strm.n
         VarType = "S"
      ElseIf BDT.T.n > 0 Then
         NS = BDT.T.n
         VarType = "T"
      ElseIf BDT.P.n > 0 Then
         NS = BDT.P.n
         VarType = "P"
      ElseIf BDT.X.n > 0 Then
         NS = BDT.X.n
         VarType = "X"
      ElseIf BDT.Eps.n > 0 Then
         NS = BDT.Eps.n
         VarType = "EPS"
      ElseIf BDT.A.n > 0 Then
         NS = BDT.A.n
         VarType = "V"
      End If
      If NS < 1 Then Return "" Else Return VarType
   End Function

   '==================================================================================================
   Public Function AreTaskSourcesOK(ByVal strDTM2 As String) As Boolean
      '==================================================================================================
      Dim i As Integer
      Dim SL2D(-1, -1) As String
      Dim SL1D(-1) As String
      ' TaskSources_List fills SL2D; a blank first cell means the task has no sources and the
      ' result is True.
      TaskSources_List(SL2D)
      If Trim(SL2D(0, 0)) <> vbNullString Then  ' 1.pos=alias, 2.pos=sourceid, 3.pos=dtm
         ReDim SL1D(UBound(SL2D))
         For i = 0 To UBound(SL2D)
            ' Only column 0 of each source row is handed to AreSourcesAvailable.
            SL1D(i) = SL2D(i, 0)
         Next
         If Not AreSourcesAvailable(SL1D, strDTM2) Then Return False
      End If
      Return True
   End Function

   '==================================================================================================
   Public Function GetConcLabelColor(ByVal StrmPos As Integer) As Color
      '==================================================================================================
      Dim R, G, B As Integer
      ' The stream's colour string is split by DemountRGB into the three channels of an opaque
      ' colour.
      Dim strRGB As String = GetStrmColor(StrmPos)
      DemountRGB(strRGB, R, G, B)
      Return Color.FromArgb(R, G, B)
   End Function

   '==================================================================================================
   Public Function GetConcLabelCaption(ByVal StrmPos As Integer, Optional ByVal AddBrackets As Boolean = True) As String
      '==================================================================================================
      Dim NormCp As Integer = BDT.ConcBas(BDT.MS(StrmPos))
      Dim strCp As String = GetConcCaption(StrmPos)
      ' EnS of 0 selects the concentration unit plus its description; any other value selects the
      ' heat-flow unit.
      If BDT.EnS(StrmPos) = 0 Then
         strCp &= "   " & GetTaskUnit("C", AddBrackets) & " " & GetConcUnitsDesc(NormCp) & ""
      Else
         strCp &= "   " & GetTaskUnit("HF", AddBrackets) & ""
      End If
      If AddBrackets Then
         ' Example: a caption "X   [C]" becomes "   [ X   [C] ]" after trimming and wrapping.
         strCp = "   [ " & Trim(strCp) & " ]"
      Else
         If strCp Is Nothing Then strCp = ""  ' otherwise generates NULL string error
      End If
      Return strCp
   End Function

   '==================================================================================================
   Public Function GetConcCaption(ByVal StrmPos As Integer) As String
      '==================================================================================================
      Dim strCp As String = ""
      ' Stream position 0 or a single BDT.C entry yields an empty caption.
      If StrmPos = 0 Then Return strCp
      If BDT.C.n = 1 Then Return strCp   'substance not available
      ' conc
      If BDT.EnS(StrmPos) = 0 Then   'Entrainment =0   #Fall 4
         strCp = Msg(132, -1) & " """ & BDT.Strm.ID(StrmPos) & """ :  " & Msg(170, -1)
         ' When the stream's BDT.MS entry points elsewhere, the caption is rebuilt with a
         ' different message and names both streams.
         If BDT.MS(StrmPos) <> StrmPos Then
            strCp = Msg(304, -1) & " """ & BDT.Strm.ID(StrmPos) & """  (" & Msg(1689, -1) & " """ & BDT.Strm.ID(BDT.MS(StrmPos)) & """) :  " & Msg(170, -1)
         End If
      Else
         strCp = Msg(1690, -1)
      End If
      Return strCp
   End Function

   '==================================================================================================
   Public Function GetReacCaption(ByVal NodePos As Integer) As String
      '==================================================================================================
      Dim strRe As String = ""
      ' Non-positive node positions yield an empty caption; otherwise the node ID is placed
      ' between two message texts.
      If NodePos <= 0 Then Return strRe
      strRe = Msg(50, -1) & " " & BDT.Node.ID(NodePos) & " :  " & Msg(54, -1)
      Return strRe
   End Function

   '==================================================================================================
   Public Function GetImbalCaption(ByVal NodePos As Integer) As String
      '==================================================================================================
      Dim strIm As String = ""
      ' Built like GetReacCaption, differing only in the second message number.
      If NodePos <= 0 Then Return strIm
      strIm = Msg(50, -1) & " " & BDT.Node.ID(NodePos) & " :  " & Msg(2084, -1)
      Return strIm
   End Function

End Module
End Namespace
