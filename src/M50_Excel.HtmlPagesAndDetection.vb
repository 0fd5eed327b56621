' Builds an HTML report piece by piece and works with Excel through COM. Helper functions return
' markup for a page heading, a linked contents list, table captions, column headers and table
' wrappers. HTMLPrepareValues must run before HTMLSaveRowValues: it transposes the value array,
' wraps each cell in a td and fills strRows, which the save step reads to skip blank rows.
' SaveHTMLEnd then appends the closing tags. Anchors named T_Page plus an index tie the contents
' links to the table captions. Other routines check and describe simulation results, release COM
' objects, detect Excel's bitness and convert files whose header matches a fixed signature to xlsx
' through Excel automation.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Torlafen.Net
Partial Module M50_Excel

#Region "HTML export"
  Public Function HTMLPageHead() As String
    Dim strTitle As String, strHead As String, strTime As String, strTask As String, strUser As String
    strTitle = GetAppCapt(True)
    ' BalTime2 is saved, cleared while the task caption is built, then restored, so the caption is
    ' made without it and the shared value ends unchanged.
    strTime = BDT.BalTime2
    BDT.BalTime2 = ""
    strTask = GetTaskCapt(True, True)
    If WRK.JustName = "" Then strTask = ""
    BDT.BalTime2 = strTime
    strUser = ""
    ' With no USR.ID the user cell is still written, only empty.
    If USR.ID <> "" Then strUser = Msg(1334, -1) & ": " & USR.ID
    strTime = Msg(1333, -1) & ":  " & GetAppDate(Date.Now.Date) & " " & GetAppTime(Date.Now)
    ' Layout: the title spans three columns, then date/time and user separated by an empty cell, a
    ' spacer row, and the bold task caption.
    strHead = "<table border=0 cellpadding=0 cellspacing=0 style='border-collapse: collapse'>" & vbNewLine
    strHead += "<tr>" & vbNewLine
    strHead += "<td colspan=3 style='font-size: 16.0pt'>" & vbNewLine
    strHead += "<b>" & strTitle & "</b>" & vbNewLine
    strHead += "</td>" & vbNewLine
    strHead += "</tr>" & vbNewLine & vbNewLine
    strHead += "<tr>" & vbNewLine
    strHead += "<td style='font-size: 12.0pt'>" & vbNewLine
    strHead += strTime & vbNewLine
    strHead += "</td>" & vbNewLine
    strHead += "<td height= 12.0pt>" & vbNewLine
    strHead += "</td>" & vbNewLine
    strHead += "<td style='font-size: 12.0pt'>" & vbNewLine
    strHead += strUser & vbNewLine
    strHead += "</td>" & vbNewLine
    strHead += "</tr>" & vbNewLine & vbNewLine
    strHead += "<tr height= 12.0pt'>" & vbNewLine
    strHead += "</tr>" & vbNewLine & vbNewLine
    strHead += "<tr>" & vbNewLine
    strHead += "<td style='font-size: 12.0pt'>" & vbNewLine
    strHead += "<b>" & strTask & "</b>" & vbNewLine
    strHead += "</td>" & vbNewLine
    strHead += "</tr>" & vbNewLine & vbNewLine
    strHead += "</table>" & vbNewLine
    Return strHead
  End Function

  Public Function HTMLContents(ByVal intSCount As Integer, ByRef strSheet() As String) As String
    Dim str As String, i As Integer
    HTMLContents = ""
    ' Zero or negative counts give an empty string. Otherwise indices 0 through intSCount are
    ' read, so strSheet needs at least intSCount + 1 entries; empty names are skipped.
    If intSCount <= 0 Then Exit Function
    str = "<ul>" & vbNewLine
    For i = 0 To intSCount
      If strSheet(i) <> "" Then
        ' strSheet is ByRef, so the caller's names also come back with &nbsp; in place of spaces.
        strSheet(i) = strSheet(i).Replace(" ", "&nbsp;")
        ' The anchor T_Page plus i matches the one HTMLTabTitle writes for the same PageIdx, so
        ' both must use the same numbering for links to work.
        str = str & "<li><a href='#T_Page" & i & "'>" & strSheet(i) & "</a></li>" & vbNewLine
      End If
    Next i
    str = str & "</ul>" & vbNewLine
    Return str
  End Function

  Public Function HTMLColHeaders(ByVal strCol() As String) As String
    Dim intU As Integer, i As Integer, strFrm As String
    intU = UBound(strCol)
    strFrm = "<tr bgcolor=#eFeFeF>" & vbNewLine
    ' Index 0 is skipped, so headers line up with the 1-based strFrm that HTMLPrepareValues reads.
    For i = 1 To intU
      strFrm = strFrm & "<th class='c'>" & strCol(i) & "</th>" & vbNewLine
    Next i
    strFrm = strFrm & "</tr>" & vbNewLine
    Return strFrm
  End Function

  Public Sub HTMLPrepareValues(ByVal strFrm() As String, ByRef vntValArr(,) As String, ByRef strRows() As String)
    Dim intU1 As Integer, intU2 As Integer, i As Integer, ii As Integer, strVal As String, iii As Integer, VntVal As Double
    ' After this call the first index is treated as the row, as in LookForEmptyRows and
    ' HTMLSaveRowValues.
    vntValArr = GetTranspArray(vntValArr)
    LookForEmptyRows(vntValArr, strRows)
    intU1 = UBound(vntValArr)
    intU2 = UBound(vntValArr, 2)
    ' strFrm is read at ii + 1, so columns are capped at UBound(strFrm) - 1. For example, formats
    ' 1..4 (UBound 4) and 6 columns (UBound 5) give intU2 = 3, and ReDim Preserve drops the last
    ' two columns.
    intU2 = GetMin(intU2, UBound(strFrm) - 1)
    ReDim Preserve vntValArr(intU1, intU2)
    For i = 0 To intU1
      For ii = 0 To intU2
        ' A row is wrapped when it or the next row has content; the last row is compared with
        ' itself. Flags {"a","","","b"} skip row 1 but wrap row 2, so a run of blank rows shrinks
        ' to the one before the next content row. Skipped rows keep raw values, and
        ' HTMLSaveRowValues applies the same test, so they are never written.
        iii = GetMin(i + 1, intU1)
        If strRows(i) = "" AndAlso strRows(iii) = "" Then Exit For
        ' "@" marks a text column, shown left-aligned.
        If strFrm(ii + 1) = "@" Then
          vntValArr(i, ii) = "<td style='text-align: left'>" & vntValArr(i, ii) & "</td>"
        Else
          ' A format containing 0 is numeric: the value is formatted only when IsAppDbl parses it,
          ' otherwise the text is kept as is. The cell is right-aligned either way.
          If strFrm(ii + 1) Like "*0*" Then
            strVal = vntValArr(i, ii)
            If IsAppDbl(strVal, VntVal) Then strVal = Format(VntVal, strFrm(ii + 1))
            vntValArr(i, ii) = "<td style='text-align: right'>" & strVal & "</td>"
          Else
            vntValArr(i, ii) = "<td style='text-align: right'>" & vntValArr(i, ii) & "</td>"
          End If
        End If
      Next ii
    Next i
  End Sub
  ''' <summary>
  ''' Each kept row goes to AppendToFile as one complete tr. vntValArr and strRows should be the
  ''' pair HTMLPrepareValues produced.
  ''' </summary>
  Public Sub HTMLSaveRowValues(ByVal strFile As String, ByVal vntValArr(,) As String, ByVal strRows() As String)
    Dim strFrmOut As String, i As Integer, ii As Integer, iii As Integer
    Dim intU1 As Integer, intU2 As Integer
    intU1 = UBound(vntValArr)
    intU2 = UBound(vntValArr, 2)
    For i = 0 To intU1
      iii = GetMin(i + 1, intU1)
      If strRows(i) <> "" OrElse strRows(iii) <> "" Then
        strFrmOut = "<tr>" & vbNewLine
        For ii = 0 To intU2
          strFrmOut = strFrmOut & vntValArr(i, ii) & vbNewLine
        Next ii
        strFrmOut = strFrmOut & "</tr>" & vbNewLine
        AppendToFile(strFile, strFrmOut)
      End If
    Next i
  End Sub

  Public Function HTMLTabTitle(ByVal PageIdx As Integer, ByVal TabTitle As String) As String
    Dim str As String
    ' An empty title returns Nothing, so that page gets neither caption nor anchor.
    If TabTitle = "" Then Exit Function
    str = "<caption class='a' style='text-align: left;font-size: 12.0pt'>" & vbNewLine
    str = str & "<a name='T_Page" & PageIdx & "'></a>" & vbNewLine
    str = str & "<b>" & TabTitle & "</b>" & vbNewLine
    str = str & "</caption>" & vbNewLine
    Return str
  End Function

  Public Sub SaveHTMLEnd(ByVal strFile As String)
    Dim FF As Integer, strFrm As String
    ' An empty path does nothing. Append mode puts the closing tags after everything written
    ' before, and PrintLine adds one more line break.
    strFile = Trim(strFile)
    If strFile = "" Then Exit Sub
    FF = FreeFile()
    FileOpen(FF, strFile, OpenMode.Append)
    strFrm = "</body>" & vbNewLine
    strFrm = strFrm & "</html>" & vbNewLine
    PrintLine(FF, strFrm)
    FileClose(FF)
  End Sub

  Public Function HTMLStartTab() As String
    Dim str As String
    str = "<tr>" & vbNewLine
    str = str & "<td style='font-size: 11.0pt'>" & vbNewLine
    str = str & "<table border=0 cellpadding=4 cellspacing=1 style='{border-collapse: collapse;} td {border: 0px solid gray; padding: 5px;}'>" & vbNewLine
    Return str
  End Function

  ''' <summary>
  ''' Closes the inner table, cell and row opened by HTMLStartTab, then one more table that the
  ''' surrounding markup must already have opened.
  ''' </summary>
  Public Function HTMLEndTab() As String
    Dim str As String
    str = "</table>" & vbNewLine
    str = str & "</td>" & vbNewLine
    str = str & "</tr>" & vbNewLine
    str = str & "</table>" & vbNewLine
    Return str
  End Function

  Public Sub LookForEmptyRows(ByVal vntValArr(,) As String, ByRef strRows() As String)
    Dim intU1 As Integer, intU2 As Integer, i As Integer, ii As Integer
    intU1 = UBound(vntValArr)
    intU2 = UBound(vntValArr, 2)
    ' strRows gets one entry per row: the trimmed concatenation of its cells. It is empty only
    ' when every cell is empty or consists only of spaces.
    ReDim strRows(intU1)
    For i = 0 To intU1
      For ii = 0 To intU2
        strRows(i) &= vntValArr(i, ii)
      Next ii
      strRows(i) = Trim(strRows(i))
    Next i
  End Sub
