' Reads an Oracle tnsnames.ora file and turns each ALIAS = (DESCRIPTION ...) block into a
' clsTnsEntry holding host, port, SID and service name. The file is found through the TNS_ADMIN or
' ORACLE_HOME environment variables. GetAllEntries drops comment lines, joins the rest into one
' string, cuts it into blocks with a lazy regular expression and pulls each field out with its own
' pattern. GetEntry and AllEntries both call it, so every lookup rereads and reparses the file. A
' missing path or file gives an empty list.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Torlafen.Net
Public Class ClsOraTnsHelper
    ''' <summary>
    ''' Holds one parsed alias. A field missing from the block holds an empty string, and Port holds
    ''' 1521 when no number could be read.
    ''' </summary>
    Public Class clsTnsEntry
        Public Property TnsAlias As String
        Public Property Host As String
        Public Property Port As Integer
        Public Property Sid As String
        Public Property ServiceName As String

        Public Overrides Function ToString() As String
            Return $"Alias: {TnsAlias}, Host: {Host}, Port: {Port}, SID: {Sid}, Service: {ServiceName}"
        End Function
    End Class
    ''' <summary>
    ''' Console demo that prints every entry, then looks up the fixed alias MYDB and prints a found
    ''' or not-found message in Czech.
    ''' </summary>
    Public Sub AllEntries()
        For Each e In GetAllEntries()
            Console.WriteLine(e.ToString())
        Next
        Dim result = GetEntry("MYDB")
        If result IsNot Nothing Then
            Console.WriteLine("Nalezeno:")
            Console.WriteLine(result.ToString())
        Else
            Console.WriteLine("Alias MYDB nebyl nalezen.")
        End If
    End Sub
    ''' <summary>
    ''' TNS_ADMIN wins, and ORACLE_HOME is read only when TNS_ADMIN is unset or empty. Nothing comes
    ''' back when neither is set. Whether the file exists is not checked here.
    ''' </summary>
    Private Shared Function FindTnsnamesPath() As String
        ' Zkusíme TNS_ADMIN
        Dim tnsAdmin = Environment.GetEnvironmentVariable("TNS_ADMIN")
        If String.IsNullOrEmpty(tnsAdmin) Then
            ' Zkusíme ORACLE_HOME/network/admin
            Dim oracleHome = Environment.GetEnvironmentVariable("ORACLE_HOME")
            If Not String.IsNullOrEmpty(oracleHome) Then
                tnsAdmin = Path.Combine(oracleHome, "network\admin")
            End If
        End If

        If String.IsNullOrEmpty(tnsAdmin) Then Return Nothing

        Return Path.Combine(tnsAdmin, "tnsnames.ora")
    End Function

    Public Shared Function GetAllEntries() As List(Of clsTnsEntry)
        Dim results As New List(Of clsTnsEntry)

        Dim tnsPath = FindTnsnamesPath()
        If String.IsNullOrEmpty(tnsPath) OrElse Not File.Exists(tnsPath) Then Return results

        Dim allLines = File.ReadAllLines(tnsPath)
        Dim keptLines As New List(Of String)

        For Each line In allLines
            Dim trimmed = line.Trim()
            ' A line is dropped whole only when its first non-blank character is # or !. A # that
            ' comes after other text stays and becomes part of the block text.
            If trimmed.StartsWith("#") OrElse trimmed.StartsWith("!") Then
                Continue For
            End If
            keptLines.Add(line)
        Next

        ' Spojit vyčištěný obsah zpět do textu
        Dim cleanedContent = String.Join(Environment.NewLine, keptLines)

        ' Najdeme bloky typu ALIAS = (DESCRIPTION...)
        ' Tyto bloky mají balanced závorky, ale nebudeme je počítat - to bychom museli rozebírat detailně. Místo toho najdeme blok po bloku.
        Dim blockPattern = "([\w.\-]+)\s*=\s*\((DESCRIPTION[\s\S]*?)\)\s*(?=[\w.\-]+\s*=|\z)"

        ' Group 1 is the alias (word characters, dots, hyphens). Group 2 starts at DESCRIPTION and
        ' grows lazily until it reaches a ')' followed by whitespace and then either the next
        ' 'name =' or the end of the text. For example, 'MYDB =
        ' (DESCRIPTION=(ADDRESS=(HOST=h1)(PORT=1522))(CONNECT_DATA=(SID=X)))' followed by 'OTHER
        ' =' gives group 2 = 'DESCRIPTION=(ADDRESS=(HOST=h1)(PORT=1522))(CONNECT_DATA=(SID=X))',
        ' stopping before the outermost ')'.
        For Each bm As Match In Regex.Matches(cleanedContent, blockPattern, RegexOptions.IgnoreCase)
            Dim [alias] As String = bm.Groups(1).Value
            Dim desc As String = bm.Groups(2).Value

            ' Nyní v "desc" máme celý obsah DESCRIPTION=(...) až do odpovídající koncové závorky? 
            ' Otázka: Je to zcela bezpečné? V tomto formátu to obvykle funguje, 
            ' protože končí to dalším aliasem nebo koncem souboru. Pokud by uprostřed byly komentáře,
            ' byly by vyfiltrovány výše.

            Dim host As String = Regex.Match(desc, "HOST\s*=\s*([^\)\s]+)", RegexOptions.IgnoreCase).Groups(1).Value
            ' Each field takes the first match in the block, up to the next ')' or whitespace.
            ' With several ADDRESS entries only the first HOST and PORT are kept. A key that is
            ' absent yields an empty string, because Groups(1) of a failed match is empty.
            Dim portText As String = Regex.Match(desc, "PORT\s*=\s*([^\)\s]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim sid As String = Regex.Match(desc, "SID\s*=\s*([^\)\s]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim serviceName As String = Regex.Match(desc, "SERVICE_NAME\s*=\s*([^\)\s]+)", RegexOptions.IgnoreCase).Groups(1).Value

            ' SID and service name fill in for each other when only one is present, so a block
            ' with only SERVICE_NAME=orcl also gets Sid 'orcl'. When both are absent, both stay
            ' empty.
            If String.IsNullOrEmpty(sid) AndAlso Not String.IsNullOrEmpty(serviceName) Then
                sid = serviceName
            End If
            If String.IsNullOrEmpty(serviceName) AndAlso Not String.IsNullOrEmpty(sid) Then
                serviceName = sid
            End If

            ' The port falls back to 1521 when PORT is missing or is not an integer.
            Dim portInt As Integer = 1521
            Dim parsedPort As Integer
            If Integer.TryParse(portText, parsedPort) Then
                portInt = parsedPort
            End If

            results.Add(New clsTnsEntry With {
                .TnsAlias = [alias],
                .Host = host,
                .Port = portInt,
                .Sid = sid,
                .ServiceName = serviceName
            })
        Next

        Return results
    End Function

    ''' <summary>
    ''' The alias comparison ignores case. The result is Nothing when the alias is absent or no file
    ''' is found, and each call rereads the file through GetAllEntries.
    ''' </summary>
    Public Shared Function GetEntry(aliasName As String) As clsTnsEntry
        Return GetAllEntries().FirstOrDefault(Function(e) e.TnsAlias.Equals(aliasName, StringComparison.OrdinalIgnoreCase))
    End Function
End Class
End Namespace
