' Builds GDI+ fonts with a chosen GDI character set and applies them to forms and their controls.
' It also picks default and fixed-pitch family names for a charset, checks whether a named family
' is installed with that charset, and swaps the family name on nested controls. GetDefaultFont and
' GetUnpropFont fall back to GetFirstFont, which scans the installed families. SetFontObj builds
' each new font through GetFontObj, and ChangeFontName walks controls through the recursive
' ChangeCFontName.
Namespace Torlafen.Net
''' <summary>
''' Character sets of GDI fonts (the values of Font.GdiCharSet).
''' </summary>
Public Enum GdiCharSet
    Ansi = 0
    [Default] = 1
    Symbol = 2
    Greek = 161
    Turkish = 162
    Hebrew = 177
    Arabic = 178
    Baltic = 186
    Russian = 204
    EasternEuropean = 238
End Enum

Module M96_CharSet
    ''' <summary>
    ''' Only one style survives: the Bold test runs after the Italic test, so a bold italic font
    ''' becomes Bold alone, and underline and strikeout are dropped.
    ''' </summary>
    Public Function GetFontObj(ByVal objFont As System.Drawing.Font, ByVal intCharset As Integer, ByVal strFName As String, Optional ByVal FSize As Single = 0) As Font
        Dim oS As System.Drawing.FontStyle
        oS = FontStyle.Regular
        If objFont.Italic = True Then oS = FontStyle.Italic
        If objFont.Bold = True Then oS = FontStyle.Bold
        ' A zero or negative size keeps the source font's size in points.
        If FSize <= 0 Then FSize = objFont.SizeInPoints
        ' Appending "" turns a Nothing name into an empty string, so a missing or blank name falls
        ' back to "MS Sans Serif".
        strFName = Trim(strFName & "")
        If strFName = "" Then strFName = "MS Sans Serif"
        ' A negative charset selects 238 (EasternEuropean).
        If intCharset < 0 Then intCharset = GdiCharSet.EasternEuropean
        ' CByte throws OverflowException for charsets above 255.
        objFont = New Font(strFName, FSize, oS, GraphicsUnit.Point, CByte(intCharset))
        Return objFont
    End Function

    ''' <summary>
    ''' The form gets FSize, while each control keeps its own size in points. Only the form's direct
    ''' controls are visited, not their nested ones.
    ''' </summary>
    Public Sub SetFontObj(ByRef Frm As System.Windows.Forms.Form, ByVal intCharset As Integer, ByVal strFName As String, Optional ByVal FSize As Single = 0)
        Dim C As Control
        ' With Resume Next, a control whose font cannot be built keeps its old font, and the loop
        ' goes on.
        On Error Resume Next
        Frm.Font = GetFontObj(Frm.Font, intCharset, strFName, FSize)
        For Each C In Frm.Controls
            C.Font = M96_CharSet.GetFontObj(C.Font, intCharset, strFName, C.Font.SizeInPoints)
        Next
        On Error GoTo 0
    End Sub

    Public Function GetDefaultEncoding() As String
        Dim strListSep As String
        Dim strRet As String
        strListSep = M82_Libra.GetListSeparator(False)
        strRet = ""
        ' A ";" list separator gives "1250"; any other separator gives "UTF8".
        Select Case strListSep
            Case ";"
                strRet = "1250"
            Case Else
                strRet = "UTF8"
        End Select
        Return strRet
    End Function

    Public Function GetDefaultcHUNK() As Integer
        Return 200
    End Function

    ''' <summary>
    ''' Reports the charset of the WinForms default control font, widened from Byte to Int16.
    ''' </summary>
    Public Function GetDefaultCharset() As Int16
        Dim oFont As Font
        oFont = System.Windows.Forms.Control.DefaultFont
        Return oFont.GdiCharSet
    End Function

    ''' <summary>
    ''' Unlisted charsets fall to GetFirstFont, so the result can be "" when no installed family
    ''' matches.
    ''' </summary>
    Public Function GetDefaultFont(ByVal intCharset As Integer) As String
        Dim strRetFont As String
        strRetFont = "Microsoft Sans Serif"
        Select Case intCharset
            Case GdiCharSet.Ansi
                strRetFont = "Arial"
            Case GdiCharSet.Greek
                strRetFont = "Arial Greek"
            Case GdiCharSet.Turkish
                strRetFont = "Arial TUR"
            Case GdiCharSet.Hebrew
                strRetFont = "Arial"
            Case GdiCharSet.Arabic
                strRetFont = "Arial"
            Case GdiCharSet.Baltic
                strRetFont = "Arial Baltic"
            Case GdiCharSet.Russian
                strRetFont = "Arial CYR"
            Case GdiCharSet.EasternEuropean
                strRetFont = "Arial"
            Case GdiCharSet.Symbol
                strRetFont = "Arial"
            Case GdiCharSet.[Default]
                ' No font has this charset of its own (Mono reports it for every family), so the
                ' system's default font is taken rather than the first family listed.
                strRetFont = System.Windows.Forms.Control.DefaultFont.Name
            Case Else
                strRetFont = M96_CharSet.GetFirstFont(intCharset)
        End Select
        Return strRetFont
    End Function

    ''' <summary>
    ''' Returns a fixed-pitch family name for the known charsets, with Ansi and Default sharing
    ''' "Courier New". Other charsets use the first installed family that matches, or "".
    ''' </summary>
    Public Function GetUnpropFont(ByVal intCharset As Integer) As String
        Dim strRetFont As String
        Select Case intCharset
            Case GdiCharSet.Ansi, GdiCharSet.[Default]
                strRetFont = "Courier New"
            Case GdiCharSet.Greek
                strRetFont = "Courier New Greek"
            Case GdiCharSet.Turkish
                strRetFont = "Courier New TUR"
            Case GdiCharSet.Hebrew
                strRetFont = "Courier New"
            Case GdiCharSet.Arabic
                strRetFont = "Courier New"
            Case GdiCharSet.Baltic
                strRetFont = "Courier New Baltic"
            Case GdiCharSet.Russian
                strRetFont = "Courier New CYR"
            Case GdiCharSet.EasternEuropean
                strRetFont = "Courier New CE"
            Case GdiCharSet.Symbol
                strRetFont = "Courier New"
            Case Else
                strRetFont = M96_CharSet.GetFirstFont(intCharset)
        End Select
        Return strRetFont
    End Function

    ''' <summary>
    ''' Codes 0 to 4 map to a family name, for example 1 gives "Courier New CE"; any other code
    ''' returns "".
    ''' </summary>
    Public Function GetUnpropFont2(ByVal intLang As Integer) As String
        Dim strRetFont As String
        strRetFont = ""
        Select Case intLang
            Case 0
                strRetFont = "Courier New"
            Case 1
                strRetFont = "Courier New CE"
            Case 2
                strRetFont = "Courier New"
            Case 3
                strRetFont = "Courier New"
            Case 4
                strRetFont = "Courier New CYR"
        End Select
        Return strRetFont
    End Function

    ''' <summary>
    ''' Families are tried in the order FontFamily.Families lists them, and each trial font is
    ''' disposed.
    ''' </summary>
    Public Function GetFirstFont(ByVal intCharset As Integer) As String
        Dim fontFam As System.Drawing.FontFamily
        Dim oFont As Font
        For Each fontFam In System.Drawing.FontFamily.Families
            ' The constructor below asks for the Regular style, so families without it are skipped
            ' rather than left to throw.
            If Not fontFam.IsStyleAvailable(FontStyle.Regular) Then Continue For
            oFont = New Font(fontFam.Name, 10)
            If oFont.GdiCharSet = intCharset Then
                oFont.Dispose()
                Return fontFam.Name
            End If
            oFont.Dispose()
        Next
        ' No family reported the charset.
        Return ""
    End Function

    ''' <summary>
    ''' Returns True only when the font can be built, reports the charset, and keeps the requested
    ''' name.
    ''' </summary>
    Public Function IsFontOK(ByVal intCharset As Integer, ByVal strFName As String) As Boolean
        Dim oFont As Font
        On Error GoTo PError
        oFont = New Font(strFName, 10)
        If IsNothing(oFont) Then Return False
        If oFont.GdiCharSet = CLng(intCharset) Then
            ' GDI+ substitutes another family for a name that is not installed, so a differing
            ' Name means the family is absent. The comparison is case-sensitive.
            If oFont.Name = strFName Then
                oFont.Dispose()
                oFont = Nothing
                Return True
            End If
        End If
