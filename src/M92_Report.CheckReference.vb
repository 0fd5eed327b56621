' Validates one report reference string and reports each problem it finds as a "*** " message
' through AddMess. The text is split into fields. The first letter of field 1 picks the reference
' kind (D, E, S, R or U). Field 2 must resolve through GetAlias to an alias whose allowed kinds
' include that letter. Kind-specific checks then test the remaining fields, and kind D gets none.
' ErrNum grows by one for the whole reference, not per message, whenever MessLine ended up longer
' than it was on entry.
Namespace Torlafen.Net
Partial Module M92_Report

    Public Sub CheckReference(ByVal ReferTxt As String, ByRef DataTp As String, ByRef ErrNum As Integer)
        Dim Ins() As String = {}, AliasKnown As Boolean, AliasTypes As String
        Dim MessN As Integer, TypeTxt, Alias1 As String, VariableIdx As Integer
        Dim MessTxt As String
        ' Snapshot of the message count; comparing against it later is the only way the routine
        ' knows whether this reference produced any message.
        MessN = UBound(MessLine)
        Call LineDemount(ReferTxt, Ins, ":", "[]")
        ' Guarantees Ins(0) to Ins(7) exist, so short references read missing fields as empty
        ' strings instead of failing; any fields past 7 are dropped.
        ReDim Preserve Ins(7)
        TypeTxt = Left(Trim(Ins(1)), 1)
        ' DataTp is returned even when the letter is rejected below; only an exception clears it.
        DataTp = TypeTxt
        MessTxt = ""
        Try
            Select Case TypeTxt
                Case "D", "E", "S", "R", "U"
                Case Else
                    MessTxt = "*** " & Msg(1272, -1) & " #" & TypeTxt & ": ..."
                    Call AddMess(MessTxt)
                    Call AddMess("")
                    ' Jumps past the blank-line step at the end, which is why this branch adds its
                    ' own blank line.
                    GoTo ExitFor
            End Select

            Alias1 = GetAlias(Ins(2), AliasKnown, AliasTypes)
            If Not AliasKnown Then
                If Ins(2) <> "" Then
                    MessTxt = Msg(1929, -1)
                    Call AddMess("*** " & MessTxt & ": " & Ins(2))
                Else
                    MessTxt = Msg(1937, -1)
                    Call AddMess("*** " & MessTxt)
                End If
                GoTo ExitFor
            End If

            If InStr(AliasTypes, TypeTxt) < 1 Then
                MessTxt = Msg(1936, -1)
                Call AddMess("*** " & MessTxt & " " & Ins(2)) 'Переменная не объявлялась
                Call AddMess("")
                GoTo ExitFor
            End If

            ' From here on Ins(2) holds the resolved alias, so the "USER" tests below compare
            ' against the resolved name, not what was typed.
            Ins(2) = Alias1

            Select Case TypeTxt
                Case "E"
                    If Ins(2) <> "USER" Then
                        ' The Else belongs to the empty test: the file name is checked only when
                        ' one was given.
                        If Ins(3) = "" Then Call AddMess("*** " & Msg(1396, -1) & ".") Else If Not ProperFileName(Ins(3)) Then Call AddMess("*** '" & Ins(3) & "' - " & Msg(450, -1))
                        If Ins(4) = "" Then Call AddMess("*** '" & Msg(1379, -1) & "'")
                        ' A missing date field is reported only when DateInUse returns False for
                        ' this alias.
                        If Ins(5) = "" Then If Not DateInUse(Ins(2)) Then Call AddMess("*** '" & Msg(1938, -1) & "'")
                        If Ins(7) <> "" Then
                            ' "H" is accepted as is; anything else must pass IsAppDbl.
                            If Ins(7) <> "H" Then If Not IsAppDbl(Ins(7), 0) Then Call AddMess("*** '" & Ins(7) & "' - " & Msg(1220, -1))
                        End If
                        ' Only names containing a backslash have their directory part checked for
                        ' existence.
                        If InStr(Ins(3), "\") > 0 Then
                            Dim T As String
                            T = SlashAddition(BasePath(Ins(3)))
                            If Not PathPresent(T) Then Call AddMess("*** " & Msg(1923, -1) & " '" & T & "'")
                        End If
                    End If

                Case "S"
                    If Ins(2) <> "USER" Then
                        If Ins(3) = "" Then Call AddMess("*** " & Msg(1922, -1)) 'Нет источника.
                        ' Sources are read once, on demand, the first time an S reference is
                        ' checked with src.n at zero.
                        If src.n = 0 Then Call ReadSources("", "")
                        VariableIdx = GetVectorIdx(1, Ins(3), src.ID)
                        If VariableIdx < 1 Then Call AddMess("*** " & Msg(1922, -1) & " '" & Ins(3) & "'")
                        If Ins(4) = "" Then Call AddMess("*** " & Msg(729, -1)) 'Нет номера канала
                        If Ins(5) <> "" Then If Not IsAppDbl(Ins(5), 0) Then Call AddMess("*** '" & Ins(5) & "' - " & Msg(1220, -1))
                    End If

                Case "R"
                    If Ins(2) <> "USER" Then
                        Dim ReconFileTx, ReconFileCut As String
                        ReconFileTx = Ins(3) : ReconFileCut = Ins(3)
                        ' Empty or "*" means the current work file, e.g. WRK.Path "C:\W\" and
                        ' JustName "PLANT" give ReconFileTx "C:\W\PLANT.BDT" and Ins(3) "PLANT",
                        ' which also makes the check at the If Ins(3) = WRK.JustName step true.
                        If Ins(3) = "" Or Ins(3) = "*" Then Ins(3) = WRK.JustName : If WRK.JustName <> "" Then ReconFileTx = WRK.Path & WRK.JustName & ".BDT"
                        If Ins(3) = "" Then
                            Call AddMess("*** " & Msg(56, -1))
                        Else
                            Dim FilePath As String, ShortFileName As String, BaseFileName As String, FileExt As String
                            FilePath = System.IO.Path.GetDirectoryName(ReconFileTx) : If FilePath Is Nothing Then FilePath = ""
                            ShortFileName = System.IO.Path.GetFileName(ReconFileTx) : If ShortFileName Is Nothing Then ShortFileName = ""
                            BaseFileName = System.IO.Path.GetFileNameWithoutExtension(ReconFileTx) : If BaseFileName Is Nothing Then BaseFileName = ""
                            FileExt = System.IO.Path.GetExtension(ReconFileTx) : If FileExt Is Nothing Then FileExt = ""
                            ' A bare name with no directory yields an empty FilePath and is
                            ' reported here as not found.
                            If FilePath = "" OrElse Not PathPresent(FilePath) Then
                                Call AddMess("*** " & Msg(57, -1) & " '" & ReconFileTx & "'")
                            Else
                                ' Together with ChangeExtension the extension always becomes .BDT,
                                ' e.g. "C:\D\plant.dat" becomes "C:\D\plant.BDT" and "C:\D\plant"
                                ' becomes "C:\D\plant.BDT".
                                If ShortFileName <> "" AndAlso FileExt = "" Then ShortFileName = ShortFileName & ".BDT"

                                ShortFileName = System.IO.Path.ChangeExtension(ShortFileName, ".BDT")
                                ReconFileTx = System.IO.Path.Combine(FilePath, ShortFileName)

                                If Not FilePresent(ReconFileTx) Then
                                    Call AddMess("*** " & Msg(57, -1) & " '" & ReconFileTx & "'")
                                Else
                                    If ReconFileCut <> "" Then ReferTxt = ReferTxt.Replace(ReconFileCut, ReconFileTx)
                                End If
                            End If
                        End If

                        ' Empty or "*" skips the variable-type check.
                        If Not (Ins(4) = "" Or Ins(4) = "*") Then
                            Dim VarTypes As Object = Nothing, VarTP1 As String = "", VarTP2 As String = ""
                            VarTypes = New String() {VarTP.MF, VarTP.C, VarTP.HF, VarTP.T, VarTP.P, VarTP.X, VarTP.Eps, VarTP.V, VarTP.HTC, VarTP.Q, VarTP.QMIN, VarTP.M, VarTP.Re, "H", "DH", "CP", "S", "D", "X", "DV", "KV", "SP", "ST", "PH", "H2O", "H2OL", "H2OV"}
                            Call SplitText("|", Ins(4), VarTP1, VarTP2, "", 0)

                            ' For a "A|B" pair both parts must be in VarTypes; the second lookup
                            ' runs only if the first succeeded, and a negative index means not
                            ' found.
                            If VarTP1 <> "" And VarTP2 <> "" Then
                                VariableIdx = GetVarVectorIdx(0, VarTP1, VarTypes)
                                If VariableIdx >= 0 Then VariableIdx = GetVarVectorIdx(0, VarTP2, VarTypes)
                            Else
                                VariableIdx = GetVarVectorIdx(0, Ins(4), VarTypes)
                            End If

                            If VariableIdx < 0 Then
                                Call AddMess("*** '" & Ins(4) & "' - " & Msg(1940, -1)) 'тип переменной отсутствует в текущей металлургической программе
                            End If
                        End If

                        If Ins(5) = "" Then Call AddMess("*** " & Msg(729, -1))

                        ' Component and reaction numbers are looked up in the BDT tables only when
                        ' the reference points at the current work file.
                        If Ins(3) = WRK.JustName Then
                            Select Case Ins(4)
                                Case "MF", "S", "M"
                                    If Ins(6) <> "" Then If GetVectorIdx(0, Ins(6), BDT.C.ID) < 0 Then Call AddMess("*** '" & Ins(6) & "' - " & Msg(1941, -1))
                                Case "N", "NR", "RE"
                                    If Ins(6) = "" Then
                                        Call AddMess("*** " & Msg(217, -1)) 'Для объекта 'Передача' и 'Передача с реакцией' номер реакции обязателен
                                    Else
                                        If GetVectorIdx(0, Ins(6), BDT.Reac.ID) < 0 Then Call AddMess("*** '" & Ins(6) & "' - " & Msg(218, -1)) 'В банке данных нет данных по реакциям с номером
                                    End If
                            End Select
                        End If
                        If Ins(7) <> "" Then
                            If Not IsAppDbl(Ins(7), 0) Then Call AddMess("*** '" & Ins(7) & "' - " & Msg(1220, -1))
                        End If
                    End If

                Case "U"
                    ' A U reference is re-split without the bracket argument, refilling Ins and
                    ' discarding the alias resolved into Ins(2) above.
                    Call LineDemount(ReferTxt, Ins, ":", "")
                    ReDim Preserve Ins(7)
                    If Ins(2) = "" Then MessTxt = Msg(1937, -1) : Call AddMess("*** " & MessTxt) 'Нет канала пользователя
                    If Ins(3) <> "" Then If Not IsAppDbl(Ins(3), 0) Then Call AddMess("*** '" & Ins(3) & "' - " & Msg(1220, -1))

                Case Else
            End Select
            ' Adds a separating blank line only after this reference produced messages.
            If UBound(MessLine) > MessN Then Call AddMess("")
        Catch
            Call ErrBeep()
            ' Any exception beeps and blanks DataTp; ErrNum still grows only if messages were
            ' already added before the failure.
            DataTp = ""
        End Try

ExitFor:
        ' Counts the reference once, however many messages it produced.
        If UBound(MessLine) > MessN Then ErrNum = ErrNum + 1

    End Sub 'CheckReference


End Module
End Namespace
