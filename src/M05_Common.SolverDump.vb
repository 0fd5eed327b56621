' Writes a readable text dump of the global solver state SLV to a file beside the working file,
' deletes that dump on request, and applies deleted-record entries to the history after a save.
' VypisSLV and SmazVypisSLV build the same path from WRK.Path, WRK.JustName, a caller-given suffix
' and ".SLV". A dump written with one suffix is therefore removed by passing the same suffix, and
' an empty suffix makes both routines do nothing. UpdateHistory reads BDT.DelRec and calls
' DeleteHistVar for each entry while the history is open. It then closes the history and sets
' HDB.Present.
Namespace Torlafen.Net
Partial Module M05_Common

  ''' <summary>
  ''' The dump starts with a version line and labelled scalar settings and counters. It then writes
  ''' each listed array of SLV one element per line under a caption, and ends with the two status
  ''' flags. WriteLine writes its arguments comma-separated on one line, so each scalar line pairs a
  ''' value with its caption.
  ''' </summary>
  Sub VypisSLV(Privesek As String)
    ' An empty suffix is the switch that turns dumping off, so callers pass "" to skip it without
    ' a separate flag.
    If Privesek = "" Then Exit Sub
    Dim SLVc As TypeSLV
    ' A snapshot of SLV is taken before any output and assigned back to SLV at Konec, on both the
    ' normal and the error path.
    SLVc = CType(CloneObj(SLV), TypeSLV)

    Dim s As String
    Dim i, iostat, j As Integer

    ' Example: Path "work\", JustName "plant" and suffix "_a" give "work\plant_a.SLV".
    s = WRK.Path & WRK.JustName & Privesek & ".SLV"
    ' Any old dump with the same name is deleted before writing. This runs before On Error, so a
    ' failure here is not routed to Konec.
    KillFile(s)

    ' From here any run-time error jumps straight to Konec, for example UBound on an array that
    ' was never dimensioned. The partly written dump is still closed and kept.
    On Error GoTo Konec

    ' FreeFile returns an unused file number, so the dump does not collide with other files opened
    ' through the VB file functions.
    iostat = FreeFile()
    FileOpen(iostat, s, OpenMode.Output)
    WriteLine(iostat, GetCurVersion())
    WriteLine(iostat, "Parameters for Solver (defined just before running):")
    WriteLine(iostat, "(0 for No, 1 for Yes)")
    WriteLine(iostat, SLV.BilTep, "0/1 - heat balance")
    WriteLine(iostat, SLV.BilKin, "0/1 - kinetic energy balance")
    WriteLine(iostat, SLV.BilSlo, "0/1 - components balance")
    WriteLine(iostat, SLV.HydrVyp, "0/1 - hydraulic calculations")
    WriteLine(iostat, SLV.UzivVyp, "0/1 - user defined functions")
    WriteLine(iostat, SLV.BezNorm, "0/1 - normalization of equations")
    WriteLine(iostat, "")
    WriteLine(iostat, "Limits: (same as in TypeCFG)")
    WriteLine(iostat, SLV.QXB, "max.mean increase of variables in iteration")
    WriteLine(iostat, SLV.QEB, "max.residual for QEQ")
    WriteLine(iostat, SLV.QNH, "norm for hydraulic calculations")
    WriteLine(iostat, SLV.SQPD, "0/1 - Sequential Quadratic Programming Delta")
    WriteLine(iostat, SLV.SQP, "number of iterations for SQP")
    WriteLine(iostat, SLV.IterMax, "maximum number of iterations")
    WriteLine(iostat, SLV.IterTwice, "0/1 - maximum number of iterations doubled")
    WriteLine(iostat, SLV.EpsA, "test value - lesser abs. value handled as zero")
    WriteLine(iostat, SLV.EpsR, "test value for Gauss-Jordan elimination")
    WriteLine(iostat, SLV.StatusMax, "results up to this limit understood as credible")
    WriteLine(iostat, "")
    WriteLine(iostat, "Quadratic characteristics of precision:")
    WriteLine(iostat, SLV.QX, "measured variables")
    WriteLine(iostat, SLV.QY, "unmeasured variables")
    WriteLine(iostat, SLV.QEQ, "model equations (sum of squares of GC)")
    WriteLine(iostat, SLV.QMIN, "sum of squares of measured variables")
    WriteLine(iostat, SLV.ChiKrit, "critical value of QMIN")
    WriteLine(iostat, SLV.SRatio, "square root of ratio of variances SV to S")
    WriteLine(iostat, "")
    WriteLine(iostat, "Numbers of variables/equations/iterations:")
    WriteLine(iostat, SLV.NEQ, "model equations")
    WriteLine(iostat, SLV.NX, "measured variables")
    WriteLine(iostat, SLV.NY, "unmeasured variables")
    WriteLine(iostat, SLV.NNBil, "balanced nodes")
    WriteLine(iostat, SLV.HMY, "equations with unmeas. variables after elimination")
    WriteLine(iostat, SLV.nNOV, "unobservable variables")
    WriteLine(iostat, SLV.nSP, "observable variables")
    WriteLine(iostat, SLV.IterX, "degree of redundancy")
    WriteLine(iostat, SLV.PrevIT, "number of iterations before previous step SQP")
    WriteLine(iostat, "")
    WriteLine(iostat, "Pointers/positions:")
    WriteLine(iostat, SLV.IT, "current iteration step")
    WriteLine(iostat, SLV.iEQ, "current model equation")
    WriteLine(iostat, SLV.KGX, "current derivative of measured variable")
    WriteLine(iostat, SLV.KGY, "current derivative of unmeasured variable")
    WriteLine(iostat, "")
    WriteLine(iostat, "Vectors of pointers:")
    WriteLine(iostat, "")
    WriteLine(iostat, "pointers at vector GY()")
    WriteLine(iostat, "")
    ' Two-dimensional arrays are flattened row by row, first index outer, with one element per
    ' line and no row markers. Reading the dump back therefore needs both bounds. Example: IY with
    ' bounds (1,2) gives six lines in the order (0,0),(0,1),(0,2),(1,0),(1,1),(1,2).
    For i = 0 To UBound(SLV.IY, 1)
      For j = 0 To UBound(SLV.IY, 2)
        WriteLine(iostat, SLV.IY(i, j))
      Next
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "pointers at vector GX()")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.IX, 1)
      For j = 0 To UBound(SLV.IX, 2)
        WriteLine(iostat, SLV.IX(i, j))
      Next
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "pointers at i-th X in GX()")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.iGX, 1)
      WriteLine(iostat, SLV.iGX(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "pointers at i-th Y in GY()")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.iGY, 1)
      WriteLine(iostat, SLV.iGY(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "pointers at observable variables")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.iSP, 1)
      WriteLine(iostat, SLV.iSP(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "Matrices in the form of vectors:")
    WriteLine(iostat, "")
    WriteLine(iostat, "matrix of derivatives of measured variables")
    ' Loops start at index 0, so element 0 is written even for arrays used from 1; a vector with
    ' UBound 4 yields five lines.
    For i = 0 To UBound(SLV.GX, 1)
      WriteLine(iostat, SLV.GX(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "matrix of derivatives of unmeasured variables")
    For i = 0 To UBound(SLV.GY, 1)
      WriteLine(iostat, SLV.GY(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "square matrix AFAT for inversion (IINV=1)")
    For i = 0 To UBound(SLV.GR, 1)
      For j = 0 To UBound(SLV.GR, 2)
        WriteLine(iostat, SLV.GR(i, j))
      Next
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "triangular matrix AFAT for inversion (IINV=2)")
    For i = 0 To UBound(SLV.GRS, 1)
      WriteLine(iostat, SLV.GRS(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "item i holds number of original X in column i")
    For i = 0 To UBound(SLV.iPX, 1)
      WriteLine(iostat, SLV.iPX(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "item i holds number of original Y in column i")
    For i = 0 To UBound(SLV.iPY, 1)
      WriteLine(iostat, SLV.iPY(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "item j holds number of original equation in row i")
    For i = 0 To UBound(SLV.jPY, 1)
      WriteLine(iostat, SLV.jPY(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "vector of right-hand sides (RHS)")
    For i = 0 To UBound(SLV.GC, 1)
      WriteLine(iostat, SLV.GC(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "reserve vector of RHS")
    For i = 0 To UBound(SLV.GCres, 1)
      WriteLine(iostat, SLV.GCres(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "variances of measured variables")
    For i = 0 To UBound(SLV.S, 1)
      WriteLine(iostat, SLV.S(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "variances of adjustments (corrections)")
    For i = 0 To UBound(SLV.SV, 1)
      WriteLine(iostat, SLV.SV(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "variances of Y()")
    For i = 0 To UBound(SLV.SY, 1)
      WriteLine(iostat, SLV.SY(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "adjustments for measured variables")
    For i = 0 To UBound(SLV.Y, 1)
      WriteLine(iostat, SLV.Y(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "original Y()")
    For i = 0 To UBound(SLV.Ypuv, 1)
      WriteLine(iostat, SLV.Ypuv(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "Lagrange multipliers in SL mode")
    For i = 0 To UBound(SLV.GL, 1)
      WriteLine(iostat, SLV.GL(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "adjustments")
    For i = 0 To UBound(SLV.GV, 1)
      WriteLine(iostat, SLV.GV(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "original GV()")
    For i = 0 To UBound(SLV.GVpuv, 1)
      WriteLine(iostat, SLV.GVpuv(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "measured values")
    For i = 0 To UBound(SLV.xPlus, 1)
      WriteLine(iostat, SLV.xPlus(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "current reconciled values")
    For i = 0 To UBound(SLV.xVyr, 1)
      WriteLine(iostat, SLV.xVyr(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "differences between xVyr and xPlus")
    For i = 0 To UBound(SLV.VK, 1)
      WriteLine(iostat, SLV.VK(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "Lagrange multipliers in SSD mode")
    For i = 0 To UBound(SLV.GL1, 1)
      WriteLine(iostat, SLV.GL1(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "extension of node reaction: RExt(reactor,reaction)")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.RExt, 1)
      For j = 0 To UBound(SLV.RExt, 2)
        WriteLine(iostat, SLV.RExt(i, j))
      Next
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "Serial numbers of variables in X-Y system:")
    WriteLine(iostat, "")
    WriteLine(iostat, "flow-rates")
    For i = 0 To UBound(SLV.iHmot, 1)
      WriteLine(iostat, SLV.iHmot(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "concentrations")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.iKonc, 1)
      For j = 0 To UBound(SLV.iKonc, 2)
        WriteLine(iostat, SLV.iKonc(i, j))
      Next
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "temperatures")
    For i = 0 To UBound(SLV.iTep, 1)
      WriteLine(iostat, SLV.iTep(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "pressures")
    For i = 0 To UBound(SLV.iTlak, 1)
      WriteLine(iostat, SLV.iTlak(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "steam wetnesses")
    For i = 0 To UBound(SLV.iVlh, 1)
      WriteLine(iostat, SLV.iVlh(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "roughnesses of pipe walls")
    For i = 0 To UBound(SLV.iEps, 1)
      WriteLine(iostat, SLV.iEps(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "auxiliary variables")
    For i = 0 To UBound(SLV.iRuz, 1)
      WriteLine(iostat, SLV.iRuz(i))
    Next

    WriteLine(iostat, "")
    WriteLine(iostat, "extents of reactions")
    WriteLine(iostat, "")
    For i = 0 To UBound(SLV.IRPOS, 1)
      For j = 0 To UBound(SLV.IRPOS, 2)
        WriteLine(iostat, SLV.IRPOS(i, j))
      Next
    Next

    WriteLine(iostat, "")
    ' The two status flags close the dump, so a file that ends before these lines was cut short by
    ' an error.
    WriteLine(iostat, SLV.TaskSolved, "task solved successfully")
    WriteLine(iostat, SLV.TooMuchIter, "too much iterations")

' This label is reached both by falling through and by the On Error jump; FileClose releases the
' number obtained from FreeFile.
Konec: FileClose(iostat)
    ' SLV is reassigned from the snapshot taken at the start, passing through CloneObj again.
    SLV = CType(CloneObj(SLVc), TypeSLV)
  End Sub

  ''' <summary>
  ''' Deletes the dump that VypisSLV wrote with the same suffix; an empty suffix does nothing,
  ''' matching VypisSLV.
  ''' </summary>
  Sub SmazVypisSLV(Privesek As String)
    Dim s As String
    If Privesek = "" Then Exit Sub
    s = WRK.Path & WRK.JustName & Privesek & ".SLV"
    KillFile(s)
  End Sub

  ''' <summary>
  ''' Its Czech note says it runs after saving and updates variables deleted with DELETE in the
  ''' history. Entries of BDT.DelRec are used from index 1, and index 0 is never read.
  ''' </summary>
  Public Sub UpdateHistory()

    'spusteno po ulozeni
    'aktualizuje pripadne vymazane veliciny (DELETE) v historii

    Dim r As Integer
    Dim i, id, ID2 As Integer
    Dim s As String

    Try
      ' UBound of 0 means only the unused slot 0 exists, so there is nothing to delete. If DelRec
      ' was never dimensioned, UBound throws and the Catch returns quietly.
      r = UBound(BDT.DelRec)
      If r = 0 Then Return
    Catch ex As Exception
      Return
    End Try

    ' Nothing happens unless a history is present; IsHistPresent is called with an empty argument.
    If IsHistPresent("") Then
      ' Deletions are applied only when the history is open, but the history is closed and
      ' HDB.Present is set either way.
      If IsHistOpen() Then
        ' Each record supplies a type Tp and two ids, ID and ID2, passed unchanged to
        ' DeleteHistVar in array order.
        For i = 1 To UBound(BDT.DelRec)
          s = BDT.DelRec(i).Tp
          id = BDT.DelRec(i).ID
          ID2 = BDT.DelRec(i).ID2
          DeleteHistVar(s, id, ID2)
        Next i
      End If
      ' CloseHistory gets True, and HDB.Present is then set to True whether or not any deletions
      ' ran.
      CloseHistory(True)
      HDB.Present = True
    End If

  End Sub

End Module
End Namespace
