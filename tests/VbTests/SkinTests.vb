Imports System.IO
Imports System.Reflection
Imports PocketSudoku
Imports Xunit

Public Class SkinTests

    <Fact>
    Public Sub EditedClassicSkinIsSavedAndApplied()
        Dim skinFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins", "Classic.skn")
        Dim original As String = File.ReadAllText(skinFile)
        Try
            Dim editor As New frmSkinProps()
            editor.Show()
            editor.tCellBack.BackColor = Color.FromArgb(10, 20, 30)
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

End Class
