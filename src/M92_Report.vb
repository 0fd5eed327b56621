Option Explicit On
Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace Torlafen.Net
Partial Module M92_Report

#Region "-- global data ----------------------------------------------------------"

    Public Const G_Pipe = "|"
    Public G_DailyArr2(,) As Object
    Public G_NonNum() As Boolean
    Public ListAllRep As Boolean, RepPrinter As String
    Public AppendDateCode As Boolean
    Public Pass() As String 'array of adfPass strings
    Public RFR() As TypeRFR
    Public InUse As TypeInUse
    Public Src_E() As SourceParam
    Public Src_S() As SourceParam
    Public Src_R() As SourceParam
    Public Src_U() As SourceParam
    Public Dat_E As TypeDBF
    Public Dat_S As TypeDBF
    Public Dat_R As TypeDBF
    Public Dat_U As TypeDBF

    Public G_FileAttrOld() As String  'vector with original file attributes

#Region "-- delete -----------------------------------------------------------"
    ' group report
    Public G_NewRepGroup() As Object
    Public G_SelGroup() As Boolean
    Public G_GroupName() As String
    Public G_SelGroupName() As String
    Public G_SelTemplates() As String
    Public G_Template As String

    ' messages
    Public MessLine() As String
    Public BrowLine() As String

    ' counting of items
    Public Count_E As Integer 'number of items in InUse.e
    Public Count_S As Integer    'number of items in InUse.s
    Public Count_R As Integer    'number of items in InUse.r
    Public Count_U As Integer    'number of items in InUse.u
#End Region

    ' global current paths and book/sheet name
    Public G_PathToXlsAct As String
    Public G_PathToXltAct As String
    Public G_AutoPathToXltAct As String
    Public G_AutoPathToXlsAct As String

    ' periods lengths and bounds
    Public G_PeriodStart As Date
    Public G_PeriodEnd As Date
    Public G_AutoPeriodEnd As Date
    Public G_PeriodLen As Integer
    Public G_PeriodStart24 As Date
    Public G_PeriodEnd24 As Date
    Public G_PeriodLen24 As Integer

    ' global parameters of run
    Public G_RepDay As Integer    ' flag: G_RepDay = 0 - all days, G_RepDay = 1 - day report only
    Public G_StockDayOne As Integer ' flag: G_StockDayOne = 0 - StocksMonth, G_StockDayOne = 1 - StocksDayOne
    Public G_StockDayCum As Integer ' flag: G_StockDayCum = 0 - StocksNext, G_StockDayCum = 1 - StocksCum
    Public G_SeriousErr As Boolean
    Public G_Failed As Boolean
    ' identification of workbook and sheet after processing
    Public BookFullNameAct As String, BookFullNameActX As String, SheetNameAct As String
    Public NewRepName As String
    Public NewReportsOnly As Boolean 'generate new report(s) only
    Public G_MultiRep As Boolean 'generate report group
    Public G_AutoRepPrint As Boolean 'generate automatic report group
    Public G_AutoRepDays As Integer 'number of report days
    Public G_AppendDateCode As Boolean 'append date code to output filename
    Public gstrUserName As String, gcErrName As String, gcErrNamePom As String, gcErrListPom As String
#End Region

#Region "-- global constants --------------------------------------------------------"

    Public Const ExtIBS As String = ".IBS"
    Public Const SuperPass As String = "ADMIN"
    Public Const RefHead As String = "#?:*" '7.20.4.1
    Public Const DbfConnect As String = "FoxPro 2.5;" '7.20.4.12
    Public Const RWIZARD_XLT As String = "RWIZARD.XLT" '7.20.4.12
    Public Const TkdColCount As Integer = 14 '8.4.31.2 
    Public Const AttrIncomplete As String = "I"
    Public Const AttrNone As String = "E"
    Public Const ValNone1 As String = "N"
    Public Const ValNone2 As String = "*"

