Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports Microsoft.Office.Interop

Namespace Torlafen.Net
Partial Module M92_Report

    ' @object - соответствует RFR(iCell)
    '         - ячейка формы ("RFR(iCell).Addr")
    '         - ячейка книги ("RFR(iCell).From" определяет левый верхний угол)
    ' @strVal - содержит строку значения(для замены одного Cells(1, 2).Address)
    '    iCell - номер обрабатываемой ячейки
    Public Sub WriteData_E_Spec(ByRef objWkb As Microsoft.Office.Interop.Excel.Workbook, ByVal strVal As String, ByVal iCell As Integer, ByVal ShiftVert As Integer, ByVal ShiftHoriz As Integer)
        Dim strValFrom As String = ""

        ' A negative shift writes nothing and reports no error.
        If ShiftVert < 0 Then Exit Sub
        If ShiftHoriz < 0 Then Exit Sub

        On Error GoTo Error_ 'Обрабатываем ошибку, если лист не выбран

        ' Concatenating with an empty string turns Nothing into an empty string before Trim.
        strVal = Trim(strVal & "")

        'если одна ячейка
        If RFR(iCell).Into = RFR(iCell).From Then
            ' An empty value means the cell's displayed text is read from the From cell instead.
            If strVal = "" Then 'если передали пустую строку значит берем из Excel
                strValFrom = objWkb.Application.Range(RFR(iCell).From).Text
                WVal(RFR(iCell), ShiftVert, ShiftHoriz, strValFrom, 1)
            Else
                WVal(RFR(iCell), ShiftVert, ShiftHoriz, strVal, 1)
            End If
            ' A single cell is written directly, so the clipboard is only used for ranges.
            Exit Sub
        End If


        'выделяем ячейку диапазон  (при объединенных ячейках обрабатываем ошибку)
        On Error Resume Next
        objWkb.Application.Range(RFR(iCell).From, RFR(iCell).Into).Select()
        If Err.Number <> 0 Then
            Call Excel_1004(Err.Number, Err.Description)
            Exit Sub
        End If
        On Error GoTo Error_

        'копируем
        objWkb.Application.Selection.Copy()

        ' изменяем активный лист, если нужно
        objWkb.Application.Range(RFR(iCell).From).Activate()


        ' The target may sit in another workbook, so its workbook and sheet are activated before
        ' its offset cell.
        objWkb.Application.Workbooks.Item(RFR(iCell).Addr.Worksheet.Parent.Name).Activate()

        objWkb.Application.Sheets(RFR(iCell).Addr.Worksheet.Name).Activate()

        ' изменяем активную ячейку если нужно
        RFR(iCell).Addr.Offset(ShiftVert, ShiftHoriz).Activate()

        objWkb.Application.Sheets(RFR(iCell).Addr.Worksheet.Name).Activate()

        'вставляем только значения
        objWkb.Application.ActiveCell.PasteSpecial(Paste:=Microsoft.Office.Interop.Excel.XlPasteType.xlPasteValues, Operation:=Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, SkipBlanks:=Reflection.Missing.Value, Transpose:=Reflection.Missing.Value)

        'убираем курсор копирования
        objWkb.Application.CutCopyMode = False

        On Error GoTo 0
        Exit Sub
