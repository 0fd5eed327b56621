' Drives Excel through COM automation to draw sized, colored ovals and dashed lines on the active
' sheet, detect whether Excel is registered, create and save a one-sheet workbook, find a free
' report file name, shut Excel down, and resave an old workbook in the xlsx format. CreateShape
' asks ColorForShape for a diameter and a scheme color, and draws nothing for values below 0.6.
' IsReportKilled may change G_Exc.JustNameXLS, and the one-argument IsExcelCreated builds its save
' path from that same name and G_Exc.PathXLS. On failure, the IsExcelCreated overloads release
' Excel through ZavriExcel.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Win32

Namespace Torlafen.Net
Partial Module M50_Excel

    ''' <summary>
    ''' Maps the magnitude of dblVal to a diameter, returned through sngR as a fraction of sngH, and
    ''' to a scheme color; -1 means draw nothing. For example, dblVal -0.85 becomes 0.85 and matches
    ''' the 0.8 case, so sngH 20 gives sngR 14 and color 11.
    ''' </summary>
    Function ColorForShape(sngH As Single, dblVal As Double, ByRef sngR As Single) As Integer
        Dim intSchemeColor As Integer = 0

        ' The sign is dropped so negative values map like positive ones; dblVal is ByVal, so the
        ' caller's value is unchanged.
        dblVal = Math.Abs(dblVal)

        ' Cases are tested top-down and the first match wins, so the thresholds must stay in
        ' descending order.
        Select Case dblVal
            Case Is >= 0.99
                sngR = CSng(sngH * 0.9)
                intSchemeColor = 2

            Case Is >= 0.9
                sngR = CSng(sngH * 0.8)
                intSchemeColor = 13

            Case Is >= 0.8
                sngR = CSng(sngH * 0.7)
                intSchemeColor = 11

            Case Is >= 0.6
                sngR = CSng(sngH * 0.6)
                intSchemeColor = 12

            Case Else
                sngR = 0
                intSchemeColor = -1
        End Select

        Return intSchemeColor
    End Function
    '==================================================================================================================================
    Public Sub CreateShape(ByRef objExc As Object, sngX As Single, sngY As Single, sngW As Single, sngH As Single, dblVal As Double)
        ' Any failing COM call is skipped, and the remaining formatting steps still run.
        On Error Resume Next
        Dim sngR As Single
        Dim sngA As Single
        Dim sngB As Single
        Dim lngSchemeColor As Integer

        Const xlOval As Integer = 9

        lngSchemeColor = ColorForShape(sngH, dblVal, sngR)
        ' A negative color means the value was below 0.6, so no oval is added.
        If lngSchemeColor < 0 Then Exit Sub

        ' Centers the circle of diameter sngR inside the sngW by sngH box. For example, W 40, H 20
        ' and value 0.95 give R 16, A 12 and B 2, so the oval starts at X+12, Y+2.
        sngA = (sngW - sngR) / 2
        sngB = (sngH - sngR) / 2

        ' The new shape is selected because the formatting below works through
        ' Selection.ShapeRange.
        objExc.ActiveSheet.Shapes.AddShape(xlOval, sngX + sngA, sngY + sngB, sngR, sngR).Select

        With objExc.Selection.ShapeRange
            .Fill.Visible = True
            .Fill.Solid()
            .Fill.ForeColor.SchemeColor = lngSchemeColor
            .Fill.Transparency = 0.7
            .Line.Weight = 0.75
            .Line.DashStyle = 1
            .Line.Style = 1
            .Line.Transparency = 0.5
            .Line.Visible = False
            .Line.ForeColor.SchemeColor = 64
            .Line.BackColor.RGB = RGB(255, 255, 255)
        End With
    End Sub
    '==================================================================================================================================
    Public Sub CreateLine(ByRef objExc As Object, sngX As Single, sngY As Single, sngW As Single, sngH As Single)
        On Error Resume Next

        ' Draws from (X,Y) to (X+W,Y+H); a negative width or height reverses that direction.
        objExc.ActiveSheet.Shapes.AddLine(sngX, sngY, sngX + sngW, sngY + sngH).Select

        With objExc.Selection.ShapeRange
            With .Fill
                .Transparency = 0
            End With
            With .Line
                .Weight = 1.5
                .DashStyle = 2
                .Style = 1
                .Transparency = 0.5
                .Visible = True
                .ForeColor.SchemeColor = 2
                .BackColor.RGB = RGB(255, 255, 255)
            End With

        End With
    End Sub

    ''' <summary>
    ''' Looks for the Excel.Application ProgID key in HKEY_CLASSES_ROOT. A missing key returns False
    ''' at once, and Type.GetTypeFromProgID is tried only if the registry read throws.
    ''' </summary>
    Public Function IsExcelInstalled() As Boolean
        Try
            Dim rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
            rkey = rkey.OpenSubKey("Excel.Application")
            If rkey Is Nothing Then Return False
            rkey.Close()
            Return True
        Catch ex As Exception
        End Try

        Try
            Dim ApType As Type = Type.GetTypeFromProgID("Excel.Application")
            Return (ApType IsNot Nothing)
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Starts Excel, adds a one-sheet workbook, names the sheet, and saves it as G_Exc.PathXLS +
    ''' G_Exc.JustNameXLS + ".XLSX".
    ''' </summary>
    Public Function IsExcelCreated(ByRef objExc As Excel.Application, strSheetName As String) As Boolean
        Dim blnTmp As Boolean
        Dim varErr As String
        Dim i As Integer
        '-----------------------------------------
        'EXCEL


        varErr = "" 'ne javlja error! jer se on javlja pre ove programske linije a ne u ovoj funkc.
        CreateExcel(objExc, varErr)
        '15.03.2018.
        If objExc Is Nothing Then
            ErrBeep()
            MsgBox(varErr + vbCrLf + "Can't create Excel object!", vbExclamation, "IsExcelCreated")
            Return False
        End If


        Try
            ' The user's SheetsInNewWorkbook setting is saved, set to 1 for this Add, and then
            ' restored.
            i = objExc.Application.SheetsInNewWorkbook
            objExc.SheetsInNewWorkbook = 1
            objExc.Workbooks.Add()
            objExc.Application.SheetsInNewWorkbook = i

            varErr = strSheetName
            ' The rename can throw, for example on a name Excel rejects; "NONAME" is tried next,
            ' and if that also fails the function returns False.
            Try
                objExc.Application.Sheets(1).Name = varErr
                blnTmp = False
            Catch exName As Exception
                blnTmp = True
            End Try
            If blnTmp Then
                varErr = "NONAME"
                Try
                    objExc.Application.Sheets(1).Name = varErr
                    blnTmp = False
                Catch exNoName As Exception
                End Try
            End If
            If blnTmp Then Return False

            ' varErr holds whichever name was actually applied, so the select uses that name.
            objExc.Application.Sheets(varErr).Select()
            varErr = G_Exc.PathXLS + G_Exc.JustNameXLS + ".XLSX"
            objExc.Application.ActiveWorkbook.SaveAs(varErr, Excel.XlFileFormat.xlOpenXMLWorkbook)
            Return True
        Catch ex As Exception
            ' After the error is reported and Excel is shut down, the function returns False.
            ShowErrorNET("IsExcelCreated", ex, "")
            ZavriExcel(objExc, 0)
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as the other overload, but it saves to strFileName, and any error jumps to
    ''' ErrorHandling.
    ''' </summary>
    Public Function IsExcelCreated(ByRef objExc As Excel.Application, strFileName As String, ByRef strSheetName As String) As Boolean
        Dim varErr As String
        Dim blnTmp As Boolean
        Dim intT As Integer
        '-----------------------------------------
        'EXCEL
        On Error GoTo ErrorHandling

        varErr = "" 'ne javlja error! jer se on javlja pre ove programske linije a ne u ovoj funkc.
        CreateExcel(objExc, varErr)

        If objExc Is Nothing Then Return False

        intT = objExc.Application.SheetsInNewWorkbook
        objExc.SheetsInNewWorkbook = 1
        objExc.Workbooks.Add()
        objExc.Application.SheetsInNewWorkbook = intT

        varErr = strSheetName
        ' The rename failure is caught through Err.Number instead of a jump, so the "NONAME"
        ' fallback can run.
        On Error Resume Next
        objExc.Application.Sheets(1).Name = varErr
        blnTmp = (Err.Number > 0)
        On Error GoTo ErrorHandling

        If blnTmp Then
            varErr = "NONAME"
            objExc.Application.Sheets(1).Name = varErr
        End If

        objExc.Application.Sheets(varErr).Select()

        objExc.Application.ActiveWorkbook.SaveAs(strFileName, Excel.XlFileFormat.xlOpenXMLWorkbook)
        Return True

' Reached only through an error, because the success path returns before this label; a failed
' "NONAME" rename also lands here.
ErrorHandling:
        G_CAP = "[" & "IsExcelCreated" & "]    " & G_ErrCapt
        G_DOT = (Msg(1440, -1)) + ": " + CStr(Err.Number)
        ShowError(G_DOT, G_CAP)
        ZavriExcel(objExc, 0)
        Return False
    End Function

    ''' <summary>
    ''' For the base name plus suffixes "" and "1" to "9", calls KillProcess and KillFile. It then
    ''' stores in G_Exc.JustNameXLS the first name whose file is absent. For example, if only
    ''' Base.XLS survives, JustNameXLS becomes Base1.
    ''' </summary>
    Public Function IsReportKilled(Frm As System.Windows.Forms.Form, Optional Ext As String = ".XLS") As Boolean
        If String.IsNullOrEmpty(Ext) Then Ext = ".XLS"
        Dim i As Integer
        Dim Fajl As String
        Dim Fajl0 As String
        Fajl0 = G_Exc.JustNameXLS
        Dim arrNula = New Object() {"", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
        For i = 0 To UBound(arrNula)
            Fajl = Fajl0 + CStr(arrNula(i))
            KillProcess(G_Exc.PathXLS + Fajl + Ext)
            KillFile(G_Exc.PathXLS + Fajl + Ext)
        Next i
        ' Second pass runs after the deletions, so a successfully deleted base file lets the name
        ' without a suffix be reused.
        For i = 0 To UBound(arrNula)
            Fajl = Fajl0 + CStr(arrNula(i))
            If FilePresent(G_Exc.PathXLS & Fajl & Ext) = False Then
                G_Exc.JustNameXLS = Fajl
                Return True
            End If
        Next
        ' All ten files still exist: the base name is restored, the user is signalled, and False
        ' is returned.
        G_Exc.JustNameXLS = Fajl0
        ErrBeep()
        CursorDefault2Current()
        MessBar(Frm, "", MessBarType.Regular)
        Return False

    End Function
    '=================================================================================================================================
    Public Sub ZavriExcel(ByRef objExc As Excel.Application, intError As Integer)
        Dim TmpFajl As String = "TMP.XLS"
        On Error GoTo ErrorHandling
        '================================

        intError = 0

        ' Removes any leftover temp file so the SaveAs below does not meet an existing file.
        KillFile(G_Exc.PathXLS & TmpFajl)

        ' TypeName gives "Nothing" for an unset reference; only an object whose type name is
        ' Application is saved and closed.
        If UCase(TypeName(objExc)) = "NOTHING" Then
            Exit Sub
        Else
            If UCase(TypeName(objExc)) = "APPLICATION" Then

                ' SaveAs needs an active workbook, so one is added when none is open.
                If objExc.Application.Sheets.Count = 0 Then
                    objExc.Workbooks.Add()
                End If

                ' Saving before Quit marks the workbook as saved. Format 51 is xlOpenXMLWorkbook.
                objExc.Application.ActiveWorkbook.SaveAs(G_Exc.PathXLS & TmpFajl,
                        FileFormat:=51)
                objExc.Application.Quit()

                CloseWBooks(objExc)

                CloseObject(objExc)
            End If
        End If

        ' The temp file is deleted again after Excel has been closed.
        KillFile(G_Exc.PathXLS & TmpFajl)

        Exit Sub

ErrorHandling:

        intError = Err.Number

    End Sub
    '=================================================================================================================================
    Public Sub UpdateWBook(OldBookFile As String, NewBookFile As String)
        Dim strPozvana As String 'Deklaracija u programu iz kojeg je pozvana ova funkcija. Sluzi za debug.
        Dim strMessage As String
        Dim objWB As Excel.Workbook
        Dim objWB0 As Excel.Workbook
        Dim objExc As Excel.Application

        ' Identical paths mean there is nothing to convert.
        If OldBookFile = NewBookFile Then Exit Sub
        '========================================================================

        strPozvana = ""
        strMessage = ""
        objWB = Nothing
        objWB0 = Nothing
        objExc = Nothing
        On Error GoTo ErrorHandling
        '================================
        strPozvana = "1"

        ' A separate Excel instance plus a helper workbook give Workbooks.Open an application to
        ' run in.
        CreateExcel(objExc, "")
        AddWBook2(objWB0, "EmptySheet", objExc)

        strPozvana = "2"

        objWB = objWB0.Application.Workbooks.Open(OldBookFile)

        strPozvana = "3"

        ' Format 51 is xlOpenXMLWorkbook, so the old file is written out in xlsx format.
        SaveBookAs(objWB, NewBookFile, 51, "", "")

' Reached both after an error and after normal completion; Err.Number tells them apart, and
' strPozvana shows which step failed.
ErrorHandling:
        If Err.Number <> 0 Then
            strMessage = Err.Description
            MsgBox(strMessage, MsgBoxStyle.Critical, "UpdateWBook: " & strPozvana)
        Else
            ' Even without an error, the conversion counts as successful only if the new file
            ' exists.
            If Not FilePresent(NewBookFile) Then
                strMessage = "Updating report template" & vbCrLf & OldBookFile & vbCrLf
                strMessage = strMessage & "to" & vbCrLf
                strMessage = strMessage & NewBookFile & vbCrLf
                strMessage = strMessage & "failed" & " " & vbCrLf & vbCrLf
                strMessage = strMessage & "Please do it manually." & vbCrLf
                MsgBox(strMessage, MsgBoxStyle.Exclamation, "UpdateWBook")
            End If
        End If

        ' Cleanup runs on both the error path and the success path.
        objWB = Nothing
        objWB0 = Nothing
        CloseWBooks(objExc)
        If objExc IsNot Nothing Then objExc.Quit()
        CloseObject(objExc)
        Exit Sub

    End Sub

End Module
End Namespace
