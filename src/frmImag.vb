Imports System.Xml

Namespace Torlafen.Net
''' <summary>
''' Background image of the schema, chosen from CONF\RIMAG.XML (rows ID, DESCR, WPX, HPX and
''' BYTES in Base64). PAR.TabTag brings the current image's ID and takes back the choice: an ID,
''' "&lt;...&gt;" for no image, or "" when cancelled. Images are added from a file and deleted here.
''' </summary>
Public Class frmImag
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstImag As New ListBox
    Friend WithEvents pctImag As New PictureBox
    Friend WithEvents cmdAdd As New Button
    Friend WithEvents cmdDelete As New Button
    Friend WithEvents cmdNone As New Button
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button
    ''' <summary>
    ''' Path of the image file, set on Load; FillList reads the list from it.
    ''' </summary>
    Private L_File As String

    Public Sub New()
        Text = Msg(2242, -1).Replace("&", "")
        ClientSize = New Size(560, 330)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        lstImag.SetBounds(10, 10, 200, 270)
        pctImag.SetBounds(220, 10, 330, 270)
        pctImag.BorderStyle = BorderStyle.FixedSingle
        ' Zoom fits the whole image into the box while keeping its aspect ratio.
        pctImag.SizeMode = PictureBoxSizeMode.Zoom
        Dim Buttons() As Button = {cmdAdd, cmdDelete, cmdNone, cmdOK, cmdCancel}
        Dim Capts() As String = {"+", "-", "<" & Msg(2138, -1) & ">", "OK", Msg(619, -1).Replace("&", "")}
        For i As Integer = 0 To Buttons.Length - 1
            Buttons(i).SetBounds(10 + i * 110, 292, 100, 28)
            Buttons(i).Text = Capts(i)
        Next
        ' Only Cancel closes by its own DialogResult; the None and OK handlers set DialogResult
        ' themselves after their own work.
        cmdCancel.DialogResult = DialogResult.Cancel
        CancelButton = cmdCancel
        AcceptButton = cmdOK
        Controls.AddRange({lstImag, pctImag, cmdAdd, cmdDelete, cmdNone, cmdOK, cmdCancel})
    End Sub

    Private Sub frmImag_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        L_File = PathTo.Conf & RImages_Xml
        ' A missing file is created first so the list can be read from it.
        If Not FilePresent(L_File) Then CreateXML(L_File, "Background images", "Imags")
        FillList(PAR.TabTag)
        ' Cleared after preselecting, so closing with Cancel hands back an empty choice.
        PAR.TabTag = ""
    End Sub

    Private Sub FillList(ByVal SelID As String)
        ' Starts as a single row of two columns; FillImageArray fills it, column 0 holds the IDs,
        ' and rows with a blank ID are not listed.
        Dim Arr2D(,) As String = New String(0, 1) {}
        lstImag.Items.Clear()
        FillImageArray(L_File, Arr2D)
        For i As Integer = 0 To UBound(Arr2D, 1)
            If Arr2D(i, 0) <> "" Then lstImag.Items.Add(Arr2D(i, 0))
        Next
        ' IndexOf returns -1 for an ID not in the list, including an empty one, which leaves no
        ' item selected and no preview.
        lstImag.SelectedIndex = lstImag.Items.IndexOf(SelID)
    End Sub

    Private Sub lstImag_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstImag.SelectedIndexChanged
        Dim Desc As String = "", W, H As Integer, Bytes() As Byte = {}
        ' Cleared first so a deselection or an empty read leaves no old picture showing.
        pctImag.Image = Nothing
        If lstImag.SelectedIndex < 0 Then Exit Sub
        ReadPicture(lstImag.Text, Desc, W, H, Bytes)
        ' The picture is shown only when more than one byte came back.
        If Bytes.Length > 1 Then pctImag.Image = Image.FromStream(New IO.MemoryStream(Bytes))
    End Sub

    ''' <summary>
    ''' A picture file becomes an image named after the file.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Using Dlg As New OpenFileDialog
            Dlg.Filter = "Images (*.png;*.jpg;*.bmp;*.gif)|*.png;*.jpg;*.bmp;*.gif"
            If Dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ' The ID is the file name without its extension, in upper case: plant.png becomes
            ' PLANT.
            Dim ID As String = IO.Path.GetFileNameWithoutExtension(Dlg.FileName).ToUpper
            Dim Bytes() As Byte = IO.File.ReadAllBytes(Dlg.FileName)
            ' The image is decoded only to read its width and height, which are stored with its
            ' Base64 bytes.
            Using Img As Image = Image.FromStream(New IO.MemoryStream(Bytes))
                ' An ID already listed has its whole record replaced; a new one is inserted.
                If lstImag.Items.Contains(ID) Then
                    IsWholeImageUpdated(ID, Dlg.FileName, Img.Width.ToString, Img.Height.ToString, Convert.ToBase64String(Bytes))
                Else
                    IsWholeImageInserted(ID, Dlg.FileName, Img.Width.ToString, Img.Height.ToString, Convert.ToBase64String(Bytes))
                End If
            End Using
            ' Refilling from the file selects the new ID, which triggers its preview.
            FillList(ID)
        End Using
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        If lstImag.SelectedIndex < 0 Then ErrBeep() : Exit Sub
        ' The list is rebuilt only when the delete succeeds, and then with nothing selected.
        If IsWholeImageDeleted(lstImag.Text) Then FillList("")
    End Sub

    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        ' The marker is the same text as the None button caption.
        PAR.TabTag = "<" & Msg(2138, -1) & ">"
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Also handles a double-click on the list; without a selection it only beeps and the dialog
    ''' stays open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click, lstImag.DoubleClick
        If lstImag.SelectedIndex < 0 Then ErrBeep() : Exit Sub
        PAR.TabTag = lstImag.Text
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
