' Writes working text files for a task, with two functions and one sub sharing the same pattern.
' Each function rebuilds a CSV file, named from PathTo.Task and WRK.JustName, with a header row
' and then one row per selected array entry. The functions return 0 on success or the negated
' error number on failure. Arrays are read from index 1 up to UBound of the first array, so index
' 0 is ignored and the other arrays must reach at least that far.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing

Namespace Torlafen.Net
Partial Module M13_Files


    ''' <summary>
    ''' Entries with an empty tag name are left out; an error number such as 75 is returned as -75
    ''' after the file is closed.
    ''' </summary>
    Function CSV_SaveImpTags(ByVal VarID() As String, ByVal TagID() As String, _
                             ByVal VarDesc() As String, ByVal TagUt() As String) As Integer
        'zápis pracovního souboru pro import do Calremexu (*_IN.CSV )
        On Error GoTo ErrCatch
        Dim i As Integer, iSoubor As Integer
        Dim strFile As String = PathTo.Task & WRK.JustName & "_IN.CSV"
        KillFile(strFile)
        iSoubor = FreeFile()
        FileOpen(iSoubor, strFile, OpenMode.Output)
        WriteLine(iSoubor, "Reconid", "Tagname", "Popis", "EuNazev")
        For i = 1 To UBound(VarID)
            If TagID(i) <> "" Then
                WriteLine(iSoubor, VarID(i), TagID(i), VarDesc(i), TagUt(i))
            End If
        Next
        FileClose(iSoubor)
        Return 0
ErrCatch:
        i = Err.Number
        If iSoubor <> 0 Then FileClose(iSoubor)
        Return -i
    End Function

    ''' <summary>
    ''' Only entries whose type is not "M" are written, with three values each.
    ''' </summary>
    Public Function CSV_SaveCalcVars(ByVal VarID() As String, ByVal VarDesc() As String, _
                                    ByVal VarUT() As String, ByVal VarTP() As String) As Integer
        'export vypocitanych promennych v CSV formatu
        '   zápis pracovního souboru pro export obecně (*OUT.CSV )
        On Error GoTo ErrCatch
        Dim i As Integer, iSoubor As Integer
        Dim strFile As String = PathTo.Task & WRK.JustName & "_OUT.CSV"
        KillFile(strFile)
        iSoubor = FreeFile()
        FileOpen(iSoubor, strFile, OpenMode.Output)
        WriteLine(iSoubor, "Reconid", "Popis", "EuNazev", "Min", "Max")
        For i = 1 To UBound(VarID)
            If VarTP(i) <> "M" Then WriteLine(iSoubor, VarID(i), VarDesc(i), VarUT(i))
        Next
        FileClose(iSoubor)
        Return 0
ErrCatch:
        i = Err.Number
        If iSoubor <> 0 Then FileClose(iSoubor)
        Return -i
    End Function


    Public Sub InsertToFile(ByVal strFile As String, ByVal ParamArray vntPar() As Object)
        'zápis do souboru parametru 
        Dim i As Integer, strVal As String
        Dim iSoubor As Integer
        If Not IsArray(vntPar) Then Exit Sub
        strFile = Trim(strFile)
        If strFile = "" Then Exit Sub
        On Error GoTo Err_Create
        iSoubor = FreeFile()
        FileOpen(iSoubor, strFile, OpenMode.Output)
        For i = 0 To UBound(vntPar)
            ' Each argument is converted to String by late binding, which Option Strict Off
            ' permits.
            strVal = vntPar(i)
            PrintLine(iSoubor, strVal)
        Next i
' A successful run also falls through here with Err.Number 0, so the file is closed and nothing is
' raised; on failure the error is raised again after closing.
Err_Create:
        i = Err.Number
        strVal = Err.Description
        FileClose(iSoubor)
        If i <> 0 Then Err.Raise(i, , strVal)
    End Sub

End Module
End Namespace
