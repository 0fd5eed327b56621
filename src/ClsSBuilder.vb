Option Explicit On
Namespace Torlafen.Net
''' <summary>
''' Collects text lines in sb for a later SaveOnDisk. sb must be assigned before any Print or Write
''' call, because nothing in this class creates it.
''' </summary>
Public Class ClsSBuilder
    Public Property sb As System.Text.StringBuilder
    ''' <summary>
    ''' Joins the values with commas and does not quote strings. A call with no values adds no line
    ''' at all.
    ''' </summary>
    Public Sub PrintLine(FileNum As Integer, ParamArray Value() As Object)
        If Value.Length = 0 Then Exit Sub
        Dim StrValue1 As String = ""
        For i = 0 To Value.GetUpperBound(0)
            Dim StrValue As String = ""
            ' A DBNull value becomes an empty field. The type switch below still runs on it and
            ' takes Case Else.
            If Value(i) Is Nothing Then Value(i) = ""
            If Not IsDBNull(Value(i)) Then StrValue = Value(i).ToString
            Select Case Value(i).GetType.FullName
                Case "System.String"
                    StrValue = StrValue
                Case "System.Decimal", "System.Double"
                    'if global decimal separator is different from "." then sorting for pitches don't work
                    'string comparison instead of value comparison is evaluated, but that is very bad
                    'so global separator is replaced by "." in files
                    StrValue = StrValue.Replace(GetDelim(), ".")
                Case Else
                    StrValue = StrValue
            End Select
            StrValue1 = StrValue1 & "," & StrValue
        Next i
        ' Drops the leading separator. For example, (3, "ab") builds ",3,ab" and becomes "3,ab". A
        ' single empty value leaves just ",", which the next line handles.
        If StrValue1.Length > 1 Then StrValue1 = StrValue1.Substring(1)
        ' A single empty value gives a blank line rather than a lone comma.
        If Value.Length = 1 AndAlso StrValue1 = "," Then StrValue1 = ""
        sb.AppendLine(StrValue1)
    End Sub
    ''' <summary>
    ''' Writes Txt, then a line made of the first character of UnderCode. For example, "  Title "
    ''' with "=" gives "  ======", because the underline runs to the end of Txt, trailing blanks
    ''' included. Blank text gets no underline.
    ''' </summary>
    Public Sub PrintUnderlined(FileNum As Integer, Txt As String, UnderCode As String)
        PrintLine(FileNum, Txt)
        Dim NewTxt As String = Trim(Txt)
        If NewTxt = "" Then Exit Sub
        Dim Rif As String
        ' InStr is 1-based, so subtracting 1 gives the count of leading spaces.
        Dim SpacesN As Integer = InStr(Txt, NewTxt) - 1
        Dim PitchStr As String = Left(Trim(UnderCode), 1)
        Rif = Space(SpacesN) & New String(CChar(PitchStr), Len(Txt) - SpacesN)
        PrintLine(FileNum, Rif)
    End Sub

    ''' <summary>
    ''' Same as PrintLine, except that strings are wrapped in double quotes.
    ''' </summary>
    Public Sub WriteLine(FileNum As Integer, ParamArray Value() As Object)
        If Value.Length = 0 Then Exit Sub
        Dim StrValue1 As String = ""
        For i = 0 To Value.GetUpperBound(0)
            Dim StrValue As String = ""
            ' A string field never set (Nothing) is written as an empty string.
            If Value(i) Is Nothing Then Value(i) = ""
            If Not IsDBNull(Value(i)) Then StrValue = Value(i).ToString
            Select Case Value(i).GetType.FullName
                Case "System.String"
                    StrValue = """" & StrValue & """"
                Case "System.Decimal", "System.Double"
                    'if global decimal separator is different from "." then sorting for pitches don't work
                    'string comparison instead of value comparison is evaluated, but that is very bad
                    'so global separator is replaced by "." in files
                    StrValue = StrValue.Replace(GetDelim(), ".")
                Case Else
                    StrValue = StrValue
            End Select
            StrValue1 = StrValue1 & "," & StrValue
        Next i
        If StrValue1.Length > 1 Then StrValue1 = StrValue1.Substring(1)
        sb.AppendLine(StrValue1)
    End Sub
    ''' <summary>
    ''' The elements are Integer, so only Case Else applies and the result is plain integers
    ''' separated by commas.
    ''' </summary>
    Public Sub WriteLineArr(FileNum As Integer, Value() As Integer)
        If Value.Length = 0 Then Exit Sub
        Dim StrValue1 As String = ""
        For i = 0 To Value.GetUpperBound(0)
            Dim StrValue As String = ""
            If Not IsDBNull(Value(i)) Then StrValue = Value(i).ToString
            Select Case Value(i).GetType.FullName
                Case "System.String"
                    StrValue = """" & StrValue & """"
                Case "System.Decimal", "System.Double"
                    'if global decimal separator is different from "." then sorting for pitches don't work
                    'string comparison instead of value comparison is evaluated, but that is very bad
                    'so global separator is replaced by "." in files
                    StrValue = StrValue.Replace(GetDelim(), ".")
                Case Else
                    StrValue = StrValue
            End Select
            StrValue1 = StrValue1 & "," & StrValue
        Next i
        If StrValue1.Length > 1 Then StrValue1 = StrValue1.Substring(1)
        sb.AppendLine(StrValue1)
    End Sub
    ''' <summary>
    ''' Appends one value with no separator and no line break. The caller adds them.
    ''' </summary>
    Public Sub Write(FileNum As Integer, Value As Object)
        Dim StrValue As String = ""
        If Not IsDBNull(Value) Then StrValue = Value.ToString
        Select Case Value.GetType.FullName
            Case "System.String"
                StrValue = """" & StrValue & """"
            Case "System.Decimal", "System.Double"
                'if global decimal separator is different from "." then sorting for pitches don't work
                'string comparison instead of value comparison is evaluated, but that is very bad
                'so global separator is replaced by "." in files
                StrValue = StrValue.Replace(GetDelim(), ".")
            Case Else
                StrValue = StrValue
        End Select
        sb.Append(StrValue)
    End Sub
    ''' <summary>
    ''' Appends to FileName if it exists and creates it otherwise. On first use the settings are
    ''' built from CFG.
    ''' </summary>
    Public Sub SaveOnDisk(FileName As String, TextLines As String())
        If ConfigHelper.AppCfg Is Nothing Then
            ConfigHelper.AppCfg = New ClsAppSettings With {
                .DefaultEncoding = CFG.Encoding,
                .ChunkSize = CFG.Chunk
            }
        End If
        Dim appEncoding As System.Text.Encoding = ConfigHelper.AppCfg.GetEncoding()
        ' A zero or negative ChunkSize falls back to 100 lines per flush.
        Dim chunkSize As Integer = If(ConfigHelper.AppCfg.ChunkSize > 0, ConfigHelper.AppCfg.ChunkSize, 100)
        Dim fileExists As Boolean = System.IO.File.Exists(FileName)
        Using writer As New System.IO.StreamWriter(FileName, fileExists, appEncoding)
            Dim maxIndex As Integer = TextLines.Length - 1
            ' A trailing empty entry is dropped only when there are at least four entries.
            If maxIndex > 2 AndAlso TextLines(maxIndex) = "" Then
                maxIndex -= 1
            End If
            For start As Integer = 0 To maxIndex Step chunkSize
                ' The end is exclusive. For example, 250 lines with a chunk size of 100 are
                ' written as 0-99, 100-199 and 200-249.
                Dim [end] As Integer = Math.Min(start + chunkSize, maxIndex + 1)
                For i As Integer = start To [end] - 1
                    writer.WriteLine(TextLines(i))
                Next
                writer.Flush()
            Next
        End Using

    End Sub


    ''' <summary>
    ''' Writes text, or the contents of sb when text is Nothing. AppendLine ends sb with a newline,
    ''' so the split yields a final empty entry.
    ''' </summary>
    Public Sub SaveOnDisk(FileName As String,
                                Optional text As String = Nothing)
        ' 0. Determinar desde dónde viene el texto
        Dim content As String = If(text, sb.ToString())

        ' 1. Leer encoding y chunk
        If ConfigHelper.AppCfg Is Nothing Then
            ConfigHelper.AppCfg = New ClsAppSettings With {
                .DefaultEncoding = CFG.Encoding,
                .ChunkSize = CFG.Chunk
            }
        End If
        Dim appEncoding As System.Text.Encoding = ConfigHelper.AppCfg.GetEncoding()
        Dim chunkSize As Integer = If(ConfigHelper.AppCfg.ChunkSize > 0, ConfigHelper.AppCfg.ChunkSize, 100)

        ' 2. Escribir en fragmentos
        Dim fileExists As Boolean = System.IO.File.Exists(FileName)
        Using writer As New System.IO.StreamWriter(FileName, fileExists, appEncoding)
            ' Splits only on Environment.NewLine, so a lone line feed stays inside its line.
            Dim lines As String() = content.Split(
            New String() {Environment.NewLine},
            System.StringSplitOptions.None)

            ' The final empty entry left by a closing newline is dropped, so no blank line is
            ' added.
            Dim maxIndex As Integer = lines.Length - 1
            ' elimina línea final vacía (si la hubiera)
            If lines(maxIndex) = "" Then maxIndex -= 1
            For start As Integer = 0 To maxIndex Step chunkSize
                Dim [end] As Integer = Math.Min(start + chunkSize, maxIndex + 1)
                For i As Integer = start To [end] - 1
                    writer.WriteLine(lines(i))
                Next
                writer.Flush()
            Next
        End Using
    End Sub

End Class
End Namespace