#End Region


#Region "-- GroupName, GroupList ()----------------------------------------------" '8.2.10
    Public Sub AutoReports()
        Dim i As Integer, k As Integer, j As Integer, FileName As String
        Dim newGroup() As String = {}
        If G_Bits <> 32 Then Return
        ReDim G_SelGroupName(0)
        QuitExcel()
        Dim StartAN As Date, EndAN As Date
        Dim savedForm As Form
        Dim ErrMess As String = ""
        If Not IsExcelObjOK(ErrMess) Then
            AppendToFile(RF.LOG, Msg(802, -1)) '8.4.27
            Return
        End If
        ReDim MessLine(0) ' clear report some messages
        G_SeriousErr = False
        G_PathToXltAct = G_AutoPathToXltAct
        G_PathToXlsAct = G_AutoPathToXlsAct
        ' Name arrays keep slot 0 unused, so UBound 0 means empty. The template folder is scanned
        ' only when the cached list is empty.
        k = UBound(G_GroupName) 'complete list of all xlt in StandAutorep dir
        If k = 0 Then
            GroupList(Nothing, G_PathToXltAct, "*.XLT", newGroup)
            If IsArrayOK(newGroup) Then k = UBound(newGroup)
            If k = 0 Then Return

            ReDim G_GroupName(k)
            j = 0
            For i = 1 To k
                FileName = newGroup(i)
                If Left(FileName, 1) <> "~" Then 'the files starting by ~ are ignored
                    j = j + 1
                    G_GroupName(j) = FileName
                End If
            Next i
            ' The list shrinks to the j names kept after skipping "~" files.
            ReDim Preserve G_GroupName(j)
        End If
        newGroup = G_GroupName
        If Not IsArrayOK(newGroup) Then Return
        k = UBound(newGroup)
        If k = 0 Then Return 'AutoReports: 30.12.2015
        ' G_SelGroup is zero-based while the names start at 1, so flag i-1 belongs to name i.
        ReDim G_SelGroup(k - 1)
        ReDim G_SelGroupName(k)
        ReDim G_SelTemplates(0)
        For i = 1 To k
            G_SelGroup(i - 1) = True
        Next i
        G_AutoRepPrint = False
        'new concept
        ReDim G_NewRepGroup(0)
        EndAN = G_AutoPeriodEnd
        If G_AutoRepDays = 0 Then 'generate full month up to EndAN
            StartAN = GetMonth1st(EndAN, 0)
        Else 'generate selected number of days ending by EndAN
            ' For example, G_AutoRepDays = 7 with EndAN on the 10th gives StartAN on the 4th (10 -
            ' 7 + 1), with both ends included.
            StartAN = DateAdd(DateInterval.Day, -G_AutoRepDays + 1, EndAN)
        End If
        AppendDateCode = True
        AppendDateCode = G_AppendDateCode
        ' G_CurForm stays Nothing for the whole run, so MessBar calls made during the run receive
        ' Nothing. It is put back afterwards.
        savedForm = G_CurForm
        G_CurForm = Nothing
        RunReport(StartAN, EndAN, k)
        G_CurForm = savedForm
        '----------------------------------------------------
        ' generate all reports (reading Excel templates)
        '----------------------------------------------------
        CloseWBooks(G_Excel)
        ' showing results
        ReDim G_SelGroup(0), G_GroupName(0), G_SelGroupName(0), G_SelTemplates(0), G_NewRepGroup(0),
              MessLine(0)
        G_MultiRep = False
    End Sub

    'rutina dopisuje zpravu do vectoru MessLine[]
    Public Sub AddMess(Mess As String)
        Dim CellLine() As String, i, j As Integer
        ReDim CellLine(1)

        If InStr(Mess, vbCr) > 0 Then  'ak existuje symbol /r v texte
            LineDemount(Mess, CellLine, vbCr, "")
        Else
            CellLine(1) = Mess
        End If

        For i = 1 To UBound(CellLine)
            ' MessLine must already be dimensioned, as AutoReports does with ReDim MessLine(0).
            ' Lines are appended from slot 1 on.
            j = UBound(MessLine) + 1
            ReDim Preserve MessLine(j)
            MessLine(j) = CellLine(i)
        Next i
    End Sub
    'rutina vytvorí zoznam dočasných súborov polygónu Nového reportu
    Public Sub CreateTempList(strTempDir As String, ByRef UserTemp() As String)
        Dim i As Integer
        strTempDir = Trim(strTempDir)
        ' A blank folder falls back to the shared folder under the application path.
        If strTempDir = "" Then
            strTempDir = PathTo.App + "SHARED\" '8.4.31.3
        End If
        ReDim UserTemp(0)
        ' EPPlus reports from the group templates that the report manager lists (frmRep2).
        ObsahDir(strTempDir, If(G_EPPlus, "*~TMPT.XLSX", "*.XLT"), UserTemp, 0)
        ' The loop walks backwards so that deleting an item does not shift entries that are still
        ' unvisited.
        For i = UBound(UserTemp) To 1 Step -1
            If Left(UserTemp(i), 1) = "~" Then DelItemsVect(UserTemp, i, 1)
        Next i
    End Sub
    'rutina scans directory ThePath for all files with Pattern PATTERN
    '       gives back only the actual names without path and extension
    Public Sub GroupList(TheList As ListBox, ThePath As String, Pattern As String,
            Optional ByRef vntGroups() As String = Nothing)
        Dim i As Integer, TheFile As String
        TheFile = ThePath + Pattern
        ReDim vntGroups(0)
        ObsahDir(ThePath, Pattern, vntGroups, 0)
        SortAndOrderVector(0, vntGroups)
        For i = 1 To UBound(vntGroups)
            ' Only base names are kept, so callers never see the path or extension.
            vntGroups(i) = BaseName(vntGroups(i))
        Next i
        If TheList Is Nothing Then Return
        TheList.Items.Clear()
        If UBound(vntGroups) > 0 Then FillInList(TheList, vntGroups)
        If TheList.Items.Count > 0 Then TheList.Items.RemoveAt(0)
    End Sub
    'dekóduje FN z názvu súboru .IBS v tvare YYYYMMDD.IBS na skutocný FN
    Public Function GetDecodedName(TheName As String, ByRef TheDate As Date) As String
        Dim Yrs As String, IntN As Integer, Rval As Boolean
        TheName = Trim(BaseName(TheName)) 'erase the path
        TheDate = #12:00:00 AM#
        ' ak súbor nemá tvar '20140901.IBS, tak posun, inak sa vráti default "#?:*"
        If Len(TheName) > 6 Then
            Yrs = Right(TheName, 6)
            Rval = IsAppInt(Yrs, IntN)
            If Rval Then
                ' The last six digits are read as YYMMDD. For example, "ABC140901" gives name
                ' "ABC" and date 2014-09-01. A leading 91 to 99 maps to 1991 to 1999, and anything
                ' else maps to the 2000s.
                If Val(Left(Yrs, 2)) > 90 Then 'fn namodelovaný pre 4-ciferný rok 20YYMMDD
                    Yrs = "19" + Yrs  '1900...1990
                Else
                    Yrs = "20" + Yrs '2000...2090
                End If
                TheName = Left(TheName, Len(TheName) - 6)
                TheDate = GetDateIbs(Yrs + ExtIBS)
            End If
        End If
        Return TheName
    End Function
    'rutina naplni iCell-ty radok info praveho SERIALU
    Public Sub List_E(iCell As Integer, ExcIdx As Integer,
            NewPath As String, NewBook As String, NewSheet As String)
      ' An empty book or sheet adds no row and leaves Count_E unchanged.
      If NewBook = "" Then Return
      If NewSheet = "" Then Return
      NewPath = UCase(Trim(NewPath))
      NewBook = UCase(Trim(NewBook))
      NewSheet = UCase(Trim(NewSheet))
      ' Only cells 1 to iCell-1 are searched, so a repeated path, book and sheet reuses the
      ' earlier row number. Count_E then grows only for distinct sources.
      For i As Integer = 1 To iCell - 1 'kvoli retazcovemu porovnaniu musia byt vsetky (aj ich premap.) pismena UC
        Dim s1 As String = UCase(Trim(InUse.E(1, i).ThePath))
        Dim s2 As String = UCase(Trim(InUse.E(1, i).TheBook))
        Dim s3 As String = UCase(Trim(InUse.E(1, i).TheSheet))
        If (NewPath = s1) And (NewBook = s2) And (NewSheet = s3) Then
          InUse.E(1, iCell).ThePath = InUse.E(1, i).ThePath
          InUse.E(1, iCell).TheBook = InUse.E(1, i).TheBook
          InUse.E(1, iCell).TheSheet = InUse.E(1, i).TheSheet
          InUse.E(1, iCell).TheRow = InUse.E(1, i).TheRow
          Return
        End If
      Next i
      'we are here only if all existing cells do not match
      Count_E = Count_E + 1
      InUse.E(1, iCell).ThePath = NewPath
      InUse.E(1, iCell).TheBook = NewBook
      InUse.E(1, iCell).TheSheet = NewSheet
      InUse.E(1, iCell).TheRow = Count_E
    End Sub
    'rutina naplni iCell-ty radok info praveho SERIALU
    Public Sub List_S(iCell As Integer, SrcIdx As Integer, NewTag As String)
        If NewTag = "" Then Return
        NewTag = Trim(NewTag)
        ' There is no duplicate search here, so every non-empty tag takes a new row.
        Count_S = Count_S + 1
        InUse.s(1, iCell).TheTag = NewTag
        InUse.s(1, iCell).TheRow = Count_S
    End Sub
    'rutina naplni iCell-ty radok info praveho SERIALU
    Public Sub List_U(iCell As Integer, NewFn As String)
        NewFn = Trim(NewFn)
        ' Trimming before the test means blank-only names add no row.
        If NewFn = "" Then Return
        Count_U = Count_U + 1
        InUse.U(1, iCell).TheFn = NewFn
        InUse.U(1, iCell).TheRow = Count_U
    End Sub
    'rutina naplni iCell-ty radok info praveho TASKOVACIEHO subora
    Public Sub List_R(iCell As Integer, TaskIdx As Integer, NewFunction As String,
            NewPath As String, NewTask As String, NewTag As String)
      ' Every guard must pass before Count_R increases. Path, task and tag are stored upper-cased,
      ' while the function name is stored as passed.
      If NewPath = "" Then Return
      If NewTask = "" Then Return
      If NewTag = "" Then Return
      If TaskIdx < 1 Then Return
      NewPath = UCase(Trim(NewPath))
      NewTask = UCase(Trim(NewTask))
      NewTag = UCase(Trim(NewTag))
      Count_R = Count_R + 1
      InUse.R(1, iCell).TheFn = NewFunction
      InUse.R(1, iCell).ThePath = NewPath
      InUse.R(1, iCell).TheTask = NewTask
      InUse.R(1, iCell).TheTag = NewTag
      InUse.R(1, iCell).TheRow = Count_R
    End Sub
    'vráti dátum, keby vracia ZERO, tak je to chybná konverzia
    Public Function GetDateIbs(NameIbs As String) As Date
        Dim rok As Integer, mesiac As Integer, den As Integer, DatIbs As Date
        rok = Val(Left(NameIbs, 4)) '2010
        mesiac = Val(Mid(NameIbs, 5, 2)) '12
        den = Val(Mid(NameIbs, 7, 2)) '31
        DatIbs = DateSerial(rok, mesiac, den)
        ' Rebuilding the name from the date and comparing rejects dates that DateSerial would roll
        ' over. For example, "20100230.IBS" becomes 2010-03-02, which gives "20100302.IBS", so the
        ' zero date is returned. The input must also carry the .IBS extension, in any case, or the
        ' comparison fails.
        Return If(UCase(NameIbs) = UCase(GetNameIbs(DatIbs)), DatIbs, #12:00:00 AM#)
    End Function
    'priradi z datumu jeho názov vo formáte YYYYMMDD.IBS bez rozlišovania veľkých písmen
    Public Function GetNameIbs(TheDate As Date) As String
        'return "YYYY" + "MM" + "DD" + "."  + IBS
        Return Format(TheDate, "yyyyMMdd") + ExtIBS
    End Function

    'rutina vráti povolene načítané hodnoty z príslušnej externej DBF databázy (SRC)
    Public Function GetRecValues(ByRef cellRFR As TypeRFR, Optional ValCol As String = "") As String()
        Dim AgrFun As String, blnLastVal As Boolean, blnDaySum As Boolean, Dat1 As Date, DatN As Integer 'pozri SELECT POMOCOU READ_FIX_RECORDS()
        Dim blnHourly As Boolean
        Dim Txt As String, From As String, Into As String, Y As String, FN As String
        Dim res(-1) As String
        Txt = ""
        From = ""
        Into = ""
        Y = ""
        FN = ""
        AgrFun = ""
        FN = UCase(Trim(cellRFR.FN)) '8.2.5
        If ValCol = "" Then 'solve MVAL/RVAL standard
          ValCol = "MVAL"
          ' Both tests are needed because "V24" ends in 4. For example, "XV24" and "XV" both read
          ' RVAL, while "X24" reads MVAL.
          If Right(FN, 1) = "V" Or Right(FN, 3) = "V24" Then 'money/numeric field
            ValCol = "RVAL" '8.4.30
          End If
        End If
        ' nahrátie hlavnej query (výber vstupnej databázy) a jej fnčných parametrov, vracia aj Period
        DefQueryParams(cellRFR, AgrFun, blnLastVal, Dat1, DatN, blnDaySum, blnHourly)
        Txt = cellRFR.Txt
        From = cellRFR.From
        Into = cellRFR.Into
        Y += Msg(184, -1) + " " + Txt + "  - " '3.2.43 AK YEAR=0 tak to ani netreba
        Y += Msg(311, -1) & " " & GetAppDate(Dat1) ' "FROM "
        ' For DatN = 3 starting on the 1st, the text shows the 1st to the 3rd.
        If DatN > 1 Then Y += "-" + GetAppDate(Dat1.AddDays(DatN - 1))
        Y += " ..." 'value period in the second line
        MessBar(G_CurForm, Y, 4)
        ' Only when both From and Into are empty is the value read by tag. If either one is set,
        ' the conversion path is taken.
        If (From = "") And (Into = "") Then 'bezna funkcia, vyber zo vstupneho suboru (sumy, blanky, stocks)
            res = GetRecValuesForTag(Txt, AgrFun, ValCol, Dat1, DatN, blnLastVal, blnDaySum, blnHourly)
        Else ' zvlastne funkcie konvertujuce sumy zo zdrojoveho suboru From na iny cielovy Into (dermatoglyfy)
            res = GetRecValuesForVar(Txt, From, Into, AgrFun, ValCol, Dat1, DatN, blnLastVal, blnDaySum, blnHourly)
        End If
        ' Every result passes through GetSrcValues2, whichever branch produced it.
        res = GetSrcValues2(cellRFR, Txt, DatN, blnHourly, res)
        ' This clears the status text set above.
        MessBar(G_CurForm, "", 4)
        Return res
    End Function

#End Region

End Module
End Namespace
