Imports System.IO

Namespace Torlafen.Net
    Module M11_DESC2

        ''' <summary>
        ''' Only even indices 0 to 8 reach GUI_MessBar; a missing form, DLL mode or any other index
        ''' shows nothing.
        ''' </summary>
        Public Sub MessBar(Frm As Form,
                           ByVal Mess As String,
                           Optional vntIndex As Integer = 4)
            ' presents message in frmGUI message bar

            If Frm Is Nothing Then Exit Sub
            If TSK.DLLMode Then Exit Sub
            If vntIndex < 0 Then Exit Sub
            Mess = Mess & ""
            Select Case vntIndex
                Case 0, 2, 4, 6, 8
                    GUI_MessBar(Mess, vntIndex)
                Case Else
            End Select
        End Sub

        Public Function Msg(i As Integer,
                            Optional LangVers As Integer = -1) As String
            ' general texts
            ' if LangVers not specified, the current USR.Lang is used
            ' because the messages are a step less sophisticated than the text database,
            ' we won't need a translations file - the langvers in the stream will
            ' determine the content, the line number will be taken from Const module
            Dim vntLangVers As Integer
            vntLangVers = LangVers
            Msg = ""
            Dim oldCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

            ' default check
            If vntLangVers < 0 Then
                vntLangVers = USR.Lang
            ElseIf vntLangVers > 4 Then
                vntLangVers = 4
            End If
            ' end default checks
            If PathTo.Data = "" Then
                PathTo.App = App_StartupPath()
                If Not PathTo.App.EndsWith("\") Then
                    PathTo.App &= "\"
                End If
                PathTo.Data = PathTo.App & "DATA\"
            End If

            ' A table with fewer than two cells, or an empty cell (0, 1), counts as unread and is
            ' loaded again.
            If TSK.MsgRead Then
                ' check for possible erroneous run
                If MsgText.Length < 2 OrElse
                    String.IsNullOrEmpty(MsgText(0, 1)) Then  ' Nothing exists
                    TSK.MsgRead = False
                End If
            End If

            If TSK.MsgRead = False Then
                ' the default values are now the string values and not the ident row numbers
                CursorWait2Current()
                ReDim MsgText(0, 0)
                ReadAllTexts(MsgText) ' Path & file
                ' The texts count as read only when the row dimension has an upper bound above 0.
                TSK.MsgRead = (UBound(MsgText, 2) > 0)
            End If

            If TSK.MsgRead And i <= UBound(MsgText, 2) Then
                ' it is DataOK
                Msg = MsgText(vntLangVers, i)
            Else
                ' not yet read
                If Not TSK.MsgRead Then
                    ' The table stays marked unread, so the next call tries to load it again.
                    ReDim MsgText(4, i)
                Else
                    ' ReDim Preserve can resize only the last dimension, which is why rows are the
                    ' second index.
                    If i > UBound(MsgText, 2) Then ReDim Preserve MsgText(UBound(MsgText, 1), i)
                End If
                ' extension may be needed if now the buffer is larger than actual read
                ' no message yet found - use the default
                Select Case vntLangVers
                    Case 1
                        Msg = "Nemohu pokračovat - chybí textová databáze '" '##1##
                    Case Else
                        Msg = "Can't continue due to missing text database '" '##1##
                End Select
            End If
            System.Windows.Forms.Cursor.Current = oldCursor
        End Function

        Public Function ReadOneText(Lang As Integer,
                                    Row As Integer) As String
            On Error GoTo Err_Handler

            Dim LangMat(,) As String = {}
            ReadOneText = ""
            Dim strXMLPath As String = PathTo.Data & "RTEXTS.XML"
            ' The XML file takes precedence over the database; with neither, the result is an
            ' empty string.
            If File.Exists(strXMLPath) Then
                Call ReadOneText_XML(strXMLPath, Lang, Row, ReadOneText)
            Else    ' take from MDB
                Dim strMDBPath As String = PathTo.Data & "RECON.ACCDB"
                If Not File.Exists(strMDBPath) Then Exit Function
                ReDim LangMat(0, 0)
                Call ReadTexts_MDB(strMDBPath, LangMat, Row)
                ' The requested row is loaded into column 0 of LangMat.
                ReadOneText = LangMat(Lang, 0)
            End If

Exit_Here:
            Exit Function
Err_Handler:
            ' Any runtime error, such as Lang outside the loaded table, yields "???".
            If Err.Number <> 0 Then
                ReadOneText = "???"
            End If
        End Function

        Public Sub ReadAllTexts(ByRef LangMat(,) As String)
            Const PROCNAME As String = "Texts"

            If Not File.Exists(PathTo.Data & "RTEXTS.XML") Then
                Call ReadTexts_MDB(PathTo.Data & "RECON.ACCDB", LangMat, 0)    ' Path & file
            Else
                Call ReadAllTexts_XML(PathTo.Data & "RTEXTS.XML", LangMat)
            End If

        End Sub

    End Module
End Namespace
