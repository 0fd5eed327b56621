Imports System
Imports System.IO
Imports System.Text.RegularExpressions
Namespace Torlafen.Net
''' <summary>
''' Finds tnsnames.ora from environment variables and pulls alias entries out of it with regular
''' expressions, without parsing the nested parentheses.
''' </summary>
Module MAA_Tnsnames
#Region "clsTnsEntry"
    ''' <summary>
    ''' Keys missing from a block come back as empty strings, not Nothing. Port is 1521 whenever the
    ''' PORT text is missing or not a whole number.
    ''' </summary>
    Public Class clsTnsEntry
        Public Property TnsAlias As String
        Public Property Host As String
        Public Property Port As Integer
        Public Property Sid As String
        Public Property ServiceName As String
    End Class
#End Region

    Sub TnsEntry()
        ' Příklad načtení konkrétního aliasu (např. "MYDB")
        Dim Entry = GetTnsEntry("MYDB")
        If Entry IsNot Nothing Then
            Console.WriteLine($"Alias: {Entry.TnsAlias}")
            Console.WriteLine($"Host: {Entry.Host}")
            Console.WriteLine($"Port: {Entry.Port}")
            Console.WriteLine($"SID: {Entry.Sid}")
            Console.WriteLine($"ServiceName: {Entry.ServiceName}")
        Else
            Console.WriteLine("Alias MYDB nebyl v tnsnames.ora nalezen.")
        End If
    End Sub

    Sub AllTnsEntries()
        Dim Entries As List(Of clsTnsEntry) = GetAllTnsEntries()
        If Entries.Count = 0 Then
            Console.WriteLine("V souboru tnsnames.ora nebyly nalezeny žádné aliasy.")
        End If
        For Each entry In Entries
            Console.WriteLine($"Alias: {entry.TnsAlias}, Host: {entry.Host}, Port: {entry.Port}, SID: {entry.Sid}, Service: {entry.ServiceName}")
        Next
    End Sub

    ''' <summary>
    ''' Pokusí se najít soubor tnsnames.ora.
    ''' Nejprve prověří proměnnou prostředí TNS_ADMIN,
    ''' a pokud není nastavena, zkusí složku podle proměnné prostředí ORACLE_HOME.
    ''' </summary>
    ''' <returns>Cesta k tnsnames.ora nebo Nothing, pokud nebyl nalezen.</returns>
    Private Function FindTnsnamesPath() As String
        ' Nejprve zkontrolujeme proměnnou TNS_ADMIN
        Dim TnsAdmin As String = Environment.GetEnvironmentVariable("TNS_ADMIN")
        ' TNS_ADMIN wins. ORACLE_HOME is read only when TNS_ADMIN is unset or empty, and the file
        ' is then looked for under its network\admin folder.
        If String.IsNullOrEmpty(TnsAdmin) Then
            ' Pokud není nastavena, zkusíme ORACLE_HOME
            Dim OracleHome As String = Environment.GetEnvironmentVariable("ORACLE_HOME")
            If Not String.IsNullOrEmpty(OracleHome) Then
                TnsAdmin = Path.Combine(OracleHome, "network\admin")
            End If
        End If

        If String.IsNullOrEmpty(TnsAdmin) Then
            Return Nothing
        End If

        ' Only the path is built here. Callers check that the file exists.
        Return Path.Combine(TnsAdmin, "tnsnames.ora")
    End Function

    ''' <summary>
    ''' Načte konkrétní alias z tnsnames.ora a vrátí jeho informace jako clsTnsEntry.
    ''' </summary>
    ''' <param name="aliasName">Název aliasu, který chceme vyhledat.</param>
    ''' <returns>clsTnsEntry s informacemi o hostu, portu, SID a service_name nebo Nothing, pokud alias nebyl nalezen.</returns>
    Public Function GetTnsEntry(ByVal aliasName As String) As clsTnsEntry
        Dim tnsFilePath As String = FindTnsnamesPath()
        ' A missing variable or file gives Nothing instead of an exception.
        If String.IsNullOrEmpty(tnsFilePath) OrElse Not File.Exists(tnsFilePath) Then
            Return Nothing
        End If

        Dim content As String = File.ReadAllText(tnsFilePath)
        ' Regulární výraz hledá blok, který začíná zadaným aliasem následovaným "=" a obsahuje vše až do
        ' uzavírací závorky odpovídající příslušnému bloku.
        Dim pattern As String = $"(?i)\b{Regex.Escape(aliasName)}\b\s*=\s*\(DESCRIPTION(.+?)\)\s*\)(?=\s*(?:[\w.\-]+\s*=\s*\(|#|\z))"
        ' Word boundaries stop a search for "DB" from matching inside "MYDB". The lazy .+? ends at
        ' the first two closing parentheses separated only by whitespace that are followed by the
        ' next alias, a comment or the end of the file, and the text before them is group 1.
        Dim Match As Match = Regex.Match(content, pattern, RegexOptions.Singleline)
        If Match.Success Then
            Dim TnsBlock As String = Match.Groups(1).Value

            ' Extrakce jednotlivých parametrů
            Dim Host As String = Regex.Match(TnsBlock, "HOST\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim portStr As String = Regex.Match(TnsBlock, "PORT\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim sid As String = Regex.Match(TnsBlock, "SID\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim serviceName As String = Regex.Match(TnsBlock, "SERVICE_NAME\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value

            Return New clsTnsEntry() With {
                .TnsAlias = aliasName,
                .Host = Host,
                .Port = If(Integer.TryParse(portStr, Nothing), CInt(portStr), 1521),
                .Sid = sid,
                .ServiceName = serviceName
            }
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Načte všechny aliasy z tnsnames.ora a vrátí je jako seznam clsTnsEntry.
    ''' </summary>
    ''' <returns>List(Of clsTnsEntry) obsahující všechny nalezené aliasy.</returns>
    Public Function GetAllTnsEntries() As List(Of clsTnsEntry)
        ' The result is never Nothing. It is an empty list when no file is found.
        Dim Entries As New List(Of clsTnsEntry)
        Dim tnsFilePath As String = FindTnsnamesPath()
        If String.IsNullOrEmpty(tnsFilePath) OrElse Not File.Exists(tnsFilePath) Then
            Return Entries
        End If

        Dim content As String = File.ReadAllText(tnsFilePath)
        ' Regulární výraz hledá bloky začínající alias => ( DESCRIPTION ... )
        Dim pattern As String = "([\w.\-]+)\s*=\s*\(DESCRIPTION(.+?)\)\s*\)(?=\s*(?:[\w.\-]+\s*=\s*\(|#|\z))"
        Dim matches As MatchCollection = Regex.Matches(content, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        For Each m As Match In matches
            Dim [alias] As String = m.Groups(1).Value
            Dim TnsBlock As String = m.Groups(2).Value
            Dim Host As String = Regex.Match(TnsBlock, "HOST\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim portStr As String = Regex.Match(TnsBlock, "PORT\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim sid As String = Regex.Match(TnsBlock, "SID\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim serviceName As String = Regex.Match(TnsBlock, "SERVICE_NAME\s*=\s*([^)]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Entries.Add(New clsTnsEntry() With {
                .TnsAlias = [alias],
                .Host = Host,
                .Port = If(Integer.TryParse(portStr, Nothing), CInt(portStr), 1521),
                .Sid = sid,
                .ServiceName = serviceName
            })
        Next

        Return Entries
    End Function


End Module
End Namespace