#End Region

#Region "Simulation results"
  Public Function IsSimDescOK(ByVal SelID As String, ByRef SimDesc As String) As Boolean
    Dim Ans As DialogResult
    ' The dialog is set up through the shared CRTF fields. NameZ is copied back to SimDesc
    ' whichever button closes frmName, but True comes only from OK with a non-empty name.
    With CRTF
      .VarTP = "HD"
      .MaxLen = 60
      ReDim .Capt(4)
      .Capt(4) = ""
    End With
    Dim str As String = WRK.JustName & ": " & Msg(2249, -1) & " #" & SelID, str2 As String = Msg(2160, -1) & " (" & Msg(1468, -1) & ") :"
    CRTF.Capt(0) = str : CRTF.Capt(1) = str2
    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
    CRTF.NameZ = SimDesc

    CRTF.VarTP = UCase(CRTF.VarTP)
    Dim f As New frmName : Ans = f.ShowDialog
    SimDesc = CRTF.NameZ

    Return (Ans = DialogResult.OK AndAlso CRTF.NameZ <> "")
  End Function

  Public Function IsSimReady(ByVal SelID As String) As Boolean
    Dim INP As String = "", OUTP As String = "", DESC As String = ""
    ' Val gives 0 for a non-numeric SelID, so such an ID loads record 0.
    Dim i1 As Integer = CInt(Val(SelID)), jeVys As Boolean = False
    SIM_Load(i1, "INPUT", INP) : SIM_Load(i1, "OUTPUT", OUTP) : SIM_Load(i1, "DESC", DESC)
    ' Ready means INPUT and OUTPUT are both stored. A description is asked for only when missing,
    ' and the result stays True even if that dialog is cancelled, in which case nothing is saved.
    If INP <> "" And OUTP <> "" Then
      If DESC = "" Then
        If IsSimDescOK(SelID, DESC) Then SIM_Save(i1, "DESC", DESC)
      End If
      jeVys = True
    End If
    Return jeVys
  End Function
