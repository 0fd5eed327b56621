' Shared helpers for error and info reporting, window captions, balance-interval time arithmetic,
' and saving, deleting and copying task files. Every report routine checks the TSK.DLLMode and
' TSK.AutoMode flags: in either mode the text is appended to RF.LOG; otherwise a message box is
' shown. All interval arithmetic uses BDT.BalStep, the step length in minutes, and treats an
' interval as ending at its end time. The file routines build names from WRK.Path and WRK.JustName
' and read or write the shared BDT record, so WRK must describe the current task before they are
' called.
Imports System.IO


Namespace Torlafen.Net
Partial Module M05_Common

    ''' <summary>
    ''' Optional caption: an empty Capt leaves the message box with its default title.
    ''' </summary>
    Sub ShowError(ByVal Mess As String, Optional Capt As String = "")

        If TSK.DLLMode OrElse TSK.AutoMode Then
            AppendToFile(RF.LOG, Mess)
            Exit Sub
        End If

        If Capt = "" Then
            MsgBox(Mess, MsgBoxStyle.Exclamation)
        Else
            MsgBox(Mess, MsgBoxStyle.Exclamation, Capt)
        End If
    End Sub

    ''' <summary>
    ''' Reports the pending VB Err object, giving its number, description and the caller's name,
    ''' plus Mess when it is not blank.
    ''' </summary>
    Friend Sub ShowErrorVBW(ByVal sCallingProc As String, Optional ByVal Mess As String = "")

        CursorDefault2Current()

        Dim ErrNumb As Integer = Err.Number
        Dim ErrDesc As String = Err.Description

        Dim ErrMsg As String
        Dim sNumber As String = "Number: "
        Dim sDescr As String = "Description: "
        Dim sProc  As String = "Procedure: "
        Dim sMess  As String = "Error message: "

        ' Label texts come from the message table only once TSK.MsgRead is set; before that the
        ' built-in English labels are used.
        If TSK.MsgRead Then
            sNumber = Msg(806, -1) & "  "
            sDescr  = Msg(807, -1) & "  "
            sProc   = Msg(805, -1) & "  "
            sMess   = Msg(804, -1)
        End If

        ErrMsg  = sNumber
        ErrMsg &= ErrNumb & vbCrLf & vbCrLf
        ErrMsg &= sDescr
        ErrMsg &= ErrDesc & vbCrLf & vbCrLf
        ErrMsg &= sProc
        ErrMsg &= sCallingProc
        If Trim(Mess) <> "" Then
            ErrMsg &= vbCrLf & vbCrLf
            ErrMsg &= Mess
        End If

        If TSK.DLLMode OrElse TSK.AutoMode Then
            AppendToFile(RF.LOG, ErrMsg)
        Else
            ErrBeep()
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, sMess)
        End If
    End Sub


    ''' <summary>
    ''' Same layout as ShowErrorVBW, but takes the number from the exception's ErrorCode instead of
    ''' the Err object.
    ''' </summary>
    Friend Sub ShowErrorNET(ByVal sCallingProc As String, ex As System.Runtime.InteropServices.ExternalException, Optional ByVal Mess As String = "")

        CursorDefault2Current()

        Dim ErrNumb As Integer = ex.ErrorCode
        Dim ErrDesc As String = ex.Message

        Dim sNumber As String = "Number: "
        Dim sDescr As String = "Description: "
        Dim sProc  As String = "Procedure: "
        Dim sMess  As String = "Error message: "
        Dim ErrMsg As String

        If TSK.MsgRead Then
            sNumber = Msg(806, -1) & "  "
            sDescr  = Msg(807, -1) & "  "
            sProc   = Msg(805, -1) & "  "
            sMess   = Msg(804, -1)
        End If

        ErrMsg  = sNumber
        ErrMsg &= ErrNumb & vbCrLf & vbCrLf
        ErrMsg &= sDescr
        ErrMsg &= ErrDesc & vbCrLf & vbCrLf
        ErrMsg &= sProc
        ErrMsg &= sCallingProc
        If Trim (Mess) <> "" Then
            ErrMsg &= vbCrLf & vbCrLf
            ErrMsg &= Mess
        End If

        If TSK.DLLMode OrElse TSK.AutoMode Then
            AppendToFile(RF.LOG, ErrMsg)
        Else
            ErrBeep()
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, sMess)
        End If
    End Sub

    ''' <summary>
    ''' A general Exception has no error code, so this overload leaves out the number line and
    ''' starts with the description.
    ''' </summary>
    Friend Sub ShowErrorNET(ByVal sCallingProc As String, ex As System.Exception, Optional ByVal Mess As String = "")

        CursorDefault2Current()

        Dim sDescr As String = "Description: "
        Dim sProc  As String = "Procedure: "
        Dim sMess  As String = "Error message: "
        Dim ErrMsg As String

        If TSK.MsgRead Then
            sDescr  = Msg(807, -1) & "  "
            sProc   = Msg(805, -1) & "  "
            sMess   = Msg(804, -1)
        End If

        Dim ErrDesc As String = ex.Message

        ErrMsg  = sDescr
        ErrMsg &= ErrDesc & vbCrLf & vbCrLf
        ErrMsg &= sProc
        ErrMsg &= sCallingProc
        If Trim (Mess) <> "" Then
            ErrMsg &= vbCrLf & vbCrLf
            ErrMsg &= Mess
        End If

        If TSK.DLLMode OrElse TSK.AutoMode Then
            AppendToFile(RF.LOG, ErrMsg)
        Else
            ErrBeep()
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, sMess)
        End If
    End Sub

    ''' <summary>
    ''' In DLL mode the fixed name RECONLIB replaces the application title. The licensee is appended
    ''' only when AppVersion is above zero and LicensedTo is not empty.
    ''' </summary>
    Function GetAppCapt(Optional ByVal PlusLicense As Boolean = True) As String

        Dim RetVal As String
        Dim sTitle  As String = GetAppTitle() 

        If TSK.DLLMode Then
            RetVal = "RECONLIB " & G_Version & "-" & GetVersionDesc(TSK.AppVersion)
        Else
            RetVal = sTitle & " " & G_Version & "-" & GetVersionDesc(TSK.AppVersion)
        End If

        If PlusLicense Then
            If TSK.AppVersion > 0 And TSK.LicensedTo <> "" Then
                RetVal &= "  [" & TSK.LicensedTo & "]"
            End If
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds a caption such as "Task: name (desc) ... Balance [beg; end)". A non-zero BDT.Vari.ID
    ''' switches the label to Variant and adds " /#ID". PlusBalTime has effect only when
    ''' PlusDescript is true.
    ''' </summary>
    Function GetTaskCapt(Optional ByVal PlusDescript As Boolean = True, Optional ByVal PlusBalTime As Boolean = True) As String

        Dim RetVal As String
        If BDT.Vari.ID = 0 Then
            RetVal = "Task"
            If Not TSK.DLLMode Then RetVal = Msg(12, -1)
        Else
            RetVal = "Variant"
            If Not TSK.DLLMode Then RetVal = Msg(2051, -1)
        End If
        ' If the message lookup returns an empty string, the fallback is "Task", even for a
        ' variant.
        If RetVal = "" Then RetVal = "Task"
        RetVal &= ": " & WRK.JustName
        If BDT.Vari.ID <> 0 Then RetVal &= " /#" & BDT.Vari.ID

        If PlusDescript Then
            If Trim (BDT.Desc) <> "" Then
                RetVal &= " (" & BDT.Desc & ")"
            End If
            If PlusBalTime And Trim(BDT.BalTime2) <> "" Then
                Dim sBalTime As String = "Balance"
                If Not TSK.DLLMode Then sBalTime = Msg(482, -1)
                sBalTime &= " " & GetBalInterval2(BDT.BalTime2)
                RetVal &= " ... " & sBalTime
            End If
        End If

        Return RetVal
    End Function

    Function GetBegDtm(ByVal EndDtm As Date) As Date
        ' A Date compared with Nothing is compared with Date.MinValue, so an empty date returns
        ' empty instead of being shifted. Example: step 60 and end 10:00 give 09:00.
        If EndDtm > Nothing Then
            Return DateAdd(DateInterval.Minute, 0 - BDT.BalStep, EndDtm)
        Else
            Return Nothing
        End If		
    End Function

	Function GetMidDtm(ByVal EndDtm As Date) As Date
        ' BalStep*60 is always even, so half of it is a whole number of seconds. Example: step 15
        ' gives -450 s, so the midpoint of an interval ending at 10:30 is 10:22:30.
        Return DateAdd(DateInterval.Second, (0 - BDT.BalStep * 60) / 2, EndDtm)
    End Function

    Function GetEndDtm(ByVal BegDtm As Date) As Date
        Return DateAdd(DateInterval.Minute, BDT.BalStep, BegDtm)
    End Function

    ''' <summary>
    ''' Returns the end of the most recent fully completed interval at DateTime (default Now), after
    ''' first moving back by DataDelay minutes.
    ''' </summary>
    Function GetLatestEndDtm(Optional ByVal DataDelay As Integer = 0, Optional DateTime As Date = Nothing) As Date

        If DateTime = Nothing Then DateTime = Now

        Dim vw As Integer
        Dim vh As Integer
        Dim TheDate As Date
        Dim TheTime As Date

        Dim NowTime As Date = DateAdd(DateInterval.Minute, 0 - DataDelay, DateTime)
        TheDate = NowTime.Date
        TheTime = TimeSerial(Hour(NowTime), Minute(NowTime), Second(NowTime))

        Dim RetVal As String
        Dim newtime As Date

        ' Daily step: yesterday minus one step is formatted as a date, and the final GetEndDtm
        ' adds the day back, so any time today yields yesterday 00:00.
        If BDT.BalStep = 1440 Then  ' = DEN
            TheDate = DateAdd("D", -1, TheDate)

            RetVal = GetAppDate(GetBegDtm(TheDate))
        Else
            vw = Hour(TheTime)
            vh = BDT.BalStep \ 60

            ' Steps shorter than an hour: vh becomes the index of the running slot within the
            ' hour, and one slot back is its start. Example: step 15 at 10:37 gives vh=2, start
            ' 10:15, result 10:30.
            If vh = 0 Then
                vh = Minute(TheTime) \ BDT.BalStep

                newtime = TheDate.AddHours(vw). _
                                   AddMinutes((vh - Fix(1)) * BDT.BalStep). _
                                   AddSeconds(Fix(0))

                RetVal = GetAppDateTimeShort(newtime, True)
            Else
                ' Mod binds tighter than +, so this subtracts (hour Mod vh) + vh. Example: step
                ' 240 at 10:xx gives 10-(2+4)=4, start 04:00, end 08:00. At 01:xx the hour becomes
                ' -4, i.e. 20:00 the previous day.
                vw -= vw Mod vh + vh

                newtime = TheDate.AddHours(vw). _
                                   AddMinutes(Fix(0)). _
                                   AddSeconds(Fix(0))

                RetVal = GetAppDateTimeShort(newtime, True)
            End If
        End If
        ' Steps over an hour with a DayHour1 offset replace the result above, including the daily
        ' step, so that blocks are aligned to that hour.
        If BDT.BalStep > 60 And Val(BDT.DayHour1) > 0 Then
            vw = Hour(TheTime) - Val(BDT.DayHour1)
            vh = BDT.BalStep \ 60
            If vh = 0 Then vh = 1
            ' The double Mod yields a non-negative remainder even when the hour is before
            ' DayHour1. Example: step 480, DayHour1 6, hour 10: vw=4, 4-(4+8-6)=-2, i.e. 22:00
            ' yesterday, end 06:00. At hour 3: vw=-3, -3-(5+8-6)=-10, end 22:00 yesterday.
            vw -= (vw Mod vh + vh) Mod vh + vh - Val(BDT.DayHour1)

            newtime = TheDate.AddHours(vw). _
                               AddMinutes(Fix(0)). _
                               AddSeconds(Fix(0))
            RetVal = GetAppDateTimeShort(newtime, True)
        End If
        ' The result is a formatted string, which is parsed back and then moved forward by one
        ' step to give the end time.
        Return GetEndDtm(GetWinDateTime(RetVal))
    End Function

    ''' <summary>
    ''' Converts an interval end string to its begin string. An unparsable input returns "".
    ''' </summary>
    Function GetBalTime1(ByVal BalTime2 As String) As String
        Dim bOK As Boolean
        Dim dWin As Date = GetWinDateTime(BalTime2, bOK)
        Dim RetVal As String = ""
        If bOK Then
            Dim dWin1 As Date = GetBegDtm(dWin)
            RetVal = GetAppDateTimeShort(dWin1, False)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Inverse of GetBalTime1: converts a begin string to its end string, and returns "" on parse
    ''' failure.
    ''' </summary>
    Function GetBalTime2(ByVal BalTime1 As String) As String
        Dim bOK As Boolean
        Dim dWin As Date = GetWinDateTime(BalTime1, bOK)
        Dim RetVal As String = ""
        If bOK Then
            Dim dWin2 As Date = GetEndDtm(dWin)
            RetVal = GetAppDateTimeShort(dWin2, True)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Formats the half-open interval that starts at BalTime1, as "[ beg; end )".
    ''' </summary>
    Function GetBalInterval1(ByVal BalTime1 As String) As String
        Dim bOK As Boolean
        Dim dWin As Date = GetWinDateTime(BalTime1, bOK)
        If Not bOK Then Return ""
        BalTime1 = GetAppDateTimeShort(dWin, False)
        Dim dWin2 As Date = GetEndDtm(dWin)
        Dim BalTime2 As String = GetAppDateTimeShort(dWin2, True)
        Return "[ " & BalTime1 & "; " & BalTime2 & " )"
    End Function

    ''' <summary>
    ''' Formats the half-open interval that ends at BalTime2, as "[beg; end)", with no inner spaces.
    ''' GetTaskCapt uses this form.
    ''' </summary>
    Function GetBalInterval2(ByVal BalTime2 As String) As String
        Dim bOK As Boolean
        Dim dWin As Date = GetWinDateTime(BalTime2, bOK)
        If Not bOK Then Return ""
        BalTime2 = GetAppDateTimeShort(dWin, True)
        Dim dWin1 As Date = GetBegDtm(dWin)
        Dim BalTime1 As String = GetAppDateTimeShort(dWin1, False)
        Return "[" & BalTime1 & "; " & BalTime2 & ")"
    End Function

    ''' <summary>
    ''' Looks up BalStep in the period table. Example: 60 gives "60 min (1 h) " with a trailing
    ''' space; 1 gives "1 min"; a step not in the table gives "".
    ''' </summary>
    Function GetBalIntervalDesc() As String
        Dim RetVal As String = ""
        Dim sBalStep As String
        Dim sDesc As String        
        Dim sArray(-1, -1) As String
        Call PeriodArray(sArray)
        ' Str puts a leading space before a positive number, so Trim is needed to match the table
        ' keys.
        sBalStep = Trim(Str(BDT.BalStep))
        Dim iRec As Integer = GetArrayIdx(0, sBalStep, sArray, 0)
        If iRec > -1 Then
            RetVal = sArray(iRec, 0) & " min"
            sDesc = sArray(iRec, 1)
            If sDesc <> "" Then RetVal &= " (" & sDesc & ") "
        End If
        Return RetVal
    End Function

    
    ''' <summary>
    ''' Fills a table with one row per period: column 0 holds the minutes, column 1 the description.
    ''' Rows are added until GetOnePeriod returns "0", giving rows 0 to 11, from 1440 down to 1.
    ''' </summary>
    Sub PeriodArray(ByRef Array2D(,) As String)
        Dim sPer As String = ""
        Dim sDesc As String  = ""
        ReDim Array2D(0,1)
        Dim iPer As Integer = 0
        Dim iRec As Integer = -1
        Do
            iPer += 1
            sPer = GetOnePeriod(iPer, sDesc)
            If sPer = "0" Then Exit Do
            iRec += 1
            RedimPreserveStr2(Array2D, iRec, 1)
            Array2D(iRec, 0) = sPer
            Array2D(iRec, 1) = sDesc
        Loop
    End Sub

    ''' <summary>
    ''' Returns the period length for index i as a trimmed string, and sets Desc through the ByRef
    ''' parameter. Any index outside 1 to 12 returns "0", which ends the loop in PeriodArray.
    ''' </summary>
    Function GetOnePeriod(ByVal i As Integer, Optional ByRef Desc As String = "") As String

        Dim nPer As Integer

        Select Case i

            Case 1 : nPer = 1440 : Desc = "24 h"
            Case 2 : nPer =  720 : Desc = "12 h"
            Case 3 : nPer =  480 : Desc = "8 h"
            Case 4 : nPer =  240 : Desc = "4 h"
            Case 5 : nPer =  120 : Desc = "2 h"
            Case 6 : nPer =   60 : Desc = "1 h"
            Case 7 : nPer =   30 : Desc = "1/2 h"
            Case 8 : nPer =   15 : Desc = "1/4 h"
            Case 9 : nPer =   10 : Desc = "1/6 h"
            Case 10: nPer =    6 : Desc = "1/10 h"
            Case 11: nPer =    5 : Desc = "1/12 h"
            Case 12: nPer =    1 : Desc = ""

            Case Else: nPer = 0 : Desc = ""
        End Select
        Return Trim(Str(nPer))
    End Function

    ''' <summary>
    ''' Same routing as ShowError, but with the information icon.
    ''' </summary>
    Sub ShowInfo(ByVal Mess As String, Optional ByVal Capt As String = "")
        
        If TSK.DLLMode OrElse TSK.AutoMode Then
            AppendToFile(RF.LOG, Mess)
            Exit Sub
        End If

        If Capt = "" Then
            MsgBox(Mess, MsgBoxStyle.Information)
        Else
            MsgBox(Mess, MsgBoxStyle.Information, Capt)
        End If
    End Sub

    Function AdresarJeReadOnly(ByVal tPath As String) As Boolean
        Dim tdirinfo As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(tPath)
        ' Tests only the ReadOnly bit of the directory's attributes.
        If (tdirinfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Function GetRandomNameExt() As String
        ' Path.GetRandomFileName gives a random name with an extension and does not create a file.
        Return Path.GetRandomFileName
    End Function

    Sub Task_Save()
        CursorWait2Current()
        ' The .GRT file of the same name is deleted only when saving the .BDT succeeds.
        If BDT_Save(WRK.Path & WRK.JustName & ".BDT") Then KillFile(WRK.Path & WRK.JustName & ".GRT")

        DefResultFiles(WRK.Path, WRK.JustName)

        ' The configuration and the previous-runs list (RECON.TSK in the config folder) are
        ' written only in interactive mode.
        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then
            If Not TaskCFG_To(WRK.Path & WRK.JustName & ".CFG") Then ErrBeep()
            If PrevRuns_Add(WRK.Path, WRK.JustName & WRK.Ext) Then
                PrevRuns_Update()
                PrevRuns_Save(PathTo.Conf & "RECON.TSK")
            End If
        End If
        UpdateHistory()
        UpdateVariants()
        ClearVariants()
        ' Resets the deleted-record list to a single empty slot once the save has finished.
        ReDim BDT.DelRec(0)
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Deletes each file matching Pattern whose name stem is free. For a name like "stem@rest" the
    ''' stem is the text before '@'; otherwise it is BaseName of the entry.
    ''' </summary>
    Sub KillMoreFiles(ByVal ThePath As String, ByVal Pattern As String)
        Dim Item(0) As String
        Dim BegPos As Integer
        Dim PathFile As String

        Call ObsahDir(ThePath, Pattern, Item, 0)
        ' The loop starts at 1, so the entries filled in by ObsahDir are read from index 1 up.
        For i As Integer = 1 To UBound(Item)
            PathFile = BaseName(Item(i))
            BegPos = InStr(Item(i), "@")
            If BegPos > 1 Then PathFile = Left(Item(i), BegPos - 1)
            If IsFileNameFree(PathFile, False) Then
                KillFile(ThePath & Item(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes every file in ThePath that matches Pattern, with no check on the names.
    ''' </summary>
    Sub KillMoreTaskFiles(ByVal ThePath As String, ByVal Pattern As String)
        Dim Item(0) As String
        Dim PathFile As String
        Dim i As Integer

        Call ObsahDir(ThePath, Pattern, Item, 0)
        For i = 1 To UBound(Item)
            PathFile = ThePath & Item(i)
            KillFile(PathFile)
        Next
    End Sub

    ''' <summary>
    ''' Copies each matching file into the current task folder under the current task name. The
    ''' suffix is kept from '@' onward when the name contains one, and otherwise the BaseExt part is
    ''' kept. A failed copy only beeps, and the loop continues.
    ''' </summary>
    Sub CopyMoreTaskFiles(ByVal OldPath As String, ByVal Pattern As String)
        Dim Item(0) As String

        Call ObsahDir(OldPath, Pattern, Item, 0)
        For i As Integer = 1 To UBound(Item)
            Dim TASKX As String = BaseExt(Item(i))
            Dim BegPos As Integer = InStr(Item(i), "@")
            If BegPos > 1 Then
                TASKX = Mid(Item(i), BegPos) 
            End If
            Dim source As String = OldPath & Item(i)
            Dim dest As String = WRK.Path & WRK.JustName & TASKX
            Dim poErr As String = ""
            If Not IsFileCopied(source, dest, poErr) Then ErrBeep()
        Next
    End Sub

    ''' <summary>
    ''' Saves BDT as a main task (Vari.ID forced to 0) under the name plus Privesek, then restores
    ''' the whole record from the clone. An existing file is deleted first only when Privesek is not
    ''' empty.
    ''' </summary>
    Sub UlozUlohu(ByVal Privesek As String)
        Dim BDTlocal As TypeBDT = CloneObj(BDT)
        Dim BDTstring As String = WRK.Path & WRK.JustName & Privesek & ".BDT"
        If Privesek <> "" Then KillFile(BDTstring)
        BDT.Vari.ID = 0
        BDT_Save(BDTstring)
        BDT = CloneObj(BDTlocal)
    End Sub

End Module
End Namespace
