' Writes the opening block of an error/warning report file and turns numeric error codes from
' several sources into readable text. StartError must run before anything is appended to a report,
' because only it chooses between overwriting and appending. GetRhsUDF evaluates one stored
' expression body through PutValues, copies the resulting error number into CE.ErrNum and passes
' the error state to AppendError with RF.LOG. ErrDescFCH splits one wide code space into bands and
' hands each band to ErrDescAsme, ErrDescApi or ErrDescNum. Most describers return built-in
' English text, which is swapped for a Msg lookup when TSK.DLLMode is False.
Imports System.Math
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Namespace Torlafen.Net
Partial Module M64_Solver2

    ''' <summary>
    ''' Opens strFile, writes the two header blocks and an underlined upper-case title, then closes
    ''' the file again, so later writers can reopen it by name.
    ''' </summary>
    Public Sub StartError(ByVal strFile As String, Optional ByVal NewFile As Boolean = True, Optional ByVal strMess As String = "")
        ' A blank or whitespace-only name means no report is wanted, so the method returns before
        ' any file number is taken.
        If Trim(strFile) = "" Then Exit Sub

        ' FreeFile returns a file number that is not in use, so this handle cannot clash with
        ' another file that is already open.
        Dim nu As Integer = FreeFile()
        If NewFile Then
            ' Output mode truncates an existing file, so a new report replaces any text left over
            ' from an earlier run.
            FileOpen(nu, strFile, OpenMode.Output)
        Else
            FileOpen(nu, strFile, OpenMode.Append)
            ' In append mode a blank line separates the new header from whatever the file already
            ' holds.
            PrintLine(nu, "")
        End If
        ' The headers come before the title, so every report starts with the same two blocks in
        ' the same order.
        SaveHeader2(nu, " ")
        SaveImpTime(nu, " ")
        ' When no message is given and the program is not in DLL mode, the Msg text 455 is used;
        ' both conditions are evaluated, since VB's And does not short-circuit.
        If strMess = "" And (Not TSK.DLLMode) Then strMess = Msg(455, -1)
        ' This English title is the last fallback, used in DLL mode or when Msg returns an empty
        ' string.
        If strMess = "" Then strMess = "Errors/warnings"
        ' The title is upper-cased and a leading space is added, so it lines up with the other
        ' single-space-indented lines written to the report.
        PrintUnderlined(nu, " " + UCase(strMess), "=")
        PrintLine(nu, " ")
        FileClose(nu)
    End Sub
    ''' <summary>
    ''' Evaluates the body stored at UDEPos and returns it as a Double; CError reports failure, and
    ''' the return value means something only when CError is False.
    ''' </summary>
    Public Function GetRhsUDF(UDEPos As Integer, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False) As Double
        Dim s As String = BDT.UDE.Body(UDEPos)
        ' False asks PutValues to evaluate the arguments.
        Dim bArgsToBasic As Boolean = False
        Dim bVarsToBasic As Boolean = False
        Dim bIsVal As Boolean = InputVals
        Dim EN As Integer
        Dim sInfo As String = ""
        ' PutValues returns the evaluated result as text and reports its error code through EN.
        Dim res As String = PutValues(s, bArgsToBasic, bVarsToBasic, bIsVal, EN, sInfo)
        CE.ErrNum = EN
        ' Assigning an Integer to a Boolean turns any nonzero code into True, so EN = 0 gives
        ' CError False and EN = -4 gives True.
        CError = EN
        ' AppendError also runs when there is no error, with CError False, before the early return
        ' below.
        AppendError(RF.LOG, CError, Nothing)
        ' On an evaluation error the result text is ignored and 0 is returned.
        If CError Then Return 0
        Dim dv As Double
        ' Text that IsAppDbl cannot read as a number also counts as an error, but dv is still
        ' returned, so callers must test CError rather than the value.
        If Not IsAppDbl(res, dv) Then CError = True
        Return dv
    End Function

    ''' <summary>
    ''' Sends a combined code to the matching describer by range; 0 matches no case and yields an
    ''' empty string.
    ''' </summary>
    Public Function ErrDescFCH(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        Select Case ErrNum
            ' Negative codes use the description the Visual Basic runtime gives for the matching
            ' positive error number.
            Case Is < 0
                On Error Resume Next
                ' Resume Next stops the raised error from leaving the function, so only its
                ' Description is read.
                Err.Raise(Abs(ErrNum))
                s = Err.Description
                ' The error state is cleared and normal handling restored, so the raised error
                ' cannot affect later code in the caller.
                Err.Number = 0
                On Error GoTo 0
            Case 1 To 100
                ' Codes 1 to 100 go through unchanged, so 7 reaches ErrDescAsme as 7.
                s = ErrDescAsme(ErrNum - 0)
            Case 101 To 200
                ' Codes 101 to 200 lose their offset of 100; for example, 137 becomes
                ' ErrDescApi(37), "Numerical problem - division by zero".
                s = ErrDescApi(ErrNum - 100)
            Case Is > 200
                ' Codes above 200 lose an offset of 200, so 205 becomes ErrDescNum(5), the density
                ' iteration message.
                s = ErrDescNum(ErrNum - 200)
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Codes 1 to 20 have English text that is replaced by the Msg entries 1251 to 1270 outside DLL
    ''' mode; any code without a case returns an empty string.
    ''' </summary>
    Public Function ErrDescAsme(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        Select Case ErrNum
            Case 1
                s = "Input Pressure EXCEEDS Critical value"
                ' Each case follows the same pattern: English text is the default, and the
                ' localized Msg text replaces it only when the program is not in DLL mode.
                If Not TSK.DLLMode Then s = Msg(1251, -1)
            Case 2
                s = "Input Pressure LESS THAN Minimum Permissible"
                If Not TSK.DLLMode Then s = Msg(1252, -1)
            Case 3
                s = "Input Temperature ABOVE Critical Value"
                If Not TSK.DLLMode Then s = Msg(1253, -1)
            Case 4
                s = "Input Temperature LESS THAN Minimum Permissible"
                If Not TSK.DLLMode Then s = Msg(1254, -1)
            Case 5
                s = "Input Temperature and/or Pressure NOT Permissible"
                If Not TSK.DLLMode Then s = Msg(1255, -1)
            Case 6
                s = "Input Pressure and/or Enthalpy NOT Permissible"
                If Not TSK.DLLMode Then s = Msg(1256, -1)
            Case 7
                s = "Input Pressure and/or Entropy NOT Permissible"
                If Not TSK.DLLMode Then s = Msg(1257, -1)
            Case 8
                s = "Input Enthalpy LESS THAN Minimum Value"
                If Not TSK.DLLMode Then s = Msg(1258, -1)
            Case 9
                s = "Input Entropy LESS THAN Minimum Value"
                If Not TSK.DLLMode Then s = Msg(1259, -1)
            Case 10
                s = "Input Entropy GREATER THAN Maximum Value"
                If Not TSK.DLLMode Then s = Msg(1260, -1)
            Case 11
                s = "Input Enthalpy at Given Entropy EXCEEDS Maximum Value"
                If Not TSK.DLLMode Then s = Msg(1261, -1)
            Case 12
                s = "Input Enthalpy at Given Entropy LESS THAN Minimum Value"
                If Not TSK.DLLMode Then s = Msg(1262, -1)
            Case 13
                s = "Input Temperature and/or Pressure NOT permissible"
                If Not TSK.DLLMode Then s = Msg(1263, -1)
            Case 14
                s = "Input Temperature LESS THAN Min Metastable Temperature"
                If Not TSK.DLLMode Then s = Msg(1264, -1)
            Case 15
                s = "Input Pressure and/or Enthalpy NOT Permissible"
                If Not TSK.DLLMode Then s = Msg(1265, -1)
            Case 16
                s = "Input Enthalpy LESS THAN Min Metastable Enthalpy"
                If Not TSK.DLLMode Then s = Msg(1266, -1)
            Case 17
                s = "Input Temperature and/or Pressure NOT permissible"
                If Not TSK.DLLMode Then s = Msg(1267, -1)
            Case 18
                s = "Input Pressure LESS THAN Min Value for 2-3 Boundary"
                If Not TSK.DLLMode Then s = Msg(1268, -1)
            Case 19
                s = "Input Pressure and/or Enthalpy 1 NOT Permissible"
                If Not TSK.DLLMode Then s = Msg(1269, -1)
            Case 20
                s = "Input Pressure and/or Temperature 2 NOT permissible"
                If Not TSK.DLLMode Then s = Msg(1270, -1)
            Case 31
                ' Codes 31 to 33 have no Msg entry, so they stay in English in every mode.
                s = "Input Temperature ABOVE freezing point of water"
            Case 32
                s = "Input Temperature and/or Pressure outside liquid region"
            Case 33
                s = "Input Temperature and/or Pressure outside vapor region"
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Returns English text in every mode, because no case consults Msg or TSK.DLLMode; codes
    ''' outside the listed cases return an empty string.
    ''' </summary>
    Public Function ErrDescApi(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        Select Case ErrNum
            Case 1
                s = "Input temperature LESS THAN minimum permissible"
            Case 2
                s = "Input reduced temperature LESS THAN minimum permissible"
            Case 3
                s = "Input pressure LESS THAN minimum permissible"
            Case 4
                s = "Input volume LESS THAN minimum permissible"
            Case 5
                s = "Input specific gravity LESS THAN minimum permissible"
            Case 6
                s = "Input density LESS THAN minimum permissible"
            Case 7
                s = "Input viscosity LESS THAN minimum permissible"
            Case 8
                s = "Input molecular weight LESS THAN minimum permissible"
            Case 9
                s = "Input refractive index LESS THAN minimum permissible"
            Case 10
                s = "Input smoke point LESS THAN minimum permissible"
            Case 11
                s = "Input pour point LESS THAN minimum permissible"
            Case 12
                s = "Input cloud point LESS THAN minimum permissible"
            Case 13
                s = "Input parameter LESS THAN minimum permissible"
            Case 14
                s = "Input acentric factor LESS THAN minimum permissible"
            Case 15
                s = "Input temperature GREATER THAN maximum permissible value"
            Case 16
                s = "Input reduced temperature GREATER THAN maximum permissible value"
            Case 17
                s = "Input pressure GREATER THAN maximum permissible value"
            Case 18
                s = "Input molecular weight GREATER THAN maximum permissible"
            Case 19
                s = "Input reduced pressure GREATER THAN maximum permissible value"
            Case 20
                s = "Input critical temperature NOT permissible"
            Case 21
                s = "Input critical pressure NOT permissible"
            Case 22
                s = "Input critical volume NOT permissible"
            Case 23
                s = "Input reduced temperature NOT permissible"
            Case 24
                s = "Input reduced volume NOT permissible"
            Case 25
                s = "Input characteristic volume NOT permissible"
            Case 26
                s = "Input API gravity NOT permissible"
            Case 27
                s = "Input specific gravity NOT permissible"
            Case 28
                s = "Input specific gravity AND API gravity NOT permissible"
            Case 29
                s = "Input Watson factor and/or specific gravity NOT permissible"
            Case 30
                s = "Input temperature missing or wrong"
            Case 31
                s = "Input pressure missing or wrong"
            Case 32
                s = "Input concentration missing or wrong"
            Case 33
                s = "Input component fraction missing or wrong"
            Case 34
                s = "Input molecular weight missing or wrong"
            Case 35
                s = "Input density missing or wrong"
            Case 36
                s = "Input values for 50 percent volume missing"
            Case 37
                s = "Numerical problem - division by zero"
            Case 38
                s = "Numerical problem - wrong argument"
            Case 39
                s = "Numerical problem - maximum number od iterations exceeded"
            Case 40
                s = "Numerical problem - value LESS THAN minimum permissible"
            Case 41
                s = "Numerical problem - value GREATER THAN maximum permissible"
            Case 42
                s = "Numerical problem - reduced temperature GREATER THAN maximum permissible value"
            Case 43
                s = "Numerical problem - reduced pressure LESS THAN minimum permissible"
            Case 44
                s = "Numerical problem - reduced pressure GREATER THAN maximum permissible value"
            Case 45
                s = "Numerical problem - specific volume LESS THAN minimum permissible"
            Case 46
                s = "Numerical problem - volumetric percent GREATER THAN maximum permissible value"
            Case 47
                s = "Number of values LESS THAN minimum permissible"
            Case 48
                s = "Sum of component fractions NOT permissible"
            Case 50
                ' There is no case for 49, so that code, like any code above 61, describes as an
                ' empty string.
                s = "Input compound name missing"
            Case 51
                s = "Input reduced volume LESS THAN minimum permissible"
            Case 52
                s = "Input reduced pressure LESS THAN minimum permissible"
            Case 53
                s = "Numerical problem - reduced temperature LESS THAN minimum permissible value"
            Case 54
                s = "Input compound name unknown"
            Case 55
                s = "Numerical problem - reduced pressure LESS THAN minimum permissible value"
            Case 56
                s = "Input viscosity GREATER THAN maximum permissible"
            Case 57
                s = "Numerical problem - compressibility factor NOT permissible"
            Case 58
                s = "Numerical problem - volume constant NOT permissible"
            Case 59
                s = "Numerical problem - composition averaged parameter NOT permissible"
            Case 60
                s = "Numerical problem - zero temperature difference"
            Case 61
                s = "Numerical problem - specific volume NOT permissible"
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Unlike the other describers, an unlisted code here is not empty: it gets a generic message
    ''' that includes the number.
    ''' </summary>
    Public Function ErrDescNum(ByVal ErrNum As Integer) As String
        ' Str adds a leading space for non-negative numbers, so code 14 yields "Calculation error"
        ' followed by two spaces and 14.
        Dim s As String = "Calculation error " + Str(ErrNum)
        Select Case ErrNum
            Case 0
                ' Code 0 means no error, so it overrides the generic default with an empty string.
                s = ""
            Case 1
                s = "Heat function - division by zero"
            Case 2
                s = "Compound name missing"
            Case 3
                s = "Molecular weights - missing or incomplete"
            Case 4
                s = "Density - calculations failed"
            Case 5
                s = "Density - maximum number of iterations exceeded"
            Case 6
                s = "Composition - missing or wrong"
            Case 7
                s = "Critical constants - unknown or incomplete"
            Case 8
                s = "BWR constants - unknown or incomplete"
            Case 9
                s = "API constants - unknown or incomplete"
            Case 10
                s = "Formation heats - unknown or incomplete"
            Case 11
                s = "Thermal properties - unknown or incomplete"
            Case 12
                s = "Enthalpy - calculations failed"
            Case 13
                s = "Heat function - unknown type"
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Describes negative codes -1 to -13; zero and positive codes return an empty string.
    ''' </summary>
    Public Function ErrDescUE(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        Select Case ErrNum
            Case -1
                s = "Improper format of a number"
                If Not TSK.DLLMode Then s = Msg(1271, -1)
            Case -2
                s = "Invalid character"
                If Not TSK.DLLMode Then s = Msg(1272, -1)
            Case -3
                s = "Equation too complex"
                If Not TSK.DLLMode Then s = Msg(1273, -1)
            Case -4
                s = "Erroneous expression"
                If Not TSK.DLLMode Then s = Msg(1274, -1)
            Case -5
                s = "Improper argument of function"
                If Not TSK.DLLMode Then s = Msg(1275, -1)
            Case -6
                s = "Too big or too small number"
                If Not TSK.DLLMode Then s = Msg(1276, -1)
            Case -7
                s = "Missing value (not found in a database)"
                If Not TSK.DLLMode Then s = Msg(1277, -1)
            Case -8
                s = "Improperly paired parentheses"
                If Not TSK.DLLMode Then s = Msg(1278, -1)
            Case -9
                s = "Unknown identifier"
                If Not TSK.DLLMode Then s = Msg(1279, -1)
            Case -10
                s = "Missing argument of a function"
                If Not TSK.DLLMode Then s = Msg(1280, -1)
            Case -11
                s = "Division by zero"
                If Not TSK.DLLMode Then s = Msg(1281, -1)
            Case -12
                s = "Missing formula"
                If Not TSK.DLLMode Then s = Msg(1282, -1)
            Case -13
                s = "Property calculations failed"
                ' This code uses Msg entry 1471, outside the 1271 to 1282 run that the other cases
                ' follow.
                If Not TSK.DLLMode Then s = Msg(1471, -1)
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Outside DLL mode, messages are built from a subject Msg entry followed by ": " and a shared
    ''' suffix, with 2114 for missing parameters and 2115 for calculation errors.
    ''' </summary>
    Public Function ErrDescHS(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        Select Case ErrNum
            Case 1
                s = "Density: missing parameters"
                If Not TSK.DLLMode Then s = Msg(2117, -1) + ": " + Msg(2114, -1)
            Case 2
                s = "Viscosity - missing parameters"
                If Not TSK.DLLMode Then s = Msg(2118, -1) + ": " + Msg(2114, -1)
            Case 3
                s = "Density/Viscosity - missing parameters"
                ' Case 3 joins the density and viscosity subjects with "/" before the shared
                ' missing-parameters suffix.
                If Not TSK.DLLMode Then s = Msg(2117, -1) + "/" + Msg(2118, -1) + ": " + Msg(2114, -1)
            Case 4
                s = "Density: Calculation error"
                If Not TSK.DLLMode Then s = Msg(2117, -1) + ": " + Msg(2115, -1)
            Case 5
            Case 6
            Case 7
                s = "Different phase states"
                If Not TSK.DLLMode Then s = Msg(2116, -1)
            Case 8
                s = "Different calculation approach"
                If Not TSK.DLLMode Then s = Msg(1527, -1)
            Case 9
            Case 10
            Case 11
            Case 12
                s = "Pressure drop: Calculation error"
                If Not TSK.DLLMode Then s = Msg(2119, -1) + ": " + Msg(2115, -1)
            Case 13
                s = "Flowrate conversion: Calculation error"
                If Not TSK.DLLMode Then s = Msg(2120, -1) + ": " + Msg(2115, -1)
            Case 14
                s = "Concentrations conversion: Calculation error"
                If Not TSK.DLLMode Then s = Msg(2121, -1) + ": " + Msg(2115, -1)
            Case 15
                s = "Strapping table: Calculation error"
                If Not TSK.DLLMode Then s = Msg(1742, -1) + ": " + Msg(2115, -1)
            Case 16
                s = "Model of physical properties: Calculation error"
                If Not TSK.DLLMode Then s = Msg(1860, -1) + ": " + Msg(2115, -1)
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Describes two separate groups: codes 1 to 13 for task loading and setup, and codes 333 to
    ''' 340 for calculation stages; 0 and any other code return an empty string.
    ''' </summary>
    Public Function ErrDescDLL(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        Select Case ErrNum
            Case 0
                s = ""
            Case 1
                s = "Unknown file"
                ' The Msg entries do not follow the code order, so each code's entry has to be
                ' looked up in its own case.
                If Not TSK.DLLMode Then s = Msg(855, -1)
            Case 2
                s = "Inacceptable path"
                If Not TSK.DLLMode Then s = Msg(856, -1)
            Case 3
                s = "Loading task failed"
                If Not TSK.DLLMode Then s = Msg(858, -1)
            Case 4
                s = "Inacceptable date(s)"
                If Not TSK.DLLMode Then s = Msg(857, -1)
            Case 5
                s = "No import tag in the task"
                If Not TSK.DLLMode Then s = Msg(854, -1)
            Case 6
                s = "Unmatched tags"
                If Not TSK.DLLMode Then s = Msg(1024, -1)
            Case 7
                s = "Default settings not restored"
                If Not TSK.DLLMode Then s = Msg(1161, -1)
            Case 8
                s = "No variable in the task"
                If Not TSK.DLLMode Then s = Msg(1154, -1)
            Case 9
                s = "Professional version needed for an automatic and/or library mode"
                If Not TSK.DLLMode Then s = Msg(1720, -1)
            Case 10
                s = "No export target in the task"
                If Not TSK.DLLMode Then s = Msg(1145, -1)
            Case 11
                s = "Reference to unknown export target"
                If Not TSK.DLLMode Then s = Msg(1146, -1)
            Case 12
                s = "Loading task variant failed"
                If Not TSK.DLLMode Then s = Msg(958, -1)
            Case 13
                s = "No export tag in the task"
                If Not TSK.DLLMode Then s = Msg(839, -1)
            Case 333
                ' Codes 333 to 338 name the stage in which a calculation stopped, 339 a time limit
                ' and 340 non-convergence.
                s = "Error when creating balance equtions"
                If Not TSK.DLLMode Then s = Msg(1729, -1)
            Case 334
                s = "Error when analyzing solvability"
                If Not TSK.DLLMode Then s = Msg(1730, -1)
            Case 335
                s = "Error when reconciliating values"
                If Not TSK.DLLMode Then s = Msg(1731, -1)
            Case 336
                s = "Error when calculating variables"
                If Not TSK.DLLMode Then s = Msg(1732, -1)
            Case 337
                s = "Error when adjoining calculated values"
                If Not TSK.DLLMode Then s = Msg(1733, -1)
            Case 338
                s = "Error when calculating right-hand sides"
                If Not TSK.DLLMode Then s = Msg(1734, -1)
            Case 339
                s = "Time limit for calculations exceeded"
                If Not TSK.DLLMode Then s = Msg(1735, -1)
            Case 340
                s = "Task not converged"
                If Not TSK.DLLMode Then s = Msg(1134, -1)
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Outside DLL mode every code is handed to GetStatDesc; only DLL mode uses the fixed English
    ''' texts below.
    ''' </summary>
    Public Function ErrDescQuality(ByVal ErrNum As Integer) As String
        Dim s As String = ""
        If Not TSK.DLLMode Then
            s = GetStatDesc(ErrNum)
        Else
            Select Case ErrNum
                Case 0
                    s = ""
                Case 1
                    s = "Task not converged"
                Case 2
                    s = "Gross error present"
                Case 3
                    ' Code 3 is described as codes 1 and 2 together, which matches 1 + 2.
                    s = "Task not converged & Gross error present"
            End Select
        End If
        Return s
    End Function

End Module
End Namespace