Error_:

        Call Excel_1004(Err.Number, Err.Description)

        ' Resume Next carries on with the statement after the failing one, so a failed
        ' activate is reported and the remaining steps still run.
        Resume Next
    End Sub

    ' @object - соответствует RFR(iCell)
    '    iCell - номер обрабатываемой ячейки
    Public Sub WriteData_ESR(ByVal iCell As Integer, ByVal ShiftVert As Integer, ByVal ShiftHoriz As Integer)

        Dim iMes As Integer

        On Error GoTo Error_

        Select Case RFR(iCell).FN
                    '''''Текущая в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД (АЛГ,ОБ)
            Case "+>RDA", "+>RDAV", "SRK", "SRKV", "->RDA", "->RDAV", "-SRK", "-SRKV"
                ' These codes move only across columns; the next group moves only down rows.
                WVal(RFR(iCell), 0, ShiftHoriz, RFR(iCell).str, 1)

                ''''Чистая в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД (АЛГ,ОБ)
            Case "+^RDA", "+^RDAV", "RRK", "RRKV", "-^RDA", "-^RDAV", "-RRK", "-RRKV"
                WVal(RFR(iCell), ShiftVert, 0, RFR(iCell).str, 1)

                ''''Начальная в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД  =+++++
            Case "KSR", "KSRV", "-KSR", "-KSRV"
                WriteData_Vector(iCell, 0, ShiftHoriz)

                '''''Конечная в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД  =+++++
            Case "KRR", "KRRV", "-KRR", "-KRRV"
                WriteData_Vector(iCell, ShiftVert, 0)

                ''''Задолженность в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД  ==++++
            Case "RR24", "RR24V", "-RR24", "-RR24V"
                WVal(RFR(iCell), ShiftVert, 0, RFR(iCell).str, 1)

                '''''Проср задолж/ВАЛЮТЕ "ТЫС СО"/ПЕРИОД  ==++++
            Case "SR24", "SR24V", "-SR24", "-SR24V"
                WVal(RFR(iCell), 0, ShiftHoriz, RFR(iCell).str, 1)

                ''''Вероят срок погаш/ МЕС СО ЗНАКОМ   ===+++
            Case "RPS", "RPSV"
                If Trim(RFR(iCell).str) = "" Then
                    WVal(RFR(iCell), 0, 0, "N", 1)
                Else
                    iMes = RFR(iCell).Count
                    ' Scales to the period, e.g. G_PeriodLen 3, str "12", Count 6 gives 3 * 12 / 6
                    ' = 6. A Count of zero raises no error here because the quotient is a Double.
                    WVal(RFR(iCell), 0, 0, G_PeriodLen * Val(RFR(iCell).str) / iMes, 1)
                End If

                '   '''Вероят срок выборки/ МЕС СО ЗНАКОМ ===+++
            Case "RSK", "RSKV"
                If Trim(RFR(iCell).str) = "" Then
                    WVal(RFR(iCell), 0, 0, "N", 1)
                Else
                    iMes = RFR(iCell).Count
                    WVal(RFR(iCell), 0, 0, G_PeriodLen * Val(RFR(iCell).str) / iMes, 1)
                End If

                ''''Ср взвеш погаш/ МЕС СО ЗНАКОМ ==+++++
            Case "RPA", "RPAV", "RPX", "RPXV", "RPN", "RPNV"
                If Trim(RFR(iCell).str) = "" Then
                    WVal(RFR(iCell), 0, 0, "N", 1)
                Else
                    iMes = RFR(iCell).Count
                    ' This is an average without period scaling, e.g. str "12", Count 4 gives 3.
                    WVal(RFR(iCell), 0, 0, Val(RFR(iCell).str) / iMes, 1)
                End If

                ''''Пико ставка, %   ============
            Case "ZL", "ZL1"
                ' When Attr is set, nothing is written for these codes.
                If Trim(RFR(iCell).Attr) = "" Then
                    WVal(RFR(iCell), 0, 0, Trim(RFR(iCell).Txt), 1)
                End If

            Case "USER"
                WVal(RFR(iCell), 0, 0, gstrUserName, 1)

                ''''Валовая выручка в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД
            Case "VALL", "DALL"

                '''''Комиссионная в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД
            Case "VMON", "DMON"

                '''''Периодическая в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД
            Case "VPER", "DPER"

                '''''Новые в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД
            Case "VNEW", "DNEW"

            ' Nothing is written for NP codes.
            Case "NP", "NP1"
                Exit Sub
            Case Else
                ' Attr "I" or "E" writes "N". An empty or any other Attr writes str.
                If Trim(RFR(iCell).Attr) = "" Then
                    WVal(RFR(iCell), 0, 0, RFR(iCell).str, 1)
                Else
                    If Trim(RFR(iCell).Attr) = "I" Then
                        WVal(RFR(iCell), 0, 0, "N", 1)


                    Else
                        If Trim(RFR(iCell).Attr) = "E" Then
                            WVal(RFR(iCell), 0, 0, "N", 1)
                        Else
                            WVal(RFR(iCell), 0, 0, RFR(iCell).str, 1)
                        End If
                    End If
                End If

        End Select

        On Error GoTo 0
        Exit Sub
Error_:

        Call Excel_1004(Err.Number, Err.Description)
        ' Resume Next continues after the failing write, so later cases are unaffected.
        Resume Next
    End Sub
    Public Sub WriteData_Vector(ByVal iCell As Integer, ByVal ShiftVert As Integer, ByVal ShiftHoriz As Integer)
        Dim i As Integer
        Dim vct
        On Error GoTo Error_
        Select Case RFR(iCell).FN
                    ''''Начальная в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД  =+++++
            Case "KSR", "KSRV"
                ' vct is zero-based and holds G_PeriodLen entries, one per column offset.
                vct = GetCumulVect(iCell)
                For i = 1 To G_PeriodLen
                    ' And does not short-circuit, so vct(i - 1) is read even when G_NonNum is set.
                    If Not G_NonNum(iCell) And vct(i - 1) <> "" Then
                        WVal(RFR(iCell), 0, i - 1, CDbl(vct(i - 1)), 1)
                    End If
                Next i
            Case "-KSR", "-KSRV"
                vct = GetCumulVect(iCell)
                For i = 1 To G_PeriodLen
                    If Not G_NonNum(iCell) Then
                        ' Reversed order: with G_PeriodLen 3, offsets 0, 1, 2 get vct(2), vct(1),
                        ' vct(0).
                        If vct(G_PeriodLen - i) <> "" Then
                            WVal(RFR(iCell), 0, i - 1, CDbl(vct(G_PeriodLen - i)), 1)
                        ElseIf vct(0) <> "" Then
                            ' An empty entry is written as blank only when the first entry has a
                            ' value.
                            WVal(RFR(iCell), 0, i - 1, "", 1)
                        End If
                    End If
                Next i
                '''''Конечная в ВАЛЮТЕ "ТЫС СО"/ПЕРИОД  =+++++
            Case "KRR", "KRRV"
                vct = GetCumulVect(iCell)
                For i = 1 To G_PeriodLen
                    If Not G_NonNum(iCell) And vct(i - 1) <> "" Then
                        ' Same as KSR, but the series runs down rows.
                        WVal(RFR(iCell), i - 1, 0, CDbl(vct(i - 1)), 1)
                    End If
                Next i
            Case "-KRR", "-KRRV"
                vct = GetCumulVect(iCell)
                For i = 1 To G_PeriodLen
                    If Not G_NonNum(iCell) Then
                        If vct(G_PeriodLen - i) <> "" Then
                            WVal(RFR(iCell), i - 1, 0, CDbl(vct(G_PeriodLen - i)), 1)
                        ElseIf vct(0) <> "" Then
                            WVal(RFR(iCell), i - 1, 0, "", 1)
                        End If
                    End If
                Next i
        End Select
        Exit Sub
Error_:

        Call Excel_1004(Err.Number, Err.Description)
        ' A failing CDbl skips only that element, and the loop goes on.
        Resume Next
    End Sub
End Module
End Namespace
