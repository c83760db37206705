' Lets the user edit the colours of the Classic skin's QVGA canvas. On load the skin's colours are
' copied into the BackColor of a set of colour text boxes. Focusing a box and releasing the mouse
' over the swatch picture writes that pixel's colour into the box, and typed text is converted
' when the box loses focus. Accept copies every box colour back into the skin, saves it to
' Skins\Classic.skn and sets changed, while Cancel closes without saving.
Namespace PocketSudoku
Public Class frmSkinProps

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private XMLLib As XMLFunctions
    ''' <summary>
    ''' Copy of the swatch image that the mouse handler samples pixel by pixel; it is disposed when
    ''' the form closes.
    ''' </summary>
    Private bmSwatch As Bitmap
    ''' <summary>
    ''' The colour box that currently has focus. It is set on GotFocus and cleared on LostFocus, and
    ''' swatch clicks are ignored while it is Nothing.
    ''' </summary>
    Private focusObj As TextBox
    Dim appPath As String
    Dim Skin As SudokuSkin
    ''' <summary>
    ''' Set to True only by Accept, so a caller can tell whether the skin was saved.
    ''' </summary>
    Public changed As Boolean

    Private Sub frmSkinProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        appPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Skin = New SudokuSkin
        Skin.AppPath = appPath
        bmSwatch = New Bitmap(picSwatch.Image)

        LoadSkin("Classic")

    End Sub
    Private Sub frmSkinProps_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        bmSwatch.Dispose()
    End Sub
    Private Sub picSwatch_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSwatch.MouseUp
        If (focusObj Is Nothing) Then Exit Sub
        ' A press that ends outside the swatch picks no colour.
        If e.X < 0 Or e.Y < 0 Or e.X >= bmSwatch.Width Or e.Y >= bmSwatch.Height Then Exit Sub
        Dim newColor As Color
        newColor = bmSwatch.GetPixel(e.X, e.Y)
        If (newColor.R = 255 And newColor.G = 251 And newColor.B = 255) Then newColor = Color.White
        ' The "R,G,B" text, for example "0,128,255", is what ConvertToColor reads back when the
        ' box loses focus.
        focusObj.Text = newColor.R & "," & newColor.G & "," & newColor.B
        focusObj.BackColor = newColor
    End Sub
    Private Sub ColorGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tCellBack.GotFocus, tCellInput.GotFocus, tCellFixed.GotFocus, tCellHilite.GotFocus, tInpBack.GotFocus, tInpFore.GotFocus, tMessBack.GotFocus, tMessFore.GotFocus, tThickLine.GotFocus, tThinLine.GotFocus, tCellPencil.GotFocus
        focusObj = CType(sender, TextBox)
    End Sub
    Private Sub ColorLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tCellBack.LostFocus, tCellInput.LostFocus, tCellFixed.LostFocus, tCellHilite.LostFocus, tInpBack.LostFocus, tInpFore.LostFocus, tMessBack.LostFocus, tMessFore.LostFocus, tThickLine.LostFocus, tThinLine.LostFocus, tCellPencil.LostFocus
        Dim tbox As TextBox
        tbox = CType(sender, TextBox)
        ' Empty text leaves the previous colour in place. Accept saves BackColor, not Text, so
        ' clearing a box does not clear its colour.
        If (tbox.Text.Length > 0) Then
            tbox.BackColor = XMLFunctions.ConvertToColor(tbox.Text)
        End If
        focusObj = Nothing
    End Sub
    Private Sub LoadSkin(ByVal name As String)
        ' If the skin fails to load, the boxes keep their current colours.
        If (Skin.LoadSkin(name) = False) Then Exit Sub
        ' Only the QVGA canvas's colours are shown here, and only they are written back by Accept.
        skin.LoadCanvas("QVGA")

        With Skin.Canvas.Grid
            tThinLine.BackColor = .ThinLineColor
            tThickLine.BackColor = .ThickLineColor
        End With
        With skin.Canvas.Grid.Cells
            tCellBack.BackColor = .BackColor
            tCellInput.BackColor = .InputColor
            tCellFixed.BackColor = .FixedColor
            tCellHilite.BackColor = .HiLiteColor
            tCellPencil.BackColor = .PossibColor
        End With
        With Skin.Canvas.InputPanel
            tInpBack.BackColor = .BackColor
            tInpFore.BackColor = .ForeColor
            chkInpBorder.Checked = .DrawBorder
        End With
        With skin.Canvas.Message
            tMessBack.BackColor = .BackColor
            tMessFore.BackColor = .ForeColor
        End With
    End Sub
    Private Sub btnCan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCan.Click
        Me.Close()
    End Sub
    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        With Skin.Canvas.Grid
            .ThinLineColor = tThinLine.BackColor
            .ThickLineColor = tThickLine.BackColor
        End With
        With skin.Canvas.Grid.Cells
            .BackColor = tCellBack.BackColor
            .InputColor = tCellInput.BackColor
            .FixedColor = tCellFixed.BackColor
            .HiLiteColor = tCellHilite.BackColor
            .PossibColor = tCellPencil.BackColor
        End With
        With Skin.Canvas.InputPanel
            .BackColor = tInpBack.BackColor
            .ForeColor = tInpFore.BackColor
            .DrawBorder = chkInpBorder.Checked
        End With
        With skin.Canvas.Message
            .BackColor = tMessBack.BackColor
            .ForeColor = tMessFore.BackColor
        End With
        ' The skin is always saved to Classic.skn in the Skins folder, whichever skin was loaded.
        Skin.Save(appPath & "\Skins\Classic.skn", False)
        changed = True
        Me.Close()
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Reset passes the path of Classic.skn in the application folder as the skin name and only
        ' refreshes the boxes. Nothing is written until Accept.
        LoadSkin(appPath & "\Classic.skn")
    End Sub

End Class
End Namespace
