' Keeps the module's data arrays sized to the counts of model items, sets version-dependent limits
' and solver run flags, and reads the RECON.LIC license into TSK. EnhanceVarCount raises a count,
' and UpdateArrays later compares each count with its n_Old snapshot. It resizes only the arrays
' whose counts changed and then stores new snapshots, so repeated calls with no count change do no
' work. For the license, SetBlowKey is called immediately before IsLicensedB, which reads and
' decrypts four fields. IsAppLicenseOK or CheckLicense then copy the results into TSK or leave TSK
' cleared.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO


Namespace Torlafen.Net
Partial Module M03_Declar2

    Sub RedimPresTargets(ByVal nTrgs As Integer)

        ' Every TRG array gets the same upper bound nTrgs, keeping existing values, so index k
        ' refers to the same target in all of them; nTrgs = 3 gives four slots, 0 to 3.
        ReDim Preserve TRG.ID(nTrgs)
        ReDim Preserve TRG.TRG(nTrgs)
        ReDim Preserve TRG.FMT(nTrgs)
        ReDim Preserve TRG.BASIS(nTrgs)
        ReDim Preserve TRG.VSIZE(nTrgs)
        ReDim Preserve TRG.VTAB(nTrgs)
        ReDim Preserve TRG.VCOL(nTrgs)
        ReDim Preserve TRG.MF(nTrgs)
        ReDim Preserve TRG.C(nTrgs)
        ReDim Preserve TRG.HF(nTrgs)
        ReDim Preserve TRG.M(nTrgs)
        ReDim Preserve TRG.T(nTrgs)
        ReDim Preserve TRG.P(nTrgs)
        ReDim Preserve TRG.X(nTrgs)
        ReDim Preserve TRG.Eps(nTrgs)
        ReDim Preserve TRG.A(nTrgs)
        ReDim Preserve TRG.HTC(nTrgs)
        ReDim Preserve TRG.Q(nTrgs)
        ReDim Preserve TRG.Re(nTrgs)
        ReDim Preserve TRG.QMIN(nTrgs)
        ReDim Preserve TRG.Delim(nTrgs)
        ReDim Preserve TRG.PREF(nTrgs)
        ReDim Preserve TRG.Msrd(nTrgs)
        ReDim Preserve TRG.CALC(nTrgs)
        ReDim Preserve TRG.AbsErr(nTrgs)
        ReDim Preserve TRG.DELIM2(nTrgs)
        ReDim Preserve TRG.PREF2(nTrgs)
        ReDim Preserve TRG.CSV(nTrgs)

    End Sub

    ''' <summary>
    ''' Raises one count by one for the given code; the array itself is not resized until
    ''' UpdateArrays runs. Any unlisted code is ignored.
    ''' </summary>
    Sub EnhanceVarCount(ByVal TheType As String)
        Select Case TheType
            Case "R" : BDT.Reac.n += 1
            Case "F" : BDT.F.n += 1
            Case "S" : BDT.Strm.n += 1
            Case "T" : BDT.T.n += 1
            Case "P" : BDT.P.n += 1
            Case "X" : BDT.X.n += 1
            Case "EPS" : BDT.Eps.n += 1
            ' The code "V" raises BDT.A.n, not a counter named V.
            Case "V" : BDT.A.n += 1
            Case "C" : BDT.C.n += 1
            Case "SRC" : src.n += 1
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Each single-count resize runs only when n differs from n_Old. The paired resizes below read
    ''' both the new counts and the old snapshots. For that reason, every n_Old is overwritten only
    ''' after all resizes are done.
    ''' </summary>
    Sub UpdateArrays()

        If BDT.Eps.n <> BDT.Eps.n_Old Then RedimPresEps(BDT.Eps.n)
        If BDT.A.n <> BDT.A.n_Old Then RedimPresAux(BDT.A.n)
        If BDT.X.n <> BDT.X.n_Old Then RedimPresWetness(BDT.X.n)
        If BDT.F.n <> BDT.F.n_Old Then RedimPresFuncs(BDT.F.n)
        If (BDT.Exch.n <> BDT.Exch.n_Old) Then RedimPresExchs(BDT.Exch.n)
        If (BDT.Node.n <> BDT.Node.n_Old) Then RedimPresNodes(BDT.Node.n)
        If (BDT.HNode.n <> BDT.HNode.n_Old) Then RedimPresHNodes1(BDT.HNode.n)
        If (BDT.P.n <> BDT.P.n_Old) Then RedimPresPress(BDT.P.n)
        If (BDT.Strm.n <> BDT.Strm.n_Old) Then RedimPresStrms(BDT.Strm.n)
        If (BDT.T.n <> BDT.T.n_Old) Then RedimPresTemps(BDT.T.n)
        If (BDT.Com.n <> BDT.Com.n_Old) Then RedimPresDescs(BDT.Com.n)
        If (BDT.UDE.n <> BDT.UDE.n_Old) Then RedimPresUDE(BDT.UDE.n)
        If (BDT.Group.n <> BDT.Group.n_Old) Then RedimPresG(BDT.Group.n)
        If BDT.Yield.n <> BDT.Yield.n_Old Then RedimPresY(BDT.Yield.n)

        ' Example: Strm.n goes from 5 to 6 while C.n is unchanged. This still resizes the
        ' two-dimensional arrays here, and also at the incidence and HNodes2 steps below.
        If (BDT.Strm.n <> BDT.Strm.n_Old) Or (BDT.C.n <> BDT.C.n_Old) Then RedimPresComps(BDT.Strm.n, BDT.C.n)

        Dim NCB As Integer

        NCB = GetMaxComp()

        ' The second dimension follows GetMaxComp. If it returns 4 while UBound(EC, 2) is 3, EC is
        ' reshaped to (C.n, 4) even when C.n itself did not change.
        If (NCB <> UBound(BDT.C.EC, 2)) Or (BDT.C.n <> BDT.C.n_Old) Then RedimPreserveStr2(BDT.C.EC, BDT.C.n, NCB)
        If (NCB <> UBound(BDT.C.ECX, 2)) Or (BDT.C.n <> BDT.C.n_Old) Then RedimPreserveStr2(BDT.C.ECX, BDT.C.n, NCB)

        If (BDT.Strm.n <> BDT.Strm.n_Old) Or (BDT.Node.n <> BDT.Node.n_Old) Then RedimPresIncid(BDT.Strm.n, BDT.Node.n)
        If (BDT.HNode.n <> BDT.HNode.n_Old) Or (BDT.Strm.n <> BDT.Strm.n_Old) Then RedimPresHNodes2(BDT.HNode.n, BDT.Strm.n)
        If (BDT.Reac.n <> BDT.Reac.n_Old) Or (BDT.C.n <> BDT.C.n_Old) Then RedimPresReactions(BDT.Reac.n, BDT.C.n)
        If (BDT.RNode.n <> BDT.RNode.n_Old) Or (BDT.Reac.n <> BDT.Reac.n_Old) Then RedimPresRNodes(BDT.RNode.n, BDT.Reac.n)

        'pomocne promenne pri kontrole zmeny poctu promennych
        BDT.Strm.n_Old = BDT.Strm.n
        BDT.Node.n_Old = BDT.Node.n
        BDT.C.n_Old = BDT.C.n
        BDT.P.n_Old = BDT.P.n

        BDT.Reac.n_Old = BDT.Reac.n
        BDT.RNode.n_Old = BDT.RNode.n

        'pomocne promenne pri kontrole zmeny poctu promennych
        BDT.T.n_Old = BDT.T.n
        BDT.F.n_Old = BDT.F.n
        BDT.Exch.n_Old = BDT.Exch.n
        BDT.HNode.n_Old = BDT.HNode.n
        BDT.X.n_Old = BDT.X.n
        BDT.Eps.n_Old = BDT.Eps.n
        BDT.A.n_Old = BDT.A.n

        BDT.Com.n_Old = BDT.Com.n
        BDT.UDE.n_Old = BDT.UDE.n
        BDT.Group.n_Old = BDT.Group.n
        BDT.Yield.n_Old = BDT.Yield.n

        ' Sources and targets keep their own snapshots, handled in separate routines after the
        ' main counts.
        UpdateSrcArrays()
        UpdateTrgArrays()

    End Sub

    Sub UpdateSrcArrays()
        ' A count of -1 or lower skips the resize, but the snapshot is still stored. A later move
        ' from -1 to 0 is therefore seen as a change.
        If src.n > -1 Then
            If src.n <> src.n_Old Then RedimPresSources(src.n)
        End If
        src.n_Old = src.n
    End Sub

    Sub UpdateTrgArrays()
        If TRG.n <> TRG.n_Old Then RedimPresTargets(TRG.n)
        TRG.n_Old = TRG.n
    End Sub

    ''' <summary>
    ''' Every limit starts at 1000 except NGM, which starts at 32. Only GW_LIT lowers them; all
    ''' other versions keep the defaults.
    ''' </summary>
    Sub SetTaskLimits(ByVal intAppVersion As Integer)

        Dim I_Big As Integer = 1000

        Max.NS = I_Big
        Max.NN = I_Big
        Max.NE = I_Big
        Max.NA = I_Big
        Max.NUE = I_Big
        Max.NC = Max.NA
        Max.NGM = 32

        Select Case intAppVersion
            Case TypeAppVersions.GW_LIT
                Max.NS = 50
                Max.NN = 20
                Max.NE = 10
                Max.NA = Max.NA
                Max.NUE = 20
                Max.NGM = Max.NGM
                Max.NC = Max.NA
                ' This second group of assignments replaces the first. GW_LIT ends with NS 50, NN
                ' 20, NE 5, NUE 10, NC 10, and NA and NGM unchanged.
                Max.NS = 50
                Max.NN = 20
                Max.NE = 5
                Max.NA = Max.NA
                Max.NUE = 10
                Max.NGM = Max.NGM
                Max.NC = 10
            Case TypeAppVersions.GW_Acad
            Case TypeAppVersions.GW_Full
            Case TypeAppVersions.GW_PRO
            Case TypeAppVersions.GW_Trial
            Case TypeAppVersions.GW_SaaS

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Maps a version code to a short label; an unknown code yields an empty string.
    ''' </summary>
    Function GetVersionDesc(ByVal intAppVersion As Integer) As String

        GetVersionDesc = ""

        Select Case intAppVersion
            Case TypeAppVersions.GW_LIT
                GetVersionDesc = "Lite"
            Case TypeAppVersions.GW_Acad
                GetVersionDesc = "Acad"
            Case TypeAppVersions.GW_Full
                GetVersionDesc = "Full"
            Case TypeAppVersions.GW_PRO
                GetVersionDesc = "Pro"
            Case TypeAppVersions.GW_Trial
                GetVersionDesc = "Trial"
            Case TypeAppVersions.GW_SaaS
                GetVersionDesc = "SaaS"
            Case Else
        End Select

    End Function

    Sub SetAutoRunParams(ByVal VID As Integer, ByVal intBilSlo As Integer, ByVal intBilTep As Integer)

        ' All run flags are cleared first, so each flag is set only by the conditions below and
        ' nothing carries over from an earlier call.
        SLV.BilSlo = 0
        SLV.BilTep = 0
        SLV.BilKin = 0
        SLV.HydrVyp = 0
        SLV.UzivVyp = 0
        SLV.BezNorm = 0
        G_MonteCarlo = False

        ' SLV.BilSlo takes the caller's value only when BDT.C.n exceeds 1; otherwise it stays 0.
        If BDT.C.n > 1 Then SLV.BilSlo = intBilSlo

        ' SLV.BilTep is set only if requested and there is at least one of nEnS, HNode or Exch.
        ' SLV.BilKin additionally needs GetDiamCount above zero, so it is never 1 while BilTep is
        ' 0.
        If intBilTep <> 0 Then
            If (BDT.nEnS > 0 Or BDT.HNode.n > 0 Or BDT.Exch.n > 0) Then
                SLV.BilTep = 1
                If GetDiamCount() > 0 Then SLV.BilKin = 1
            End If
        End If

        If (BDT.nHyS > 0 Or BDT.Node.nHyN > 0) Then
        End If

        If UsedUDECount() > 0 Then SLV.UzivVyp = 1

        ' Clamps the stored settings: SQPD and IterTwice to 0..1, SQP to at least 1, StatusMax to
        ' at least 0.
        If SLV.SQPD < 0 Then SLV.SQPD = 0
        If SLV.SQPD > 1 Then SLV.SQPD = 1
        If SLV.SQP < 1 Then SLV.SQP = 1
        If SLV.StatusMax < 0 Then SLV.StatusMax = 0.0#
        If SLV.IterTwice < 0 Then SLV.IterTwice = 0
        If SLV.IterTwice > 1 Then SLV.IterTwice = 1

        BDT.Vari.ID = VID
        Dim strVar As String
        If BDT.Vari.ID > 0 Then
            ' IsVariantsRead fills Desc and strVar. On failure the variant is dropped entirely. On
            ' success Val reads the leading number, so "2.5x" gives 2.5.
            If Not IsVariantsRead(BDT.Vari.ID, BDT.Vari.Desc, strVar) Then
                BDT.Vari.ID = 0
                BDT.Vari.Desc = ""
                BDT.Vari.Param = 0
            Else
                BDT.Vari.Param = Val(strVar)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the count and reallocates both lists without Preserve, dropping old entries. The
    ''' default TaskMax of 6 gives seven slots, 0 to 6.
    ''' </summary>
    Sub RedimPrevTasks(Optional ByVal TaskMax As Integer = 6)

        With PrevTasks
            .Pocet = 0
            ReDim .Cesta(TaskMax)
            ReDim .Jmeno(TaskMax)
        End With

    End Sub

    Function IsAppLicenseOK(ByRef InfoMess As String) As Boolean

        Dim FileName As String
        Dim bExists As Boolean
        Dim bDecrypted As Boolean
        Dim bMaint As Boolean
        Dim bIsWindows As Boolean
        Dim intAppVersion As Integer
        Dim strAppName As String
        Dim strLicensedTo As String
        Dim strPromDate As String
        Dim dAppMaintDate As Date
        Dim bWiq, bErrMan As Boolean
        Const strWebPage As String = "<BLOWFISH_KEY_PLACEHOLDER>"
        Dim sAppTitle As String

        ' TSK is cleared before any check, so every False return leaves no version, licensee or
        ' date behind.
        InfoMess = ""

        TSK.AppVersion = 0
        TSK.LicensedTo = ""
        TSK.PromDate = ""

        If PathTo.App = "" Then
            PathTo.App = SlashAddition(UCase(My.Application.Info.DirectoryPath))
        End If
        FileName = PathTo.App + "RECON.LIC"
        bExists = FilePresent(FileName)

        If Not bExists Then
            InfoMess = "License file missing"
            Return False
        End If

        SetBlowKey(strWebPage, False)
        bDecrypted = IsLicensedB(FileName, strAppName, strLicensedTo, intAppVersion, strPromDate)

        If Not bDecrypted Then
            InfoMess = "Erroneous license file"
            Return False
        End If

        ' bMaint starts true only when the licensee text contains a fixed marker, compared in
        ' upper case, and the version is exactly GW_PRO.
        bMaint = InStr(UCase(strLicensedTo), "QUABERO") > 0

        bMaint = bMaint And intAppVersion = TypeAppVersions.GW_PRO

        bIsWindows = InStr(strAppName, "RECON") > 0
        ' The +W and +E options count only for a RECON app name at version GW_PRO or higher. The
        ' marker case above grants both regardless.
        bWiq = bIsWindows And InStr(strAppName, "+W") > 0 And intAppVersion >= TypeAppVersions.GW_PRO
        bErrMan = bIsWindows And InStr(strAppName, "+E") > 0 And intAppVersion >= TypeAppVersions.GW_PRO

        bWiq = bWiq Or bMaint
        bErrMan = bErrMan Or bMaint

        ' GW_PRO is always in maintenance. For other versions, bMaint is whatever GetWinDate
        ' leaves in it, then narrowed by the end date.
        If intAppVersion = TypeAppVersions.GW_PRO Then
            bMaint = True
        Else
            dAppMaintDate = GetWinDate(strPromDate, bMaint)
            If bMaint Then
                ' The end is one month later minus one day, inclusive of that day. A date on the
                ' 15th of a month is valid through the 14th of the next month.
                dAppMaintDate = DateAdd("M", 1, dAppMaintDate)
                dAppMaintDate = DateAdd("D", -1, dAppMaintDate)
                bMaint = dAppMaintDate >= Today
            End If
        End If

        ' This message is set before the title checks, so every rejection below reports it; only
        ' full success replaces it.
        InfoMess = "Invalid or  expired license"

        sAppTitle = GetAppTitle()

        ' RECON needs only the RECON name. WIQ and ERRMAN each need their option plus maintenance.
        ' Any other title is rejected.
        Select Case sAppTitle

            Case "RECON"
                If Not bIsWindows Then Return False

            Case "WIQ"
                If Not bWiq Or Not bMaint Then Return False

            Case "ERRMAN"
                If Not bErrMan Or Not bMaint Then Return False

            Case Else
                Return False

        End Select

        TSK.AppVersion = intAppVersion
        TSK.LicensedTo = strLicensedTo
        TSK.PromDate = strPromDate

        InfoMess = "License OK"
        Return True

    End Function

    ''' <summary>
    ''' Unlike IsAppLicenseOK, this returns no status and checks neither options nor maintenance. It
    ''' only loads TSK, or leaves it cleared.
    ''' </summary>
    Sub CheckLicense()

        Dim intAppVersion As Integer
        Dim bExists As Boolean
        Dim Licence As String
        Dim strAppName As String
        Dim strLicensedTo As String
        Dim strPromDate As String
        Dim bDecrypted As Boolean
        Const strWebPage As String = "<BLOWFISH_KEY_PLACEHOLDER>"

        strAppName = ""
        strLicensedTo = ""
        strPromDate = ""
        intAppVersion = 0

        TSK.AppVersion = 0
        TSK.LicensedTo = ""
        TSK.PromDate = ""

        If PathTo.App = "" Then
            PathTo.App = App_StartupPath()
        End If

        ' A trailing backslash is added so the file name can be appended directly.
        If Not PathTo.App.EndsWith("\") Then
            PathTo.App += "\"
        End If

        Licence = PathTo.App + "RECON.LIC"
        bExists = FilePresent(Licence)

        If bExists Then

            SetBlowKey(strWebPage, False)
            bDecrypted = IsLicensedB(Licence, strAppName, strLicensedTo, intAppVersion, strPromDate)

            If bDecrypted Then
                TSK.AppVersion = intAppVersion
                TSK.LicensedTo = strLicensedTo
                TSK.PromDate = strPromDate
            End If

        End If

        ' Keeps TSK only if the decrypted app name starts with RECON, where InStr returns 1. A
        ' missing or unreadable file leaves strAppName empty, so TSK is cleared.
        If InStr(strAppName, "RECON") <> 1 Then
            TSK.AppVersion = 0
            TSK.LicensedTo = ""
            TSK.PromDate = ""
        End If

    End Sub

    Function IsLicensedB(ByVal strFile As String, ByRef strAppName As String, ByRef strLicensedTo As String, ByRef intAppVersion As Integer, ByRef strPromDate As String) As Boolean

        Dim FileNum As Integer
        Dim j As TypeLIC
        Dim strVersion As String = ""
        Dim iDot1, iDot2, iDot3, iDot4 As Short
        Dim b0, b1, b2, b3 As Boolean

        j = New TypeLIC
        j.Initialize()
        strLicensedTo = "" : intAppVersion = 0 : strPromDate = ""

        ' The existence check comes first because On Error Resume Next below would otherwise hide
        ' a failed open.
        If Not System.IO.File.Exists(strFile) Then Return False

        FileNum = FreeFile()

        ' Read errors are skipped, so fields that fail to load keep their values from Initialize
        ' and go on to decryption.
        On Error Resume Next

        FileOpen(FileNum, strFile, OpenMode.Input)
        Input(FileNum, j.AppName)
        Input(FileNum, j.LicensedTo)
        Input(FileNum, j.AppVersion)
        Input(FileNum, j.PromDate)
        FileClose(FileNum)

        On Error GoTo 0

        b0 = DecryptBlow(j.AppName, 1, strAppName)
        b1 = DecryptBlow(j.LicensedTo, 1, strLicensedTo)
        b2 = DecryptBlow(j.AppVersion, 1, strVersion)
        b3 = DecryptBlow(j.PromDate, 1, strPromDate)

        ' Each decrypted field is cut after its first colon, so "V:3" gives a version of 3. The
        ' version is set only when a colon is present; otherwise it stays 0.
        iDot1 = CShort(InStr(strAppName, ":"))
        iDot2 = CShort(InStr(strLicensedTo, ":"))
        iDot3 = CShort(InStr(strVersion, ":"))
        iDot4 = CShort(InStr(strPromDate, ":"))

        If iDot1 > 0 Then strAppName = Mid(strAppName, iDot1 + 1)
        If iDot2 > 0 Then strLicensedTo = Mid(strLicensedTo, iDot2 + 1)
        If iDot3 > 0 Then intAppVersion = CShort(Val(Mid(strVersion, iDot3 + 1)))
        If iDot4 > 0 Then strPromDate = Mid(strPromDate, iDot4 + 1)

        strAppName = Trim(strAppName)
        strLicensedTo = Trim(strLicensedTo)
        strPromDate = Trim(strPromDate)

        ' True only when all four fields decrypted. The outputs are filled even when it returns
        ' False.
        IsLicensedB = b0 AndAlso b1 AndAlso b2 AndAlso b3

    End Function

End Module
End Namespace