' Reached on any construction error and on every failed check; all of these return False.
PError:
        If Err.Number <> 0 Then

        End If
        If Not IsNothing(oFont) Then oFont.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Every open form's top-level controls go to ChangeCFontName, and so do those of aForm's MDI
    ''' children when it is a container. Only aFont.Name is used.
    ''' </summary>
    Public Sub ChangeFontName(ByVal aForm As Form, ByVal aFont As System.Drawing.Font)
        Dim frmOpen As Form
        Dim frmChild As Form
        Dim controlA As Control
        For Each frmOpen In System.Windows.Forms.Application.OpenForms
            If frmOpen.HasChildren Then
                For Each controlA In frmOpen.Controls
                    ChangeCFontName(controlA, aFont)
                Next
            End If

        Next
        If aForm.IsMdiContainer Then
            For Each frmChild In aForm.MdiChildren
                If frmChild.HasChildren Then
                    For Each controlA In frmChild.Controls
                        ChangeCFontName(controlA, aFont)
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Depth-first recursion that replaces only the family. Size, style, unit, charset and vertical
    ''' flag come from each child's current font. The control passed in keeps its own font.
    ''' </summary>
    Public Sub ChangeCFontName(ByVal aControl As Control, ByVal aFont As System.Drawing.Font)

        ' Resume Next lets an error on one child move on to the next statement instead of ending
        ' the walk.
        On Error Resume Next

        If aControl.HasChildren Then
            Dim bControl As Control
            For Each bControl In aControl.Controls
                bControl.Font = New Font(aFont.Name, bControl.Font.Size, bControl.Font.Style, bControl.Font.Unit, bControl.Font.GdiCharSet, bControl.Font.GdiVerticalFont)
                If bControl.HasChildren Then
                    ChangeCFontName(bControl, aFont)
                End If
            Next

        End If

    End Sub

End Module

End Namespace
