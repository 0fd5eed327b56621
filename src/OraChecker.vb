' Finds Oracle client installations by reading HKLM registry keys under SOFTWARE\ORACLE and
' SOFTWARE\WOW6432Node\ORACLE. IsOracleClientInstalled checks only the ORACLE_HOME value stored
' directly on those two keys and stops at the first hit. GetOracleClients instead scans the
' subkeys of both keys through ReadOracleRegistry and checks that each home's bin\oci.dll exists
' on disk. IsOracleAvailable reduces that list to a single yes or no, and the two Test subs print
' the results to the console. No state is shared, so every call reads the registry again.
Imports System.IO
Namespace Torlafen.Net

Module OraChecker
    Sub TestClientInstalled()
        Dim oracleHome As String = ""
        ' The call writes to oracleHome through ByRef, and the value stays Nothing when no home is
        ' found.
        Dim found As Boolean = IsOracleClientInstalled(oracleHome)

        If found Then
            Console.WriteLine("Oracle klient nalezen.")
            Console.WriteLine("ORACLE_HOME = " & oracleHome)
        Else
            Console.WriteLine("Oracle klient nebyl nalezen.")
        End If
    End Sub


    ''' <summary>
    ''' Vrací True, pokud je v systému registrován Oracle klient.
    ''' </summary>
    ''' <param name="oracleHome">Vrací cestu k ORACLE_HOME, pokud je nalezena.</param>
    ''' <returns>True pokud je Oracle dostupný, jinak False</returns>
    Function IsOracleClientInstalled(ByRef oracleHome As String) As Boolean
        ' This is cleared first so that a False result never leaves an earlier value in the
        ' caller's variable.
        oracleHome = Nothing

        ' 64bit registry
        Using regKey64 = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ORACLE")
        ' OpenSubKey returns Nothing for an absent key, so a missing key falls through to the
        ' WOW6432Node path.
        If regKey64 IsNot Nothing Then
            Dim val64 = regKey64.GetValue("ORACLE_HOME")
            If val64 IsNot Nothing Then
                oracleHome = val64.ToString()
                ' Returning inside Using still disposes the key, and the second path is read only
                ' when this one yields no value.
                Return True
            End If
        End If
        End Using

        ' 32bit registry (WOW6432Node)
        Using regKey32 = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\ORACLE")
        If regKey32 IsNot Nothing Then
            Dim val32 = regKey32.GetValue("ORACLE_HOME")
            If val32 IsNot Nothing Then
                oracleHome = val32.ToString()
                Return True
            End If
        End If
        End Using

        Return False
    End Function

    Sub TestOracleAvailabl()
        If IsOracleAvailable() Then
            Console.WriteLine("✅ Oracle klient je dostupný (oci.dll nalezen).")
        Else
            Console.WriteLine("❌ Oracle klient nebyl nalezen nebo je nefunkční.")
        End If


        ' This reads the registry again, separately from the read inside IsOracleAvailable above.
        Dim clients = GetOracleClients()
        For Each c In clients
            Console.WriteLine(" - " & c.ToString)
        Next
    End Sub


    ''' <summary>
    ''' Vrací True, pokud je nalezen platný Oracle klient s funkční OCI.DLL
    ''' </summary>
    Public Function IsOracleAvailable() As Boolean
        Dim clients = GetOracleClients()
        ' An empty list gives False, so a machine with no homes that have a nonempty ORACLE_HOME
        ' counts as unavailable.
        Return clients.Any(Function(c) c.OciDllExists)
    End Function

    ''' <summary>
    ''' Vrací všechny nalezené Oracle klienty – 32 i 64 bit
    ''' </summary>
    Public Function GetOracleClients() As List(Of OracleInstallation)
        Dim list As New List(Of OracleInstallation)

        ' The call order fixes the list order, with SOFTWARE\ORACLE entries first, and a home
        ' registered under both paths appears twice.
        list.AddRange(ReadOracleRegistry("SOFTWARE\ORACLE")) ' 64-bit
        list.AddRange(ReadOracleRegistry("SOFTWARE\WOW6432Node\ORACLE")) ' 32-bit

        Return list
    End Function

    ' ----------------------------
    ' Interní funkce: čte registry strom a hledá HOMES
    ' ----------------------------
    Private Function ReadOracleRegistry(registryPath As String) As List(Of OracleInstallation)
        Dim list As New List(Of OracleInstallation)
        Using baseKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(registryPath)

        If baseKey Is Nothing Then Return list

        ' Only direct subkeys are examined here, so values stored on the base key itself are
        ' ignored.
        For Each subKeyName In baseKey.GetSubKeyNames()
            Using subKey = baseKey.OpenSubKey(subKeyName)
            If subKey IsNot Nothing Then
                ' TryCast yields Nothing for a value that is not a string, so the empty check
                ' below skips such a subkey.
                Dim homePath = TryCast(subKey.GetValue("ORACLE_HOME"), String)
                Dim homeName = TryCast(subKey.GetValue("ORACLE_HOME_NAME"), String)
                Dim nlsLang = TryCast(subKey.GetValue("NLS_LANG"), String)

                If Not String.IsNullOrEmpty(homePath) Then
                    ' For example, C:\app\client becomes C:\app\client\bin\oci.dll.
                    Dim ociPath = Path.Combine(homePath, "bin", "oci.dll")
                    Dim exists = File.Exists(ociPath)

                    list.Add(New OracleInstallation With {
                    .HomeName = If(homeName, subKeyName),
                    .HomePath = homePath,
                    .NlsLang = If(nlsLang, "(nenastaveno)"),
                    .OciDllExists = exists
                })
                End If
            End If
            End Using
        Next
        End Using

        Return list
    End Function
End Module

Public Class OracleInstallation
    Public Property HomeName As String
    Public Property HomePath As String
    Public Property NlsLang As String
    Public Property OciDllExists As Boolean

    Public Overrides Function ToString() As String
        Dim status = If(OciDllExists, "✅ OCI.DLL nalezena", "❌ OCI.DLL chybí")
        Return $"{HomeName} ({HomePath}), NLS_LANG={NlsLang}, {status}"
    End Function
End Class
End Namespace
