' Turns numbers, text, paths and arrays into fixed-width strings, file and list contents, and
' fills WinForms list and combo boxes. FmtNum, FmtNum2, FmtVal, FmtVar and FmtTxt each build an
' optional left prefix from PrevStr and PrevStrLen, then append a value right-aligned to a width
' taken from its digit counts. FmtNum and FmtVar pass small magnitudes to FmtExp for exponential
' form, and FmtVar passes that text through FmtTxt. The path helpers cut strings at the last
' backslash or dot. The list fillers either add strings directly or bind an ArrayList of
' clsItemMembers through DataSource.
Imports System.ComponentModel
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

Namespace Torlafen.Net
Partial Module M82_Libra
    ' vraci ACL pro folder
    Public Function ListDirectoryACLs(Directory As String) As String
        'Get the DirectorySecurity for our directory. 
        Dim DirectorySecurity As DirectorySecurity = New DirectorySecurity(Directory, AccessControlSections.Access)
        'Create a StringBuilder for text formatting. 
        Dim sbFSD As New StringBuilder
        'Loop through the collection of file access rules. 
        For Each Rule As FileSystemAccessRule In DirectorySecurity.GetAccessRules(True, True, GetType(NTAccount))
            ' Rules come from GetAccessRules(True, True, NTAccount), so explicit and inherited
            ' entries are both listed with account names. Each rule becomes six labelled lines and
            ' a 25-dash separator. A directory with no rules yields an empty string.
            sbFSD.AppendFormat("Account:     {0}", Rule.IdentityReference.Value).AppendLine()
            sbFSD.AppendFormat("Type:        {0}", Rule.AccessControlType).AppendLine()
            sbFSD.AppendFormat("Rights:      {0}", Rule.FileSystemRights).AppendLine()
            sbFSD.AppendFormat("Inherited:   {0}", Rule.IsInherited).AppendLine()
            sbFSD.AppendFormat("Inheritance: {0}", Rule.InheritanceFlags).AppendLine()
            sbFSD.AppendFormat("Propagation: {0}", Rule.PropagationFlags).AppendLine()
            sbFSD.AppendLine(New String("-"c, 25))
        Next
        ListDirectoryACLs = sbFSD.ToString
    End Function
    ' vraci ACL pro soubor
    Public Function ListFileACLs(Filename As String) As String
        'Get the FileSecurity for our file. 
        Dim FileSecurity As FileSecurity = New FileSecurity(Filename, AccessControlSections.Access)
        'Create a StringBuilder for text formatting. 
        Dim sbFSD As New StringBuilder
        'Loop through the collection of file access rules. 
        For Each Rule As FileSystemAccessRule In FileSecurity.GetAccessRules(True, True, GetType(NTAccount))
            ' Uses the same block layout as ListDirectoryACLs, so file and folder reports read the
            ' same way.
            sbFSD.AppendFormat("Account:     {0}", Rule.IdentityReference.Value).AppendLine()
            sbFSD.AppendFormat("Type:        {0}", Rule.AccessControlType).AppendLine()
            sbFSD.AppendFormat("Rights:      {0}", Rule.FileSystemRights).AppendLine()
            sbFSD.AppendFormat("Inherited:   {0}", Rule.IsInherited).AppendLine()
            sbFSD.AppendFormat("Inheritance: {0}", Rule.InheritanceFlags).AppendLine()
            sbFSD.AppendFormat("Propagation: {0}", Rule.PropagationFlags).AppendLine()
            sbFSD.AppendLine(New String("-"c, 25))
        Next
        ListFileACLs = sbFSD.ToString
    End Function

    ''' <summary>
    ''' Returns True only when the folder was read-only and its ReadOnly bit was cleared. A folder
    ''' that is already writable gives False, and so does any exception, which goes to ErrBeep.
    ''' </summary>
    Private Function IsWritable(ByVal Folder As String) As Boolean
        Dim TheFlag As Boolean = False
        Try
            If IsReadOnly(Folder) Then
                Dim MyDirectory As New DirectoryInfo(Folder)
                ' Masks out only the ReadOnly bit and keeps every other attribute, such as Hidden
                ' or System.
                MyDirectory.Attributes = MyDirectory.Attributes And Not FileAttributes.ReadOnly
                TheFlag = True
            End If
        Catch ex As Exception
            ErrBeep()
        End Try
        IsWritable = TheFlag
    End Function

    ' zjisti, zda je adresar read-only
    Public Function IsReadOnly(ByVal Folder As String) As Boolean
        Dim Directory As DirectoryInfo = New DirectoryInfo(Folder)

        ' Tests the ReadOnly bit alone. Any other attributes set on the folder do not change the
        ' result.
        IsReadOnly = (Directory.Attributes And FileAttributes.ReadOnly) > 0
    End Function

    ' rozloz textovy soubor 
    Public Sub ParseTextFile(ByVal FileName As String, ByVal Delimiter As String)
        ' Each field of each delimited line is shown in its own message box. The Try sits inside
        ' the loop, so a malformed line is reported and reading goes on with the next line.
        Using MyReader As New TextFieldParser(FileName)
            MyReader.TextFieldType = FieldType.Delimited
            MyReader.SetDelimiters(Delimiter)
            Dim CurrentRow As String()
            While Not MyReader.EndOfData
                Try
                    CurrentRow = MyReader.ReadFields()
                    Dim CurrentField As String
                    For Each CurrentField In CurrentRow
                        MsgBox(CurrentField)
                    Next
                Catch ex As  _
                    MalformedLineException
                    ' The text is built from the MalformedLineException message, and no fields
                    ' from that line are shown.
                    MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                End Try
            End While
        End Using
    End Sub

    ' vraci 1., pocet
    Public Function ItemSelected(ByRef TheList As ListBox, ByRef TheFirst As Integer, ByRef TheCount As Integer) As Boolean
        ' All three outputs are reset before any test, so a Nothing list or an empty selection
        ' returns False, -1 and 0 rather than the caller's old values.
        ItemSelected = False
        TheFirst = -1
        TheCount = 0
        If TheList Is Nothing Then
            ItemSelected = False
        Else
            ' In MultiSimple mode TheFirst comes from SelectedIndex and TheCount from
            ' SelectedIndices; every other mode counts SelectedIndices. TheFirst stays -1 and
            ' TheCount 0 when nothing is selected or the list is Nothing.
            If TheList.SelectionMode = SelectionMode.MultiSimple Then
                If TheList.SelectedIndex > -1 Then
                    TheFirst = TheList.SelectedIndex
                    TheCount = TheList.SelectedIndices.Count
                End If
            Else
                TheCount = TheList.SelectedIndices.Count
                If TheCount > 0 Then TheFirst = TheList.SelectedIndices(0)
            End If
            ItemSelected = TheCount > 0
        End If
    End Function

    '------------------------------------------------------------------
    ' FmtExp
    '
    ' X = cislo, ktere chceme formatovat
    ' n1 = pocet mist pred desetinnou teckou
    ' n2 = pocet mist za desetinnou teckou
    ' n3 = pocet mist v exponentu
    '
    ' vrati string s cislem X formatovanym v exponencialnim tvaru 
    ' tak, jak je zadano v n1, n2, n3
    ' 
    '------------------------------------------------------------------
    Public Function FmtExp(ByVal X As Object, Optional ByVal n1 As Integer = 1, Optional ByVal n2 As Integer = 3, Optional ByVal n3 As Integer = 2) As String

        ' kontrola parametru
        If n1 < 0 Then Return ""
        ' A negative count for any part returns an empty string instead of a pattern.
        If n2 < 0 Then Return ""
        If n3 < 0 Then Return ""

        ' vytvori format
        Dim Format As String = ""
        ' The integer part gets n1-1 optional '#' and one mandatory '0', so at least one digit
        ' shows. With the defaults (1, 3, 2) the pattern is "0.000E+00", and 12340 becomes
        ' "1.234E+04".
        If n1 > 0 Then Format = New String("#"c, n1 - 1) & New String("0"c, 1)
        If n2 > 0 Then Format += "." & New String("0"c, n2)
        If n3 > 0 Then Format += "E+" & New String("0"c, n3)

        ' When all counts are zero the pattern is empty, and Format falls back to its default
        ' conversion of X.
        Return Microsoft.VisualBasic.Strings.Format(X, Format)

    End Function

    '------------------------------------------------------------------
    ' FmtNum
    '
    ' X = cislo, ktere chceme formatovat
    ' n1 = pocet cifer pred des. teckou
    ' n2 = pocet mist za des. teckou
    ' PrevStr = predchozi string
    ' PrevStrLen = delka predchoziho stringu
    '
    ' vrati predchozi string
    ' a cislo X formatovane v
    ' "fixed decimal format" (napr. 12345.67) pokud |X| >= 10^(-n2+1)
    ' a jinak
    ' v exponencialnim tvaru
    '------------------------------------------------------------------
    Public Function FmtNum(ByVal X As Object, ByVal n1 As Integer, Optional ByVal n2 As Integer = 0, Optional ByVal PrevStr As String = "", Optional ByVal PrevStrLen As Integer = 0) As String

        Dim s As String
        Dim n3 As Integer
        Dim P As String
        P = ""
        ' Builds the prefix. A positive PrevStrLen pads or cuts PrevStr to exactly that length:
        ' "Ab" with 5 gives "Ab   ", and with 1 gives "A". Otherwise a non-blank PrevStr is used
        ' as is, and a blank one gives "".
        If (Trim(PrevStr) <> "") Or (PrevStrLen > 0) Then
            If (PrevStrLen > 0) Then
                P = Microsoft.VisualBasic.Left(PrevStr & Space(PrevStrLen), PrevStrLen)
            Else
                P = PrevStr
            End If
        End If
        ' The return value is set to the prefix early, so a negative n1 or n2 exits with the
        ' prefix alone.
        FmtNum = P

        If n1 < 0 Then Exit Function
        If n2 < 0 Then Exit Function
        s = ""
        ' For n1=3 and n2=2 the pattern is "##0.00", so Len_s is 6. Len_s is the width every
        ' return path below pads to.
        If n1 > 0 Then s = New String("#"c, n1 - 1) & New String("0"c, 1)
        If n2 > 0 Then s = s & "." & New String("0"c, n2)
        Dim Len_s As Integer = Len(s)

        '--- jestlize |x| < 10^(-n2+1), kdy pouzit exponencialni tvar
        If IsEQZero(CDbl(X)) Then Return P & Microsoft.VisualBasic.Right(Space(Len_s) & Format(0, s), Len_s)

        ' Fixed form is used when |X| >= 10^(1-n2). For n2=2 that threshold is 0.1, so 1234.567
        ' gives "1234.57" (longer than 6, kept whole) and 0.05 goes on to exponential form. When
        ' n2 is 0 the OrElse forces fixed form for every value.
        If (Math.Abs(CDbl(X)) >= 10 ^ (-n2 + 1)) OrElse (n2 < 1) Then
            ' PadLeft right-aligns to the width of the pattern; a longer result is kept whole and
            ' overruns the width.
            Return P & Microsoft.VisualBasic.Format(X, s).PadLeft(Len_s)
        End If

        '--- final formatting - s sirkou n1+n2+1
        Dim n_w As Integer = n2 + 2
        n3 = n1 + n2 + 1

        ' Exponential text gets n2+2 mantissa decimals and one exponent digit. It is right-aligned
        ' to Len_s and kept whole when longer.
        Return P & FmtExp(CDbl(X), 1, n_w, 1).PadLeft(Len_s)

    End Function

    ' formatuje cislo jako FmtNum ale vzdy v pevnem tvaru
    Public Function FmtNum2(ByVal X As Object, ByVal n1 As Integer, ByVal n2 As Integer, Optional ByVal PrevStr As String = "", Optional ByVal PrevStrLen As Integer = 0) As String

        Dim s As String
        Dim P As String
        P = ""
        ' Builds the prefix exactly as FmtNum does: PrevStrLen alone is enough to produce a blank
        ' prefix of that width.
        If (Trim(PrevStr) <> "") Or (PrevStrLen > 0) Then
            If (PrevStrLen > 0) Then
                P = Microsoft.VisualBasic.Left(PrevStr & Space(PrevStrLen), PrevStrLen)
            Else
                P = PrevStr
            End If
        End If
        FmtNum2 = P

        If n1 < 0 Then Exit Function
        If n2 < 0 Then Exit Function
        s = ""
        If n1 > 0 Then s = New String("#"c, n1 - 1) & New String("0"c, 1)
        If n2 > 0 Then s = s & "." & New String("0"c, n2)
        ' Always uses the fixed pattern, whatever the magnitude. For example, 3.14159 with n1=2
        ' and n2=3 uses "#0.000" and gives " 3.142".
        FmtNum2 = FmtNum2 & Microsoft.VisualBasic.Format(X, s).PadLeft(Len(s))
    End Function

    '------------------------------------------------------------------
    ' FmtTxt
    '
    ' Txt = retezec, ktery chceme zformatovat
    ' n = sirka vystupniho stringu (prip. oriznuti atd.)
    ' ToLeft = .true. ? zarovnat vlevo, .false. ? vpravo
    ' PrevStr = predchozi string, zobrazi se pred Txt
    ' PrevStrLen = delka predchoziho stringu
    '
    ' vrati string s Txt oriznutym, pripadne 
    ' doplnenym mezerami na pozadovanou delku n.
    '------------------------------------------------------------------
    Public Function FmtTxt(ByVal Txt As String, ByVal n As Integer, Optional ByVal ToLeft As Boolean = False, Optional ByVal PrevStr As String = "", Optional ByVal PrevStrLen As Integer = 0) As String

        Dim s As String
        Dim t As String

        FmtTxt = ""
        s = ""
        ' The prefix comes first, and the Txt field follows it.
        If (Trim(PrevStr) <> "") Or (PrevStrLen > 0) Then
            If (PrevStrLen > 0) Then
                s = Microsoft.VisualBasic.Left(PrevStr & Space(PrevStrLen), PrevStrLen)
            Else
                s = PrevStr
            End If
        End If
        FmtTxt = s
        ' A width below 1 returns only the prefix.
        If n < 1 Then Exit Function
        ' Text longer than n is cut to its first n characters: "abcdefg" with n=5 keeps "abcde".
        t = Microsoft.VisualBasic.Left(Txt, n)
        If Not ToLeft Then
            ' By default the field is right-aligned: "abc" with n=5 gives "  abc", while ToLeft
            ' gives "abc  ".
            FmtTxt = FmtTxt & Microsoft.VisualBasic.Right(Space(n) & t, n)
        Else
            FmtTxt = FmtTxt & Microsoft.VisualBasic.Left(t & Space(n), n)
        End If
    End Function

    ' formatuje cislo, male hodnoty v exponencialnim tvaru
    Public Function FmtVar(ByVal NumVal As Object, ByVal n1 As Integer, ByVal n2 As Integer, Optional ByVal PrevStr As String = "", Optional ByVal PrevStrLen As Integer = 0) As String

        Dim X As Double

        X = CDbl(NumVal)
        ' The switch point is a fixed 0.1, unlike the 10^(1-n2) threshold inside FmtNum. When n2
        ' is 0, every value stays in fixed form.
        If (Math.Abs(X) >= 0.1) Or (n2 < 1) Then
            ' PrevStrLen is forwarded only with a non-blank PrevStr. A blank PrevStr therefore
            ' never becomes a padded blank prefix here.
            If Trim(PrevStr) = "" Then
                FmtVar = FmtNum(X, n1, n2)
            Else
                If PrevStrLen = 0 Then
                    FmtVar = FmtNum(X, n1, n2, PrevStr)
                Else
                    FmtVar = FmtNum(X, n1, n2, PrevStr, PrevStrLen)
                End If
            End If
            Exit Function
        End If

        ' The field width equals the fixed layout's digits plus the decimal point, so both forms
        ' line up in a column.
        Dim n3 As Integer = n1 + n2 + 1
        If Trim(PrevStr) = "" Then
            ' The mantissa has n2-1 decimals and the exponent one digit, and FmtTxt then
            ' right-aligns the text to n3. For example, 0.0123 with n1=3 and n2=3 gives "1.23E-2",
            ' which fills the width of 7 exactly.
            FmtVar = FmtTxt(FmtExp(X, 1, n2 - 1, 1), n3, False)
        Else
            If PrevStrLen = 0 Then
                FmtVar = FmtTxt(FmtExp(X, 1, n2 - 1, 1), n3, False, PrevStr)
            Else
                FmtVar = FmtTxt(FmtExp(X, 1, n2 - 1, 1), n3, False, PrevStr, PrevStrLen)
            End If
        End If

    End Function

    ' formatuje cislo jako FmtNum2, predchozi string se pouzije
    ' jen tehdy, kdyz neni prazdny
    Public Function FmtVal(ByVal X As Object, ByVal n1 As Integer, ByVal n2 As Integer, Optional ByVal PrevStr As String = "", Optional ByVal PrevStrLen As Integer = 0) As String

        Dim s As String
        Dim P As String
        P = ""
        ' Unlike FmtNum2, a blank PrevStr gives no prefix even when PrevStrLen is positive.
        If (Trim(PrevStr) <> "") Then
            If (PrevStrLen > 0) Then
                P = Microsoft.VisualBasic.Left(PrevStr & Space(PrevStrLen), PrevStrLen)
            Else
                P = PrevStr
            End If
        End If
        FmtVal = P

        If n1 < 0 Then Exit Function
        If n2 < 0 Then Exit Function

        s = ""
        If n1 > 0 Then s = New String("#"c, n1 - 1) & New String("0"c, 1)
        If n2 > 0 Then s = s & "." & New String("0"c, n2)
        ' Fixed pattern, right-aligned to the pattern length. Longer results are kept whole.
        FmtVal = P & Microsoft.VisualBasic.Format(X, s).PadLeft(Len(s))
    End Function

    Public Sub MatRowToVect(ByRef OrigMat As Double(,), ByVal Row As Integer, ByRef CopyVect As Double())
        ' The second dimension's upper bound is the column count minus one. CopyVect is
        ' reallocated to 0..UB, so any earlier contents are lost.
        Dim UB As Integer = UBound(OrigMat, 2)
        ReDim CopyVect(UB)
        Dim c As Integer
        For c = 0 To UB
            CopyVect(c) = OrigMat(Row, c)
        Next
    End Sub
    ''' <summary>
    ''' String version of the row copy, with the same sizing rule.
    ''' </summary>
    Public Sub MatRowToVect(ByRef OrigMat As String(,), ByVal Row As Integer, ByRef CopyVect As String())
        Dim UB As Integer = UBound(OrigMat, 2)
        ReDim CopyVect(UB)
        Dim c As Integer
        For c = 0 To UB
            CopyVect(c) = OrigMat(Row, c)
        Next
    End Sub
    ' vraci vvent[i]=Orig(i,Col)
    Public Sub MatColToVect(ByVal OrigMat As String(,), ByVal Col As Integer, ByRef vntVect As String())
        Dim i As Integer
        ' Rows are walked from the first dimension's lower bound, and element i of vntVect
        ' receives row i of column Col.
        Dim lb As Integer = LBound(OrigMat, 1)
        Dim UB As Integer = UBound(OrigMat, 1)
        ReDim vntVect(UB)
        For i = lb To UB
            vntVect(i) = OrigMat(i, Col)
        Next
    End Sub
    ' vraci pripony ze zadaneho celeho jmena souboru
    Public Function BaseExt(ByVal FullName As String) As String
        BaseExt = ""
        Dim i As Integer
        Dim TempFullName As String = Trim(FullName)
        If TempFullName = "" Then
        Else
            ' Scans from the end for the last dot and keeps it with everything after it:
            ' "report.tar.gz" gives ".gz". A name with no dot is returned whole, trimmed.
            For i = Len(TempFullName) To 1 Step -1
                If Mid(TempFullName, i, 1) = "." Then
                    ' both full and base name exists
                    TempFullName = Right(TempFullName, Len(TempFullName) - i + 1)
                    Exit For
                End If
            Next i
            BaseExt = TempFullName
        End If
    End Function
    ' vraci jmeno souboru bez pripony, cesty a prefixu (">") 
    Public Function BaseName(ByVal FullName As String) As String

        BaseName = ""
        Dim i As Integer
        Dim TempFullName As String = Trim(FullName)
        If TempFullName = "" Then
            BaseName = ""
            Exit Function
        End If
        ' Drops everything up to and including the last backslash: "C:\data\run.01.txt" becomes
        ' "run.01.txt".
        If InStr(TempFullName, "\") > 0 Then

            For i = Len(TempFullName) To 1 Step -1
                If Mid(TempFullName, i, 1) = "\" Then
                    TempFullName = Right(TempFullName, Len(TempFullName) - i)
                    Exit For
                End If
            Next i
        End If
        ' Cuts at the last dot, so "run.01.txt" becomes "run.01". A name whose only dot is the
        ' first character, such as ".profile", becomes "".
        If InStr(TempFullName, ".") > 0 Then
            For i = Len(TempFullName) To 1 Step -1
                If Mid(TempFullName, i, 1) = "." Then
                    If i > 1 Then
                        TempFullName = Microsoft.VisualBasic.Left(TempFullName, i - 1)
                        Exit For
                    Else
                        TempFullName = ""
                        Exit For
                    End If
                End If
            Next i
        End If
        ' Only trailing spaces are removed, because leading ones were trimmed at entry.
        BaseName = RTrim(TempFullName)
    End Function

    ' vraci cestu k souboru bez vlastniho souboru
    Public Function BasePath(ByVal FullName As String) As String
        Dim i As Integer
        BasePath = ""
        Dim TempFullName As String = Trim(FullName)
        If TempFullName = "" Then Exit Function
        ' Only text containing ":" or "\\", or starting with "/", is treated as a path. Anything
        ' else, such as "file.txt", returns "".
        If InStr(TempFullName, ":") = 0 And InStr(TempFullName, "\\") = 0 And Left(TempFullName, 1) <> "/" Then
            Exit Function
        End If
        ' The scan stops at position 3, so a backslash in the first two characters is never a cut
        ' point. "C:\dir\f.txt" gives "C:\dir", and text with no later backslash comes back
        ' unchanged.
        For i = Len(TempFullName) To 3 Step -1
            If Mid(TempFullName, i, 1) = "\" Then
                TempFullName = Microsoft.VisualBasic.Left(TempFullName, i - 1)
                Exit For
            End If
        Next i
        ' A cut that leaves a bare drive such as "C:" (from "C:\f.txt") gets its backslash back,
        ' giving "C:\".
        If Len(TempFullName) = 2 And Microsoft.VisualBasic.Right(TempFullName, 1) = ":" Then
            TempFullName = TempFullName + "\"
        End If
        BasePath = TempFullName
    End Function

    ' refresh zadane formy
    Public Sub RefreshForm(ByRef Frm As Form)
        ' A Nothing form is ignored without error.
        If Frm Is Nothing = True Then
        Else
            Frm.Refresh()
        End If
    End Sub

    ' zabije soubor
    Public Sub KillFile(ByVal JmenoSouboru As String)
        Try
            ' File.Delete does nothing for a missing file. Any other failure, such as a locked
            ' file or denied access, is swallowed, so callers get no signal.
            File.Delete(JmenoSouboru)
        Catch Exc As Exception
            ' soubor nemuzeme smazat, ale nebudeme to resit
        End Try
    End Sub

    ' vypne proces daneho jmena
    Public Sub KillProcess(ByVal ProcessName As String)
        For Each ThatProcess As Process In Process.GetProcesses()
            ' A process that ended since the list was taken has no name to read: it is skipped.
            Dim ThatName As String
            Try
                ThatName = ThatProcess.ProcessName
            Catch ex As Exception
                Continue For
            End Try
            ' Compares names case-insensitively. Process.ProcessName carries no ".exe" extension,
            ' so ProcessName must be given without it.
            If ThatName.ToUpper() = ProcessName.ToUpper() Then
                ' A process with a main window is asked to close through CloseMainWindow. One
                ' without a window is ended at once with Kill.
                If ThatProcess.MainWindowHandle.Equals(IntPtr.Zero) = False Then
                    ThatProcess.CloseMainWindow()
                Else
                    ThatProcess.Kill()
                End If
                ' Only the first matching process is handled, and any other instances keep
                ' running.
                Exit For
            End If

        Next
    End Sub

    '------------------------------------------------------------------
    ' priradi slash na zaver cesty, pokud tam neni
    '------------------------------------------------------------------
    Public Function SlashAddition(ByVal ThePath As String) As String
        ' Nothing becomes "". A blank path, or one that already ends in a backslash, is returned
        ' untrimmed as it came in.
        ThePath = If(ThePath, "")
        SlashAddition = ThePath
        ThePath = Trim(ThePath)
        If ThePath = "" Then Exit Function
        If Microsoft.VisualBasic.Right(ThePath, 1) = "\" Then Exit Function
        ' Only this path returns the trimmed text: " C:\x " becomes "C:\x\".
        SlashAddition = ThePath & "\"
    End Function

    '------------------------------------------------------------------
    ' odstrani slash z pravy strany cesty
    '------------------------------------------------------------------
    Public Function SlashRemoving(ByVal ThePath As String) As String
        ' Exactly one trailing backslash is removed from the trimmed path: "C:\" gives "C:", and
        ' "C:\x\\" gives "C:\x\".
        ThePath = Trim(ThePath)
        If ThePath = "" Then
            SlashRemoving = ""
        ElseIf Microsoft.VisualBasic.Right(ThePath, 1) <> "\" Then
            SlashRemoving = ThePath
        Else
            SlashRemoving = Microsoft.VisualBasic.Left(ThePath, Len(ThePath) - 1)
        End If
    End Function

    '------------------------------------------------------------------
    ' Swap
    '
    ' details: zamena hodnot zadanych promenych
    ' proto jsou jako parametry pouzity klicova slova ByRef
    '------------------------------------------------------------------
    Public Sub Swap(ByRef First As Integer, ByRef Second As Integer)
        ' Each overload exchanges the two values through a temporary of the same type, which is
        ' why both parameters are ByRef.
        Dim X As Integer
        X = Second
        Second = First
        First = X
    End Sub

    Public Sub Swap(ByRef First As Boolean, ByRef Second As Boolean)
        Dim X As Boolean
        X = Second
        Second = First
        First = X
    End Sub

    Public Sub Swap(ByRef First As Single, ByRef Second As Single)
        Dim X As Single
        X = Second
        Second = First
        First = X
    End Sub

    Public Sub Swap(ByRef First As Double, ByRef Second As Double)
        Dim X As Double
        X = Second
        Second = First
        First = X
    End Sub

    Public Sub Swap(ByRef First As String, ByRef Second As String)
        Dim X As String
        X = Second
        Second = First
        First = X
    End Sub

    Public Sub Swap(ByRef First As Date, ByRef Second As Date)
        Dim X As Date
        X = Second
        Second = First
        First = X
    End Sub

    ''' <summary>
    ''' The array overloads exchange the two array references, and no elements are copied.
    ''' </summary>
    Public Sub Swap(ByRef First As String(), ByRef Second As String())
        Dim X As String()
        X = Second
        Second = First
        First = X
    End Sub

    Public Sub Swap(ByRef First As String(,), ByRef Second As String(,))
        Dim X As String(,)
        X = Second
        Second = First
        First = X
    End Sub

    '------------------------------------------------------------------
    ' vytiskne podtrzeny zadany text
    '
    ' Parametry:
    ' FileNum = File Handle
    ' Txt = retezec ktery se ma podtrhnout
    ' code = retezec ktery je pouzit pro podtrzeni ("-" or "_")
    '------------------------------------------------------------------
    Public Sub PrintUnderlined(ByVal FileNum As Integer, ByVal Txt As String, ByVal code As String)

        ' File number 0 means there is no open file, and nothing is printed.
        If FileNum = 0 Then Exit Sub
        PrintLine(FileNum, Txt)
        Dim Txt2 As String
        Dim LndSpc As Integer
        Txt2 = Trim(Txt)
        ' The text line itself is always printed. A blank text gets no underline line.
        If Txt2 = "" Then Exit Sub

        ' pocet mezer od iniciu
        LndSpc = InStr(Txt, Txt2) - 1

        code = Microsoft.VisualBasic.Strings.Left(Trim(code), 1)
        ' The underline starts under the first non-blank character and runs to the full length of
        ' Txt, trailing spaces included. For example, "  Total " gives 2 spaces plus 6 copies of
        ' the code character.
        Dim CrossingOut As String = Space(LndSpc) & New String(CChar(code), Len(Txt) - LndSpc)
        PrintLine(FileNum, CrossingOut)
    End Sub


    ' vklada mezery mezi pismena textu
    '------------------------------------------------------------------
    ' PutSpaces
    '
    ' strText = retezec, mezi jehoz znaky se vlozi mezery
    '
    ' vrati novy string s mezerami vlozenymi mezi znaky v Txt
    '------------------------------------------------------------------
    Public Function PutSpaces(ByVal strText As String) As String

        ' The input is trimmed first, so leading and trailing spaces get no separators.
        strText = Trim(strText)
        Dim i As Integer
        Dim Text2 As String = ""

        For i = 1 To Len(strText)
            ' Each character gets one space after it, and the final Trim removes the last one.
            ' "abc" gives "a b c", and an inner space ends up as three spaces.
            Text2 = Text2 + Mid(strText, i, 1) & Space(1)
        Next i
        Return Trim(Text2)

    End Function

    '------------------------------------------------------------------
    ' zamena carky za tecku
    '------------------------------------------------------------------
    Public Function PutDot(ByVal Value As String) As String
        ' Input with no separator, or with only a dot, is returned unchanged and untrimmed.
        PutDot = Value
        Value = Trim(Value)
        If Value = "" Then Exit Function

        Dim DotPos As Integer = InStr(Value, ".")
        Dim CommPos As Integer = InStr(Value, ",")
        If DotPos = 0 And CommPos = 0 Then Exit Function

        ' When both separators are present, the one further right is kept as the decimal mark, and
        ' CancelCode is called with the other character.
        If DotPos > 0 And CommPos > 0 Then

            If DotPos > CommPos Then
                CancelCode(Value, ",")
            Else
                CancelCode(Value, ".")
                Mid(Value, CommPos, 1) = "."
            End If

        ElseIf DotPos > 0 Then
            Exit Function

        ElseIf CommPos > 0 Then
            ' A lone comma becomes the decimal dot: "3,5" gives "3.5".
            Mid(Value, CommPos, 1) = "."
        End If

        PutDot = Value
    End Function

    '------------------------------------------------------------------
    ' vraci cely soubor line-by-line
    '
    ' TheFile   = jmeno souboru ktery se ma nacist 
    ' TheLine   = pole obsahujici jednotlive radky souboru 
    ' k = cislo radky
    '------------------------------------------------------------------
    Public Sub FileReading(ByVal TheFile As String, ByRef TheLine As String())
        ' TheLine always holds at least one element. A missing or empty file leaves it as a single
        ' "".
        ReDim TheLine(0)
        TheLine(0) = ""
        If FilePresent(TheFile) = False Then
            Exit Sub
        End If
        Dim k As Integer
        Dim TheFileN As Integer
        TheFileN = FreeFile()
        k = -1
        FileOpen(TheFileN, TheFile, OpenMode.Input)
        Do While EOF(TheFileN) = False
            ' LineInput results of Nothing are stored as "", so no element is ever Nothing.
            Dim LineStr As String = If(LineInput(TheFileN), "")
            ' The array grows by one element per line, and ReDim Preserve keeps the lines already
            ' read.
            k = k + 1 : ReDim Preserve TheLine(k) : TheLine(k) = LineStr
        Loop
        FileClose(TheFileN)
    End Sub

    Public Sub FileWriting(ByVal TheFile As String, ByVal TheLine As String())
        ' Nothing is written, and an existing file is left alone, when ProperFileName rejects the
        ' name.
        If ProperFileName(TheFile) = False Then
            Exit Sub
        End If
        ' The old file is deleted before the new content is built, and KillFile ignores a delete
        ' that fails.
        KillFile(TheFile)
        ' G_SB is replaced on each call, so text from an earlier call is not carried into this
        ' file.
        G_SB = New ClsSBuilder
        G_SB.sb = New StringBuilder
        Dim i, FileNum As Integer
        ' Every element from lower to upper bound is passed to G_SB.PrintLine together with
        ' FileNum, and SaveOnDisk then receives the file name.
        For i = LBound(TheLine, 1) To UBound(TheLine, 1)
            G_SB.PrintLine(FileNum, TheLine(i))
        Next
        G_SB.SaveOnDisk(TheFile)
    End Sub


    '------------------------------------------------------------------
    ' prijme pole hodnot jako jeden prvek do Combo
    '
    ' Obj = Combobox
    ' Arr = pole hodnot
    ' Idx = cislo indexu, ktery se ma zobrazit v Combo
    '------------------------------------------------------------------
    Public Sub AddArrayItems(ByRef Obj As ComboBox, ByRef Arr As String(,), ByVal Idx As Integer)
        ' Clears the box, then adds column Idx of every row in row order.
        Obj.Items.Clear()
        Dim LB, UB, k As Integer
        LB = LBound(Arr, 1) : UB = UBound(Arr, 1)
        For k = LB To UB
            Obj.Items.Add(Arr(k, Idx))
        Next k
    End Sub

    Public Sub AddArrayItems2(ByRef Obj As ComboBox, ByRef Arr As String(,), ByVal Idx As Integer, ByVal Idx2 As Integer)
        ' DataSource is cleared first because Items cannot be changed while the box is data-bound.
        Obj.DataSource = Nothing
        Obj.Items.Clear()
        Dim arrlist As New ArrayList
        Dim UB, k As Integer
        UB = UBound(Arr, 1)
        ' Rows are read from index 0 to the upper bound of the first dimension, pairing column Idx
        ' as the text with Idx2 as the value.
        For k = 0 To UB
            arrlist.Add(New clsItemMembers(Arr(k, Idx), Arr(k, Idx2)))
        Next k
        ' DisplayMember and ValueMember are set after binding. "Text" and "Value" must match
        ' property names on clsItemMembers for the binding to resolve.
        Obj.DataSource = arrlist
        Obj.DisplayMember = "Text"
        Obj.ValueMember = "Value"
    End Sub
    ' prijme pole hodnot jako jeden prvek do ListBox
    '------------------------------------------------------------------
    Public Sub AddArrayItems2(ByRef Obj As ListBox, ByRef Arr As String(,), ByVal Idx As Integer, ByVal Idx2 As Integer)
        ' ListBox version with the same unbind, clear and rebind order as the ComboBox overload.
        Obj.DataSource = Nothing
        Obj.Items.Clear()
        Dim arrlist As New ArrayList
        Dim UB, k As Integer
        UB = UBound(Arr, 1)
        For k = 0 To UB
            arrlist.Add(New clsItemMembers(Arr(k, Idx), Arr(k, Idx2)))
        Next k
        Obj.DataSource = arrlist
        Obj.DisplayMember = "Text"
        Obj.ValueMember = "Value"
    End Sub


    ''' <summary>
    ''' Text(k) and Value(k) are paired by index, so Value needs at least as many elements as Text.
    ''' Each integer is stored as its string form.
    ''' </summary>
    Public Sub AddArrayItems2(ByRef Obj As ComboBox, ByVal Text() As String, Value() As Integer)
        Obj.DataSource = Nothing
        Obj.Items.Clear()
        Dim arrlist As New ArrayList
        Dim UB, k As Integer
        UB = UBound(Text, 1)
        For k = 0 To UB
            arrlist.Add(New clsItemMembers(Text(k), Value(k).ToString()))
        Next k
        Obj.DataSource = arrlist
        Obj.DisplayMember = "Text"
        Obj.ValueMember = "Value"
    End Sub

    '------------------------------------------------------------------
    ' pridani vektoru do Combo
    '
    ' Obj = Combobox 
    ' Vect = polozky pro zobrazeni
    '------------------------------------------------------------------
    Public Sub AddVectorItems(ByRef Obj As ComboBox, ByVal Vect As String())
        Obj.Items.Clear()
        Dim LB, UB, k As Integer
        LB = LBound(Vect, 1) : UB = UBound(Vect, 1)
        For k = LB To UB
            ' Nothing elements are added as "", so the item count always equals the vector length.
            Obj.Items.Add(If(Vect(k), ""))
        Next k
    End Sub

    ''' <summary>
    ''' Clears the list, then adds each element in order, with Nothing stored as "".
    ''' </summary>
    Public Sub FillInList(ByRef Obj As ListBox, ByVal Vect As String())
        Obj.Items.Clear()
        Dim LB, UB, k As Integer
        LB = LBound(Vect, 1) : UB = UBound(Vect, 1)
        For k = LB To UB
            Obj.Items.Add(If(Vect(k), ""))
        Next k
    End Sub

    ''' <summary>
    ''' Rows are appended without clearing the list first. Row count follows Vect, so Vect2 needs at
    ''' least as many elements.
    ''' </summary>
    Public Sub FillInList2(ByRef TheList As ListBox, ByVal Vect As String(), ByVal Start2 As Integer, ByVal Vect2 As String())
        Dim k As Integer
        Dim LB, UB As Integer
        Dim StrLine As String
        LB = LBound(Vect, 1)
        UB = UBound(Vect, 1)
        For k = LB To UB
            ' The second column begins at 1-based character Start2. For example, Start2=6 with
            ' "ab" and "xy" gives "ab   xy".
            StrLine = Space(Start2 - 1) & Vect2(k)
            ' The Mid statement overwrites characters from position 1 but never lengthens the
            ' line, so a first field longer than Start2-1 overwrites the start of the second.
            Mid(StrLine, 1) = Vect(k)
            TheList.Items.Add(StrLine)
        Next k
    End Sub

    Public Sub FillInList3(ByRef TheList As ListBox, ByVal Vect As String(), ByVal Start2 As Integer, ByVal Vect2 As String(), ByVal Start3 As Integer, ByVal Vect3 As String())
        Dim k As Integer
        Dim LB, UB As Integer
        Dim StrLine As String
        LB = LBound(Vect, 1)
        UB = UBound(Vect, 1)
        For k = LB To UB
            ' The line is first built out to column Start3 with the third field. The first and
            ' second fields are then written over it at columns 1 and Start2.
            StrLine = Space(Start3 - 1) & Vect3(k)
            Mid(StrLine, 1) = Vect(k)
            Mid(StrLine, Start2) = Vect2(k)
            TheList.Items.Add(StrLine)
        Next k
    End Sub

    Public Sub FillInList4(ByVal TheList As ListBox, ByVal Vect As String(), ByVal Start2 As Integer, ByVal Vect2 As String(), ByVal Start3 As Integer, ByVal Vect3 As String(), ByVal Start4 As Integer, ByVal Vect4 As String())
        ' ErrBeep runs on each call, before any rows are added.
        ErrBeep()

        Dim k As Integer
        Dim LB, UB As Integer
        Dim StrLine As String
        LB = LBound(Vect, 1)
        UB = UBound(Vect, 1)
        For k = LB To UB
            ' Four-column version of the same overlay layout, with fields placed at columns 1,
            ' Start2, Start3 and Start4. Rows are appended to the list without clearing it.
            StrLine = Space(Start4 - 1) & Vect4(k)
            Mid(StrLine, 1) = Vect(k)
            Mid(StrLine, Start2) = Vect2(k)
            Mid(StrLine, Start3) = Vect3(k)
            TheList.Items.Add(StrLine)
        Next k
    End Sub

End Module
End Namespace
