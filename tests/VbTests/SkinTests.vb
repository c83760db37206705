Imports System.IO
Imports System.Reflection
Imports PocketSudoku
Imports Xunit

''' <summary>
''' Tests the skin editor and skin loading against files in the Skins folder of the base directory,
''' putting back or deleting any file they write.
''' </summary>
Public Class SkinTests

    <Fact>
    Public Sub EditedClassicSkinIsSavedAndApplied()
        Dim skinFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins", "Classic.skn")
        ' Keeps the shipped skin so Finally can restore it after the editor overwrites it.
        Dim original As String = File.ReadAllText(skinFile)
        Try
            Dim editor As New frmSkinProps()
            editor.Show()
            editor.tCellBack.BackColor = Color.FromArgb(10, 20, 30)
            ' Accepting writes Classic.skn; a fresh SudokuSkin that loads it with the QVGA canvas
            ' must then report the new cell colour.
            editor.btnAccept.PerformClick()
            Assert.True(editor.changed)
            Dim skin As New SudokuSkin
            skin.AppPath = AppDomain.CurrentDomain.BaseDirectory
            Assert.True(skin.LoadSkin("Classic"))
            Assert.True(skin.LoadCanvas("QVGA"))
            Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), skin.Canvas.Grid.Cells.BackColor.ToArgb())
        Finally
            File.WriteAllText(skinFile, original)
        End Try
    End Sub

    <Fact>
    Public Sub PressThatEndsOutsideTheSwatchPicksNoColour()
        Using editor As New frmSkinProps()
            editor.Show()
            Dim text As String = editor.tCellBack.Text
            Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
            ' Focusing tCellBack makes it the target of the swatch; a release at x = -10 lies
            ' outside the swatch and must leave its text unchanged.
            GetType(frmSkinProps).GetMethod("ColorGotFocus", flags).Invoke(editor, New Object() {editor.tCellBack, EventArgs.Empty})
            GetType(frmSkinProps).GetMethod("picSwatch_MouseUp", flags).Invoke(editor,
                New Object() {editor.picSwatch, New MouseEventArgs(MouseButtons.Left, 1, -10, 5, 0)})
            Assert.Equal(text, editor.tCellBack.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SkinWrittenAsXmlKeepsItsImagesAndFonts()
        Dim dir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins")
        Dim xml As String = File.ReadAllText(Path.Combine(dir, "Classic.skn"))
        ' The replacements add canvas images and turn the self-closing Cells, InputPanel and Timer
        ' tags into elements that hold font children.
        xml = xml.Replace("<Canvases>", "<CanvasImage src=""canvas.png""/><TransImage src=""trans.png"" transcolor=""255 0 255""/><Canvases>")
        xml = xml.Replace("size=""26"" />", "size=""26""><textfont fontsize=""13""/><possibfont fontsize=""6""/></Cells>")
        xml = xml.Replace("drawborder=""True"" />", "drawborder=""True""><font fontsize=""12""/></InputPanel>")
        xml = xml.Replace("forecolor=""128 128 128"" />", "forecolor=""128 128 128""><font fontsize=""9""/></Timer>")
        File.WriteAllText(Path.Combine(dir, "Written.skn"), xml)
        Try
            Dim skin As SudokuSkin = Nothing
            For Each name As String In New String() {"Written", "Again"}
                ' On the second pass the skin loaded from Written.skn is written out as Again.skn
                ' and read back, so the checks below follow a full trip through XML().
                If skin IsNot Nothing Then File.WriteAllText(Path.Combine(dir, "Again.skn"), skin.XML())
                skin = New SudokuSkin
                skin.AppPath = AppDomain.CurrentDomain.BaseDirectory
                Assert.True(skin.LoadSkin(name))
                Assert.True(skin.LoadCanvas("QVGA"))
            Next
            Assert.Equal("canvas.png", skin.CanvasFile)
            Assert.Equal("trans.png", skin.TransFile)
            Assert.Equal(Color.FromArgb(255, 0, 255).ToArgb(), skin.TransColor.ToArgb())
            Assert.Equal(13.0F, skin.Canvas.Grid.Cells.TxtFont.Size)
            Assert.Equal(6.0F, skin.Canvas.Grid.Cells.PossibFont.Size)
            Assert.Equal(12.0F, skin.Canvas.InputPanel.Font.Size)
            Assert.Equal(9.0F, skin.Canvas.Timer.Font.Size)
        Finally
            File.Delete(Path.Combine(dir, "Written.skn"))
            File.Delete(Path.Combine(dir, "Again.skn"))
        End Try
    End Sub

    <Fact>
    Public Sub CutPieceLeavesOutTheColourOfItsTopLeftPixel()
        Dim source As New Bitmap(2, 1)
        source.SetPixel(0, 0, Color.White)
        source.SetPixel(1, 0, Color.Red)
        ' With the last argument True, the colour of the top-left pixel becomes transparent: the
        ' white pixel gets alpha 0 while the red one is kept.
        Dim piece As Bitmap = New SudokuSkin().GetBitmap(New Rectangle(0, 0, 2, 1), source, , , True)
        Assert.Equal(0, piece.GetPixel(0, 0).A)
        Assert.Equal(Color.Red.ToArgb(), piece.GetPixel(1, 0).ToArgb())
    End Sub

End Class
