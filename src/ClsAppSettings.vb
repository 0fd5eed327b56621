' Maps the configured encoding name to a System.Text.Encoding and appends timestamped lines to a
' log file. GetEncoding matches the name without regard to case. For an unknown or Nothing name it
' reports the problem through LogMessage and falls back to UTF-8 without a byte order mark.
Imports System.Text

Namespace Torlafen.Net
Public Class ClsAppSettings
    Public Property DefaultEncoding As String
    Public Property ChunkSize As Integer

    Public Function GetEncoding() As Encoding
        ' The ?. turns a Nothing name into Nothing, which matches no Case and drops to Case Else.
        ' Upper-casing lets 'utf8-bom' match too.
        Select Case DefaultEncoding?.ToUpperInvariant()
            Case "UTF8-BOM"
                Return New UTF8Encoding(True)

            Case "UTF8", "UTF8-NOBOM"
                Return New UTF8Encoding(False)

            Case "1250", "CP1250", "WIN1250"
                Return Encoding.GetEncoding(1250)

            Case "1251", "WIN1251"
                Return Encoding.GetEncoding(1251)

            Case "1252", "WIN1252"
                Return Encoding.GetEncoding(1252)

            Case "1253", "WIN1253"
                Return Encoding.GetEncoding(1253)

            Case "1254", "WIN1254"
                Return Encoding.GetEncoding(1254)
            Case Else
                LogMessage($"[Config] Unknown encoding '{DefaultEncoding}', UTF-8 without BOM used instead.")
                Return New UTF8Encoding(False)
        End Select
    End Function
    Public Sub LogMessage(message As String)
        ' Nothing is written when the path is empty or when FilePresent does not report it, so
        ' this method never creates the log file. Each line starts with a local 24-hour timestamp.
        If RF.LOG = "" Then
            Return
        End If
        If FilePresent(RF.LOG) Then
            Dim logLine As String = $"{Date.Now:yyyy-MM-dd HH:mm:ss} {message}"
            System.IO.File.AppendAllText(RF.LOG, logLine & Environment.NewLine, Encoding.UTF8)
        End If
    End Sub
End Class
End Namespace
