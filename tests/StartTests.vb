''' <summary>
''' Checks that the main form opens showing its title and the source and destination folders from
''' MiscSetting.sch. It also checks that a missing source folder instead shows Error # 8 and leaves
''' the form hidden.
''' </summary>
Public Class StartTests
    Implements IDisposable

    <Fact>
    Public Sub ShowsTheConfiguredFolders()
        Prepare()
        Using Main As FrmLanrevio = Start()
            Assert.True(Main.Visible)
            Assert.Equal("Lanrevio v.08.07.07", Main.Text)
            Assert.Equal(Source, Main.txt_Input_Path.Text)
            Assert.Equal(Destination, Main.txt_Output_Path.Text)
        End Using
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub MissingSourceFolderShowsError8AndCloses()
        Prepare()
        Directory.Delete(Source)
        Dim Main As FrmLanrevio = Start()
        Assert.StartsWith("Error # 8, directory " & Source, Messages.Single())
        Assert.False(Main.Visible)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
