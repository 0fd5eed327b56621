' Works out which compiled help file belongs to a language number and wires WinForms help to
' forms. When the language-specific file is missing and the configured language is above zero, the
' code falls back to the language-0 file; if neither exists, it returns an empty string. SetHelpID
' and ShowHelpByID both take the CHM path from GetHTMLFile using the user's language, and treat
' the numeric help id as a topic id.
Imports System.IO

Namespace Torlafen.Net
    Module M10_Desc

        Public Function GetHTMLFile(intLM As Integer) As String
            ' first look whether the language specific file for the LM exists
            GetHTMLFile = M02_Declar.PathTo.App & "RECON" & CStr(intLM) & ".CHM"
            If FilePresent(GetHTMLFile) = False Then
                ' The fallback depends on CFG.Lang, not on intLM. For example, with intLM 2,
                ' RECON2.CHM missing and CFG.Lang 1, the result becomes RECON0.CHM; with CFG.Lang
                ' 0 it stays RECON2.CHM and is blanked on the next line.
                If M02_Declar.CFG.Lang > 0 Then GetHTMLFile = M02_Declar.PathTo.App & "RECON0.CHM"
            End If
            If FilePresent(GetHTMLFile) = False Then GetHTMLFile = ""
        End Function

        Public Function GetHelpFile(intLM As Integer) As String
            ' first look whether the language specific file for the LM exists
            Dim strHelpFile As String
            Dim strPath As String
            strHelpFile = "RECON" & CStr(intLM) & ".HLP"
            ' Path.Combine supplies the separator here, whereas GetHTMLFile concatenates onto
            ' PathTo.App directly.
            strPath = App_StartupPath()
            GetHelpFile = Path.Combine(strPath, strHelpFile)
            If Not FilePresent(GetHelpFile) Then
                If M02_Declar.CFG.Lang > 0 Then
                    strHelpFile = "RECON0.HLP"
                    GetHelpFile = Path.Combine(strPath, strHelpFile)
                End If
            End If
            If Not FilePresent(GetHelpFile) Then GetHelpFile = ""
        End Function

        Public Sub SetHelpID(ByRef Frm As Form, HelpID As Integer)
            Dim strFile As String
            Dim strID As String
            Dim objHelp As HelpProvider

            ' A zero or negative id returns early, leaving the provider, G_HelpKeyWord and Frm.Tag
            ' unchanged.
            If HelpID <= 0 Then Exit Sub
            strFile = GetHTMLFile(M02_Declar.USR.Lang)
            strID = HelpID.ToString

            objHelp = New HelpProvider
            objHelp.HelpNamespace = strFile

            objHelp.SetHelpNavigator(Frm, HelpNavigator.TopicId)
            objHelp.SetHelpKeyword(Frm, strID)
            objHelp.SetShowHelp(Frm, True)

            ' Frm.Controls holds only direct children, so controls nested inside containers get no
            ' keyword.
            For Each ctl As Control In Frm.Controls
                objHelp.SetHelpNavigator(ctl, HelpNavigator.TopicId)
                objHelp.SetHelpKeyword(ctl, strID)
                objHelp.SetShowHelp(ctl, True)
            Next ctl
            G_HelpKeyWord = strID
            Frm.Tag = strID
        End Sub

        Public Sub ShowHelpByID(ByRef Frm As Form,
                                HelpKeyWord As String)
            Dim strFile As String = GetHTMLFile(M02_Declar.USR.Lang)
            Dim objHelp As HelpProvider
            objHelp = New HelpProvider
            objHelp.HelpNamespace = strFile
            objHelp.SetHelpNavigator(Frm, HelpNavigator.TopicId)
            objHelp.SetHelpKeyword(Frm, HelpKeyWord)

            ' ShowHelp(objHelp as 'HelpProvider') not available: It has no KeyWord
            ' ShowHelp on Frm with HelpNameSpace OK: Frm.ShowHelp() does not exist
            Dim sKey As String = objHelp.GetHelpKeyword(Frm)
            Help.ShowHelp(Frm, objHelp.HelpNamespace, HelpNavigator.TopicId, sKey)
            ' The provider exists only for this call, so help is switched off and the provider
            ' disposed once the topic is shown.
            objHelp.SetShowHelp(Frm, False)
            objHelp.Dispose()
        End Sub

        Public Sub GUIRefreshForLib()
            ' modifications of other forms can be done here
            My.Forms.frmGUI.GUIRefresh(My.Forms.frmGUI)
        End Sub
    End Module
End Namespace