#End Region

  ''' <summary>
  ''' Failures on single objects are ignored. Collect, wait for finalizers, collect again: the
  ''' second pass reclaims what the finalizers freed.
  ''' </summary>
  Public Sub ReleaseAllComObjects(ByVal ParamArray objs() As Object)
    For Each tempComObj As Object In objs
      If tempComObj IsNot Nothing Then
        Try
          Marshal.ReleaseComObject(tempComObj)
        Catch
        End Try
      End If
    Next
    GC.Collect()
    GC.WaitForPendingFinalizers()
    GC.Collect()
  End Sub

  ''' <summary>
  ''' obj is cleared on both success and failure, so the caller's reference is gone either way.
  ''' </summary>
  Public Sub ReleaseObject(ByRef obj As Object)
    Try
      Marshal.ReleaseComObject(obj)
      obj = Nothing
    Catch ex As Exception
      obj = Nothing
    Finally
    End Try
  End Sub
  Public Sub ReleaseObject2(ByRef obj As Object)
    Try
      Marshal.ReleaseComObject(obj)
    Catch
    Finally
      ' Runs even when ReleaseComObject throws.
      obj = Nothing
      GC.Collect()
      GC.WaitForPendingFinalizers()
    End Try
  End Sub

  ''' <summary>
  ''' obj is ByVal, so setting it to Nothing changes only the local copy.
  ''' </summary>
  Public Sub ReleaseObject3(ByVal obj As Object)
    Try
      Marshal.ReleaseComObject(obj)
      obj = Nothing
    Catch ex As Exception
      obj = Nothing
    Finally
      GC.Collect()
    End Try
  End Sub

  Public Function IsExcel64() As Boolean
    ' True only when this LocalMachine key can be opened.
    Dim regVL As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\16.0\Excel")
    Return (regVL IsNot Nothing)
  End Function

  Public Sub ExcelDetection()
    ' comApp is a late-bound Object, so value and version are resolved at run time through COM.
    Dim tKey As Type = Type.GetTypeFromProgID("Excel.Application")
    Dim comApp As Object = Activator.CreateInstance(tKey)

    ' Both statements are the same.
    Debug.Print("Value: {0}, Version: {1}", comApp.value, comApp.version)
    Debug.Print(String.Format("Value: {0}, Version: {1}", comApp.value, comApp.version))
  End Sub

  Public Function GetExcelBits(ByRef Mess As String) As Integer
    ' The result is 64 or 32, or 0 when the ProgID is unknown or any step throws; Mess holds the
    ' matching text.
    Mess = ""
    Dim jeB As Integer = 0, Excel As Object = Nothing
    Try
      ' Get the Type for "Excel.Application" (Excel VBA object model)
      Dim tKey As Type = Type.GetTypeFromProgID("Excel.Application")
      If tKey Is Nothing Then
        Mess = "Excel not installed."
        SaveDebug(Mess)
        Exit Function
      End If
      ' Create instance of Excel application
      Excel = Activator.CreateInstance(tKey)

      ' Get Hinstance property (COM library pointer)
      Dim z As Integer = Marshal.SizeOf(Excel.Hinstance)
      ' An 8-byte Hinstance value means 64-bit; any other size is taken as 32-bit.
      If z = 8 Then Mess = "Excel is 64-bit." : jeB = 64 Else Mess = "Excel is 32-bit." : jeB = 32

    Catch ex As Exception
      Mess = "Error when testing Excel bits: " & ex.Message
      SaveDebug(Mess)
    Finally
      ' Finally also runs after the early Exit Function, where Excel is still Nothing. Otherwise
      ' it logs the details, quits and releases the instance.
      If Excel IsNot Nothing Then
        Dim strInfo As String = String.Format("{0}, Version: {1}, Bits: {2}", Excel.value, Excel.version, jeB)
        SaveDebug(strInfo)
        Excel.Quit()
        ReleaseObject(Excel)
      End If
    End Try
    Return jeB
  End Function

  Public Sub UpdateXltToXltx(ByVal pathXLT As String, ByRef pathXLTX As String)
    Dim ext As String = Path.GetExtension(pathXLT) : If ext Is Nothing Then ext = ""
    ' The extension text is replaced, so C:\t\a.xlt becomes C:\t\a~TMPT.XLSX.
    pathXLTX = pathXLT.Replace(ext, "~TMPT.XLSX")
    ' An existing target is reused as is; a missing source gives an empty pathXLTX.
    Dim ex1 As Boolean = File.Exists(pathXLTX) : If ex1 Then Exit Sub
    Dim ex2 As Boolean = File.Exists(pathXLT) : If Not ex2 Then pathXLTX = "" : Exit Sub

    Dim realXLS As Boolean = IsRealXls(pathXLT)
    ' The conversion works in place, so the file holds xlsx content under its old name until the
    ' move renames it.
    If realXLS Then ConvertFormatToXlsx(pathXLT)

    ' File.Move does not overwrite, so the target is deleted first.
    KillFile(pathXLTX)

    If Not ex1 Then
      File.Move(pathXLT, pathXLTX)
    Else
      realXLS = IsRealXls(pathXLTX)
      If realXLS Then ConvertFormatToXlsx(pathXLTX)
      KillFile(pathXLT)
    End If
  End Sub

  Public Sub ConvertXlsToXlsx(ByVal pathXLS As String, ByRef pathXLSX As String)
    Dim realXLS As Boolean = IsRealXls(pathXLS)
    If realXLS Then ConvertFormatToXlsx(pathXLS)
    ' data.xls becomes data.XLSX; that path is then cleared so the rename can go ahead.
    pathXLSX = Path.ChangeExtension(pathXLS, ".XLSX")
    KillFile(pathXLSX)
    Dim ex1 As Boolean = File.Exists(pathXLS)
    Dim ex2 As Boolean = File.Exists(pathXLSX)
    If Not ex2 Then 'just rename the file
      File.Move(pathXLS, pathXLSX)
    Else 'otherwise convert the new file to xlsx and delete the old one
      realXLS = IsRealXls(pathXLSX)
      If realXLS Then ConvertFormatToXlsx(pathXLSX)
      KillFile(pathXLS)
    End If
  End Sub

  Public Sub ConvertFormatToXlsx(ByVal path As String)
    Dim app = New Excel.Application()
    ' With alerts off, SaveAs overwrites the open file's own path without a prompt and writes it
    ' in xlOpenXMLWorkbook format.
    app.DisplayAlerts = False
    Dim wrk As Excel.Workbook = app.Workbooks.Open(path)
    wrk.SaveAs(path, FileFormat:=Excel.XlFileFormat.xlOpenXMLWorkbook)
    wrk.Close()
    app.Quit()
    CloseObject(app)
  End Sub
  Public Function IsRealXls(ByVal path As String) As Boolean
    Using fs As New FileStream(path, FileMode.Open, FileAccess.Read)
      Dim header(7) As Byte
      ' Only the first eight bytes are compared. A shorter file leaves zeros in header, and no
      ' signature byte is zero, so it cannot match.
      fs.Read(header, 0, 8)
      Return header.SequenceEqual(New Byte() {&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1})
    End Using
  End Function
End Module
End Namespace
