Option Strict Off
Option Explicit On

Imports System.IO
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Parameters

Namespace Torlafen.Net

''' <summary>
''' Editions of the program; the numbers are those of VRS and of the licence file.
''' </summary>
Public Enum TypeAppVersions
    GW_LIT = VRS.Lite
    GW_Acad = VRS.Acad
    GW_Full = VRS.Full
    GW_PRO = VRS.Prof
    GW_Trial = VRS.Trial
    GW_SaaS = VRS.SaaS
End Enum

''' <summary>
''' Configuration files, users and the edition.
''' CONF\RECON.CFG, the task's &lt;task&gt;.CFG, USER\&lt;id&gt;\RUSER.CFG and &lt;task&gt;@S&lt;n&gt;.CFG are
''' INI-like text: a "[SECTION]" line opens a group of "KEY=VALUE" lines (G_KEY_ constants).
''' Names of sections and keys match whatever their case; a value is the trimmed text after
''' the first "=". A writer keeps every other line of the file.
''' </summary>
Public Module M08_System

    ' ================================================================ INI-like files

    ''' <summary>
    ''' Value of Key in Section. False, and Value untouched, when the file, the section or
    ''' the key is missing, or when the value is empty and EmptyOK is False.
    ''' </summary>
    Public Function CFG_From(ByVal FileCFG As String, ByVal Section As String, ByVal Key As String,
                             ByRef Value As String, ByVal EmptyOK As Boolean) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return False
        Dim V As String = Nothing
        If Not T.TryGetValue(CFG_Name(Section) & "|" & Key.Trim, V) Then Return False
        If V = "" And Not EmptyOK Then Return False
        Value = V
        Return True
    End Function

    ''' <summary>
    ''' Writes Key=Value into Section, creating the file, the section or the key when missing.
    ''' </summary>
    Public Function CFG_To(ByVal FileCFG As String, ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Return CFG_ToKeys(FileCFG, Section, Key, Value)
    End Function

    ''' <summary>
    ''' Every key of the file as "SECTION|KEY" (first one wins), Nothing when the file is
    ''' missing or unreadable.
    ''' </summary>
    Private Function CFG_Table(ByVal FileCFG As String) As Dictionary(Of String, String)
        If Not FilePresent(FileCFG) Then Return Nothing
        Dim T As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim Sec As String = ""
        Try
            For Each Line As String In File.ReadAllLines(FileCFG, System.Text.Encoding.Default)
                Dim s As String = Line.Trim
                Dim p As Integer = s.IndexOf("="c)
                If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                    Sec = CFG_Name(s)
                ElseIf p > 0 Then
                    Dim K As String = Sec & "|" & s.Substring(0, p).Trim
                    If Not T.ContainsKey(K) Then T(K) = s.Substring(p + 1).Trim
                End If
            Next
        Catch ex As Exception
            SaveDebug("CFG_Table: " & FileCFG & ": " & ex.Message)
            Return Nothing
        End Try
        Return T
    End Function

    ''' <summary>
    ''' Section name without blanks and brackets, so "[SOLVER]" and "SOLVER" are one section.
    ''' </summary>
    Private Function CFG_Name(ByVal Section As String) As String
        Return Section.Trim.TrimStart("["c).TrimEnd("]"c).Trim
    End Function

    ''' <summary>
    ''' Writes pairs of key and value into one section in a single pass over the file.
    ''' </summary>
    Private Function CFG_ToKeys(ByVal FileCFG As String, ByVal Section As String, ByVal ParamArray KeyValues() As String) As Boolean
        Dim Sec As String = CFG_Name(Section)
        Try
            Dim Lines As New List(Of String)
            If File.Exists(FileCFG) Then Lines.AddRange(File.ReadAllLines(FileCFG, System.Text.Encoding.Default))
            For k As Integer = 0 To UBound(KeyValues) - 1 Step 2
                Dim Key As String = KeyValues(k).Trim
                Dim NewLine As String = Key & "=" & KeyValues(k + 1)
                ' SecEnd is the line after the last non-empty line of the section, -1 without it.
                Dim SecEnd As Integer = -1, KeyPos As Integer = -1, InSec As Boolean = False
                For i As Integer = 0 To Lines.Count - 1
                    Dim s As String = Lines(i).Trim
                    If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                        If InSec Then Exit For
                        InSec = String.Equals(CFG_Name(s), Sec, StringComparison.OrdinalIgnoreCase)
                        If InSec Then SecEnd = i + 1
                    ElseIf InSec AndAlso s <> "" Then
                        SecEnd = i + 1
                        Dim p As Integer = s.IndexOf("="c)
                        If p > 0 AndAlso String.Equals(s.Substring(0, p).Trim, Key, StringComparison.OrdinalIgnoreCase) Then KeyPos = i : Exit For
                    End If
                Next
                If KeyPos >= 0 Then
                    Lines(KeyPos) = NewLine
                ElseIf SecEnd >= 0 Then
                    Lines.Insert(SecEnd, NewLine)
                Else
                    If Lines.Count > 0 AndAlso Lines(Lines.Count - 1).Trim <> "" Then Lines.Add("")
                    Lines.Add("[" & Sec & "]")
                    Lines.Add(NewLine)
                End If
            Next
            File.WriteAllLines(FileCFG, Lines, System.Text.Encoding.Default)
            Return True
        Catch ex As Exception
            SaveDebug("CFG_To: " & FileCFG & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A number as the files hold it: invariant, no blanks (Val reads it back).
    ''' </summary>
    Private Function CFG_Num(ByVal X As Double) As String
        Return Trim(Str(X))
    End Function

    ' Take a key into a variable when present; an empty number keeps the variable.
    Private Sub CFG_Take(ByVal T As Dictionary(Of String, String), ByVal Section As String, ByVal Key As String, ByRef Target As Integer)
        Dim V As String = Nothing
        If T.TryGetValue(Section & "|" & Key, V) AndAlso V <> "" Then Target = CInt(Val(V))
    End Sub
    Private Sub CFG_Take(ByVal T As Dictionary(Of String, String), ByVal Section As String, ByVal Key As String, ByRef Target As Double)
        Dim V As String = Nothing
        If T.TryGetValue(Section & "|" & Key, V) AndAlso V <> "" Then Target = Val(V)
    End Sub
    Private Sub CFG_Take(ByVal T As Dictionary(Of String, String), ByVal Section As String, ByVal Key As String, ByRef Target As String)
        Dim V As String = Nothing
        If T.TryGetValue(Section & "|" & Key, V) Then Target = V
    End Sub

    ' ================================================================ CONF\RECON.CFG

    ''' <summary>
    ''' Reads the whole program configuration into CFG. Keys the file lacks keep the values of
    ''' CFG_Defaults. False when the file is missing or unreadable.
    ''' </summary>
    Public Function MainCFG_From(ByVal FileCFG As String) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return False
        CFG_Defaults()
        CFG_Take(T, G_KEY_WINTIS, G_KEY_VERSION, CFG.VersionNum)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_LANGUAGE, CFG.Lang)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_DEBUG, CFG.Debug)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_CHARSET, CFG.Charset)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_FNAME, CFG.FName)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_PISDK, CFG.PISDK)
        CFG_Take(T, G_KEY_COMMON, G_KEY_INCIDMAX, CFG.IncidMax)
        CFG_Take(T, G_KEY_COMMON, G_KEY_FRACTMAX, CFG.FractMax)
        CFG_Take(T, G_KEY_COMMON, G_KEY_PREVMAX, CFG.PrevMax)
        CFG_TakeSolver(T)
        CFG_Take(T, G_KEY_COLORS, G_KEY_BCOLOR, CFG.BColor)
        CFG_Take(T, G_KEY_COLORS, G_KEY_CCOLOR, CFG.CColor)
        CFG_Take(T, G_KEY_COLORS, G_KEY_NCOLOR, CFG.NColor)
        CFG_Take(T, G_KEY_COLORS, G_KEY_NCOLORH, CFG.NColorH)
        CFG_Take(T, G_KEY_COLORS, G_KEY_NCOLORHY, CFG.NColorHy)
        CFG_Take(T, G_KEY_COLORS, G_KEY_NCOLORR, CFG.NColorR)
        CFG_Take(T, G_KEY_COLORS, G_KEY_SCOLORL, CFG.SColorL)
        CFG_Take(T, G_KEY_COLORS, G_KEY_SCOLORM, CFG.SColorM)
        CFG_Take(T, G_KEY_COLORS, G_KEY_SCOLORD, CFG.SColorD)
        CFG_Take(T, G_KEY_COLORS, G_KEY_SCOLORH, CFG.SColorH)
        CFG_Take(T, G_KEY_COLORS, G_KEY_SCOLORHY, CFG.SColorHy)
        CFG_Take(T, G_KEY_COLORS, G_KEY_ECOLOR, CFG.EColor)
        CFG_Take(T, G_KEY_COLORS, G_KEY_NCOLORN, CFG.NColorN)
        CFG_Take(T, G_KEY_TEXT, G_KEY_ENCODING, CFG.Encoding)
        CFG_Take(T, G_KEY_TEXT, G_KEY_CHUNK, CFG.Chunk)
        CFG_Take(T, G_KEY_SIZES, G_KEY_FCOM, CFG.FCom)
        CFG_Take(T, G_KEY_SIZES, G_KEY_FNODE, CFG.FNode)
        CFG_Take(T, G_KEY_SIZES, G_KEY_FSTRM, CFG.FStrm)
        CFG_Take(T, G_KEY_SIZES, G_KEY_STHICK, CFG.SThick)
        CFG_Take(T, G_KEY_HISTORY, G_KEY_DTB, CFG.HServer)
        CON_UpdateColors(False)
        Return True
    End Function

    ''' <summary>
    ''' Writes the whole program configuration from CFG.
    ''' </summary>
    Public Function MainCFG_To(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_WINTIS, G_KEY_VERSION, CFG_Num(CFG.VersionNum), G_KEY_LANGUAGE, CFG_Num(CFG.Lang),
                          G_KEY_DEBUG, CFG_Num(CFG.Debug), G_KEY_CHARSET, CFG_Num(CFG.Charset), G_KEY_FNAME, CFG.FName,
                          G_KEY_PISDK, CFG_Num(CFG.PISDK)) _
           AndAlso CFG_ToCommon(FileCFG) AndAlso CFG_ToSolver(FileCFG) AndAlso CFG_ToColors(FileCFG) _
           AndAlso CFG_ToText(FileCFG) AndAlso CFG_ToSizes(FileCFG) AndAlso CFG_ToHistory(FileCFG)
    End Function

    ''' <summary>
    ''' Reads the text-file settings (encoding, chunk size). True when ENCODING is present.
    ''' </summary>
    Public Function CFG_FromText(ByVal FileCFG As String) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return False
        CFG_Take(T, G_KEY_TEXT, G_KEY_ENCODING, CFG.Encoding)
        CFG_Take(T, G_KEY_TEXT, G_KEY_CHUNK, CFG.Chunk)
        Return T.ContainsKey(G_KEY_TEXT & "|" & G_KEY_ENCODING)
    End Function

    Public Function CFG_ToText(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_TEXT, G_KEY_ENCODING, CFG.Encoding, G_KEY_CHUNK, CFG_Num(CFG.Chunk))
    End Function

    ''' <summary>
    ''' Writes language, debug flag, version, charset and font: the user's (USR) into the user's
    ''' own file USR.CFG, the administrator's (ADM) into any other file.
    ''' </summary>
    Public Function CFG_ToWintis(ByVal FileCFG As String) As Boolean
        Dim IsUserFile As Boolean = USR.CFG <> "" AndAlso String.Equals(FileCFG, USR.CFG, StringComparison.OrdinalIgnoreCase)
        Return CFG_ToUser(FileCFG, If(IsUserFile, USR, ADM))
    End Function

    Private Function CFG_ToUser(ByVal FileCFG As String, ByVal U As TypeUsr) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_WINTIS, G_KEY_VERSION, CFG_Num(U.VersionNum), G_KEY_LANGUAGE, CFG_Num(U.Lang),
                          G_KEY_DEBUG, CFG_Num(U.Debug), G_KEY_CHARSET, CFG_Num(U.Charset), G_KEY_FNAME, U.FName)
    End Function

    Public Function CFG_ToCommon(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_COMMON, G_KEY_INCIDMAX, CFG_Num(CFG.IncidMax), G_KEY_FRACTMAX, CFG_Num(CFG.FractMax),
                          G_KEY_PREVMAX, CFG_Num(CFG.PrevMax))
    End Function

    Public Function CFG_ToSolver(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_SOLVER, G_KEY_QXB, CFG_Num(CFG.QXB), G_KEY_QEB, CFG_Num(CFG.QEB), G_KEY_QNH, CFG_Num(CFG.QNH),
                          G_KEY_SQP, CFG_Num(CFG.SQP), G_KEY_SQPD, CFG_Num(CFG.SQPD), G_KEY_ITERMAX, CFG_Num(CFG.IterMax),
                          G_KEY_ITERTWICE, CFG_Num(CFG.IterTwice), G_KEY_EPSA, CFG_Num(CFG.EpsA), G_KEY_EPSR, CFG_Num(CFG.EpsR),
                          G_KEY_STATUSMAX, CFG_Num(CFG.StatusMax))
    End Function

    Private Sub CFG_TakeSolver(ByVal T As Dictionary(Of String, String))
        CFG_Take(T, G_KEY_SOLVER, G_KEY_QXB, CFG.QXB)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_QEB, CFG.QEB)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_QNH, CFG.QNH)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_SQP, CFG.SQP)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_SQPD, CFG.SQPD)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_ITERMAX, CFG.IterMax)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_ITERTWICE, CFG.IterTwice)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_EPSA, CFG.EpsA)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_EPSR, CFG.EpsR)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_STATUSMAX, CFG.StatusMax)
    End Sub

    ''' <summary>
    ''' Reads the iteration limits of a task's solver section into CFG.
    ''' </summary>
    Public Function CFG_FromIter(ByVal FileCFG As String) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return False
        CFG_Take(T, G_KEY_SOLVER, G_KEY_ITERMAX, CFG.IterMax)
        CFG_Take(T, G_KEY_SOLVER, G_KEY_ITERTWICE, CFG.IterTwice)
        Return True
    End Function

    Public Function CFG_ToColors(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_COLORS, G_KEY_BCOLOR, CFG_Num(CFG.BColor), G_KEY_CCOLOR, CFG_Num(CFG.CColor),
                          G_KEY_NCOLOR, CFG_Num(CFG.NColor), G_KEY_NCOLORH, CFG_Num(CFG.NColorH), G_KEY_NCOLORHY, CFG_Num(CFG.NColorHy),
                          G_KEY_NCOLORR, CFG_Num(CFG.NColorR), G_KEY_SCOLORL, CFG_Num(CFG.SColorL), G_KEY_SCOLORM, CFG_Num(CFG.SColorM),
                          G_KEY_SCOLORD, CFG_Num(CFG.SColorD), G_KEY_SCOLORH, CFG_Num(CFG.SColorH), G_KEY_SCOLORHY, CFG_Num(CFG.SColorHy),
                          G_KEY_ECOLOR, CFG_Num(CFG.EColor), G_KEY_NCOLORN, CFG_Num(CFG.NColorN))
    End Function

    ''' <summary>
    ''' Font sizes and line thickness of the program (CFG).
    ''' </summary>
    Public Function CFG_ToSizes(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_SIZES, G_KEY_FCOM, CFG_Num(CFG.FCom), G_KEY_FNODE, CFG_Num(CFG.FNode),
                          G_KEY_FSTRM, CFG_Num(CFG.FStrm), G_KEY_STHICK, CFG_Num(CFG.SThick))
    End Function

    ''' <summary>
    ''' The SQL Server that stores the history (empty: the task's own Access file).
    ''' </summary>
    Public Function CFG_ToHistory(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_HISTORY, G_KEY_DTB, CFG.HServer)
    End Function

    ''' <summary>
    ''' Prefix of the export tags.
    ''' </summary>
    Public Function CFG_ToExport(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_EXPORT, G_KEY_PREF, CFG.EPrefix)
    End Function

    Public Function CFG_FromExport(ByVal FileCFG As String) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing OrElse Not T.ContainsKey(G_KEY_EXPORT & "|" & G_KEY_PREF) Then Return False
        CFG_Take(T, G_KEY_EXPORT, G_KEY_PREF, CFG.EPrefix)
        Return True
    End Function

    ''' <summary>
    ''' What-if settings of a task: the database and the variant.
    ''' </summary>
    Public Function CFG_ToWiq(ByVal FileCFG As String, ByVal DtbID As String, ByVal VariID As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_WIQ, G_KEY_DTB, DtbID, G_KEY_VARI, VariID)
    End Function

    Public Function CFG_FromWiq(ByVal FileCFG As String, ByRef DtbID As String, ByRef VariID As String) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return False
        CFG_Take(T, G_KEY_WIQ, G_KEY_DTB, DtbID)
        CFG_Take(T, G_KEY_WIQ, G_KEY_VARI, VariID)
        Return True
    End Function

    ' ================================================================ <task>.CFG

    ''' <summary>
    ''' Settings of a task that has none of its own: the solver section and the history server
    ''' of CONF\RECON.CFG, the program's sizes, no zero-flow limit, second target or export
    ''' prefix. They reach the solver (SLV), the drawing (DRW) and the history (SQL).
    ''' </summary>
    Public Sub TaskCFG_Defaults()
        ' A solver key that RECON.CFG lacks takes the program's default, not the value of the
        ' task opened before.
        Dim Kept As TypeCFG = CFG
        CFG_Defaults()
        Dim Def As TypeCFG = CFG
        CFG = Kept
        CFG.QXB = Def.QXB : CFG.QEB = Def.QEB : CFG.QNH = Def.QNH : CFG.SQP = Def.SQP : CFG.SQPD = Def.SQPD
        CFG.IterMax = Def.IterMax : CFG.IterTwice = Def.IterTwice : CFG.EpsA = Def.EpsA : CFG.EpsR = Def.EpsR
        CFG.StatusMax = Def.StatusMax
        Dim T As Dictionary(Of String, String) = CFG_Table(PathTo.Conf & "RECON.CFG")
        If T IsNot Nothing Then
            CFG_TakeSolver(T)
            CFG.HServer = ""
            CFG_Take(T, G_KEY_HISTORY, G_KEY_DTB, CFG.HServer)
        End If
        DRW.FCom = CFG.FCom : DRW.FNode = CFG.FNode : DRW.FStrm = CFG.FStrm : DRW.SThick = CFG.SThick
        CFG.FLimit = "" : CFG.Target2 = "" : CFG.EPrefix = ""
        TaskCFG_ToSolver()
    End Sub

    ''' <summary>
    ''' The solver limits, history server and export prefix of CFG as the solver and the history
    ''' use them.
    ''' </summary>
    Private Sub TaskCFG_ToSolver()
        SLV.QXB = CFG.QXB : SLV.QEB = CFG.QEB : SLV.QNH = CFG.QNH
        SLV.SQP = CFG.SQP : SLV.SQPD = CFG.SQPD
        SLV.IterMax = CFG.IterMax : SLV.IterTwice = CFG.IterTwice
        SLV.EpsA = CFG.EpsA : SLV.EpsR = CFG.EpsR : SLV.StatusMax = CFG.StatusMax
        SQL.HServer = CFG.HServer : SQL.EPrefix = CFG.EPrefix
    End Sub

    ''' <summary>
    ''' Reads a task's settings over TaskCFG_Defaults. A missing file leaves the defaults and is
    ''' no error; an unreadable one gives False.
    ''' </summary>
    Public Function TaskCFG_From(ByVal FileCFG As String) As Boolean
        TaskCFG_Defaults()
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return Not FilePresent(FileCFG)
        CFG_TakeSolver(T)
        CFG_Take(T, G_KEY_SIZES, G_KEY_FCOM, DRW.FCom)
        CFG_Take(T, G_KEY_SIZES, G_KEY_FNODE, DRW.FNode)
        CFG_Take(T, G_KEY_SIZES, G_KEY_FSTRM, DRW.FStrm)
        CFG_Take(T, G_KEY_SIZES, G_KEY_STHICK, DRW.SThick)
        CFG_Take(T, G_KEY_HISTORY, G_KEY_DTB, CFG.HServer)
        CFG_Take(T, G_KEY_HISTORY, G_KEY_TARGET2, CFG.Target2)
        CFG_Take(T, G_KEY_HISTORY, G_KEY_FLIMIT, CFG.FLimit)
        CFG_Take(T, G_KEY_EXPORT, G_KEY_PREF, CFG.EPrefix)
        TaskCFG_ToSolver()
        Return True
    End Function

    ''' <summary>
    ''' Writes every setting of the open task. The solver dialog keeps QNH, SQP, SQPD and
    ''' ITERTWICE in SLV; the other limits come from CFG (SLV.IterMax may hold a one-off 1).
    ''' </summary>
    Public Function TaskCFG_To(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_SOLVER, G_KEY_QXB, CFG_Num(CFG.QXB), G_KEY_QEB, CFG_Num(CFG.QEB), G_KEY_QNH, CFG_Num(SLV.QNH),
                          G_KEY_SQP, CFG_Num(SLV.SQP), G_KEY_SQPD, CFG_Num(SLV.SQPD), G_KEY_ITERMAX, CFG_Num(CFG.IterMax),
                          G_KEY_ITERTWICE, CFG_Num(SLV.IterTwice), G_KEY_EPSA, CFG_Num(CFG.EpsA), G_KEY_EPSR, CFG_Num(CFG.EpsR),
                          G_KEY_STATUSMAX, CFG_Num(CFG.StatusMax)) _
           AndAlso TaskCFG_ToSizes(FileCFG) _
           AndAlso CFG_ToKeys(FileCFG, G_KEY_HISTORY, G_KEY_DTB, SQL.HServer, G_KEY_TARGET2, CFG.Target2, G_KEY_FLIMIT, CFG.FLimit) _
           AndAlso CFG_ToKeys(FileCFG, G_KEY_EXPORT, G_KEY_PREF, SQL.EPrefix)
    End Function

    ''' <summary>
    ''' The settings file of a task loaded without one.
    ''' </summary>
    Public Function CreateTaskCFG(ByVal FileCFG As String) As Boolean
        Return TaskCFG_To(FileCFG)
    End Function

    ''' <summary>
    ''' Font sizes and line thickness of the task's schema (DRW).
    ''' </summary>
    Public Function TaskCFG_ToSizes(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_SIZES, G_KEY_FCOM, CFG_Num(DRW.FCom), G_KEY_FNODE, CFG_Num(DRW.FNode),
                          G_KEY_FSTRM, CFG_Num(DRW.FStrm), G_KEY_STHICK, CFG_Num(DRW.SThick))
    End Function

    ''' <summary>
    ''' Zero-flow limit of the task's reports.
    ''' </summary>
    Public Function TaskCFG_ToFLimit(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_HISTORY, G_KEY_FLIMIT, CFG.FLimit)
    End Function

    ''' <summary>
    ''' Second (back-up) export target of the task.
    ''' </summary>
    Public Function TaskCFG_ToTarget(ByVal FileCFG As String) As Boolean
        Return CFG_ToKeys(FileCFG, G_KEY_HISTORY, G_KEY_TARGET2, CFG.Target2)
    End Function

    ' ================================================================ USER\<id>\RUSER.CFG

    ''' <summary>
    ''' Makes the user's RUSER.CFG when it is missing or an old RUSER.CON stands beside it: the
    ''' user's language (RUSERS.XML) with the program's debug flag, charset and font.
    ''' </summary>
    Public Function IsUserConfigConverted(ByVal UserDir As String, ByVal UserID As String) As Boolean
        If Trim(UserID) = "" Then Return False
        Dim FileCFG As String = SlashAddition(UserDir) & "RUSER.CFG"
        Dim FileCON As String = SlashAddition(UserDir) & "RUSER.CON"
        If FilePresent(FileCFG) And Not FilePresent(FileCON) Then Return True
        USR.VersionNum = G_VersionNum
        USR.Debug = ADM.Debug : USR.Charset = ADM.Charset : USR.FName = ADM.FName
        If Not CFG_ToUser(FileCFG, USR) Then Return False
        KillFile(FileCON)
        Return True
    End Function

    ''' <summary>
    ''' Reads the user's settings into USR; language, charset and font then apply (CFG).
    ''' </summary>
    Public Function UserCFG_From(ByVal FileCFG As String) As Boolean
        Dim T As Dictionary(Of String, String) = CFG_Table(FileCFG)
        If T Is Nothing Then Return False
        CFG_Take(T, G_KEY_WINTIS, G_KEY_VERSION, USR.VersionNum)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_LANGUAGE, USR.Lang)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_DEBUG, USR.Debug)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_CHARSET, USR.Charset)
        CFG_Take(T, G_KEY_WINTIS, G_KEY_FNAME, USR.FName)
        CFG.Lang = USR.Lang : CFG.Charset = USR.Charset : CFG.FName = USR.FName
        Return True
    End Function

    ' ================================================================ users and the edition

    ''' <summary>
    ''' Title of the program: WIQ or ERRMAN when the build is titled so, else RECON.
    ''' </summary>
    Public Function GetAppTitle() As String
        Dim sTitle As String = UCase(Trim(My.Application.Info.Title))
        Select Case sTitle
            Case G_AppWIQ, G_AppERRMAN
                Return sTitle
            Case Else
                Return G_AppRECON
        End Select
    End Function

    ''' <summary>
    ''' Makes USER\RUSERS.XML ready: converted from an old RUSERS.MDB or created empty, and
    ''' holding the administrator ADMIN (password ADMIN) when it has none.
    ''' </summary>
    Public Sub MakeUsersReady()
        Dim FileXML As String = PathTo.User & "RUSERS.XML"
        Try
            If Not FilePresent(FileXML) AndAlso FilePresent(PathTo.User & "RUSERS.MDB") Then
                Dim blnXML As Boolean
                ConvertUsersMDBtoXML(FileXML, blnXML)
            End If
            If Not FilePresent(FileXML) Then
                If Not CreatePath(PathTo.User) Then Exit Sub
                CreateUsersXML(FileXML)
            End If
            If FilePresent(FileXML) Then
                If IsWholeAdminSaved() Then SaveDebug("MakeUsersReady: ADMIN added to " & FileXML)
            End If
        Catch ex As Exception
            SaveDebug("MakeUsersReady: " & ex.Message)
        End Try
    End Sub

    ' ================================================================ Blowfish

    Private L_BlowKey As Byte() = {}

    ''' <summary>
    ''' Key of the next DecryptBlow; KeyIsHex reads it as hexadecimal digits, else as text.
    ''' </summary>
    Public Sub SetBlowKey(ByVal Key As String, ByVal KeyIsHex As Boolean)
        If KeyIsHex Then
            L_BlowKey = HexToBytes(Key)
            If L_BlowKey Is Nothing Then L_BlowKey = {}
        Else
            L_BlowKey = System.Text.Encoding.UTF8.GetBytes(Key & "")
        End If
    End Sub

    ''' <summary>
    ''' Decrypts with the key of SetBlowKey. Mode 1: Cipher is hexadecimal text, as GetCodedBF
    ''' and the licence file hold it. False when the text or the key is unusable.
    ''' </summary>
    Public Function DecryptBlow(ByVal Cipher As String, ByVal Mode As Integer, ByRef Plain As String) As Boolean
        Plain = ""
        If Mode <> 1 Then Return False
        Dim Data As Byte() = HexToBytes(Cipher)
        If Data Is Nothing OrElse Data.Length = 0 OrElse Data.Length Mod 8 <> 0 Then Return False
        Dim Out As Byte() = BlowBlocks(L_BlowKey, Data, False)
        If Out Is Nothing Then Return False
        Dim n As Integer = Out.Length
        ' The text was padded with zero bytes up to whole blocks of 8.
        Do While n > 0 AndAlso Out(n - 1) = 0
            n -= 1
        Loop
        Plain = System.Text.Encoding.UTF8.GetString(Out, 0, n)
        Return True
    End Function

    ''' <summary>
    ''' Blowfish coding of stored passwords: Direction "E" encrypts Text into hexadecimal text,
    ''' "D" decrypts it back. "" when the text or the key is unusable.
    ''' </summary>
    Public Function GetCodedBF(ByVal Key As String, ByVal Text As String, ByVal Direction As String) As String
        Text = Text & ""
        SetBlowKey(Key, False)
        If UCase(Direction) = "E" Then
            Dim Plain As Byte() = System.Text.Encoding.UTF8.GetBytes(Text)
            If Plain.Length = 0 Then Return ""
            Dim Data(((Plain.Length + 7) \ 8) * 8 - 1) As Byte
            Array.Copy(Plain, Data, Plain.Length)
            Dim Out As Byte() = BlowBlocks(L_BlowKey, Data, True)
            If Out Is Nothing Then Return ""
            Return BitConverter.ToString(Out).Replace("-", "")
        End If
        Dim Result As String = ""
        If Not DecryptBlow(Text.Trim, 1, Result) Then Return ""
        Return Result
    End Function

    ''' <summary>
    ''' Blowfish over whole blocks of 8 bytes, each on its own (ECB); Nothing for a bad key.
    ''' </summary>
    Private Function BlowBlocks(ByVal Key As Byte(), ByVal Data As Byte(), ByVal Encrypt As Boolean) As Byte()
        Try
            Dim Engine As New BlowfishEngine()
            Engine.Init(Encrypt, New KeyParameter(Key))
            Dim Out(Data.Length - 1) As Byte
            For i As Integer = 0 To Data.Length - 1 Step 8
                Engine.ProcessBlock(Data, i, Out, i)
            Next
            Return Out
        Catch ex As Exception
            SaveDebug("Blowfish: " & ex.Message)
            Return Nothing
        End Try
    End Function

    Private Function HexToBytes(ByVal Hex As String) As Byte()
        Hex = (Hex & "").Trim
        If Hex.Length Mod 2 <> 0 Then Return Nothing
        Dim B(Hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To B.Length - 1
            If Not Byte.TryParse(Hex.Substring(2 * i, 2), Globalization.NumberStyles.HexNumber, Nothing, B(i)) Then Return Nothing
        Next
        Return B
    End Function

End Module

End Namespace
