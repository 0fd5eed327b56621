Imports System.IO

Namespace Torlafen.Net
Public Class clsTextToDataSet
    
	''' <summary>
	''' The first line supplies the column names. Every column is a string. A row with more fields
	''' than columns makes Rows.Add throw, and missing trailing fields stay null.
	''' </summary>
	Public Shared Function Convert(File As String, TableName As String, delimiter As String) As DataSet
        Dim DS As New DataSet

        ' Open the text/csv file
        Using StreamReader1 As New StreamReader(File)
        ' Read the first record to obtain column names
        Dim columnNames As String() = StreamReader1.ReadLine().Split(delimiter.ToCharArray())

        ' Add a table to the DataSet
        DS.Tables.Add(TableName)

        ' Add columns to the table based on the first record
        For Each columnName As String In columnNames

            ' Duplicate names get "_1", "_2" and so on. Columns.Contains ignores case, so "Id"
            ' after "ID" also becomes "Id_1". "A;A;" gives A, A_1, Empty_1.
            Dim uniqueColumnName As Boolean = False
            Dim uniqueNumPost As String = ""
            Dim num As Integer = 0
            While Not uniqueColumnName
                Dim newColumnName As String = columnName & uniqueNumPost
                If String.IsNullOrEmpty(newColumnName) Then
                    num += 1
                    newColumnName = "Empty_" + num.ToString
                End If

                ' The characters are stripped before the uniqueness check, so "A#" after "A"
                ' becomes "A_1".
                newColumnName = newColumnName.Replace("#", "")
                newColumnName = newColumnName.Replace("'", "")
                newColumnName = newColumnName.Replace("&", "")

                ' Add the column to the DataTable if it doesn't already exist
                If Not DS.Tables(TableName).Columns.Contains(newColumnName) Then
                    DS.Tables(TableName).Columns.Add(newColumnName)
                    uniqueColumnName = True
                Else
                    ' If the column already exists, increment the counter and try again
                    num += 1
                    uniqueNumPost = "_" & num.ToString
                End If
            End While
        Next

        ' Read the remaining records and add them to the DataSet
        Dim Text As String = StreamReader1.ReadToEnd()
        Dim Rows As String() = Text.Split(New String() {ControlChars.CrLf}, StringSplitOptions.None)

        For Each Row As String In Rows
            ' Empty pieces, such as the one after a final line break, are skipped.
            If Not (String.IsNullOrEmpty(Row)) Then
                ' Each character of delimiter is a separator on its own. Quotes get no special
                ' handling.
                Dim data As String() = Row.Split(delimiter.ToCharArray())
                DS.Tables(TableName).Rows.Add(data)
            End If
        Next
        End Using

        ' Return the populated DataSet
        Return DS
    End Function
    
End Class
End Namespace
