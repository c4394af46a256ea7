<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The system-menu jobs of MasterForm, each clicked as Windows would deliver it.</summary>
Public Class MasterFormTests
    Implements IDisposable

    Private ReadOnly form As New FormSysMenuValueAdd.MasterForm

    Public Sub New()
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    <Fact>
    Public Sub StartAddsItsItemsToTheSystemMenu()
        Assert.Equal(StartMenu, Describe(form))
    End Sub

    <Fact>
    Public Sub AlwaysOnTopTogglesTopMostAndItsCheck()
        Click(form, 1001)
        Assert.True(form.TopMost)
        Assert.True(IsChecked(form, 1001))
        Click(form, 1001)
        Assert.False(form.TopMost)
        Assert.False(IsChecked(form, 1001))
    End Sub

    <Fact>
    Public Sub TransparencySetsOpacityAndMovesTheCheck()
        Click(form, 10050)
        Assert.Equal(0.5, form.Opacity, 2)
        Assert.True(IsChecked(form, 10050))
        Assert.False(IsChecked(form, 10100))
    End Sub

    <Fact>
    Public Sub PrioritySetsTheProcessPriorityAndMovesTheCheck()
        Try
            Click(form, 1022)
            Assert.Equal(ProcessPriorityClass.BelowNormal, Process.GetCurrentProcess.PriorityClass)
            Assert.True(IsChecked(form, 1022))
            Assert.False(IsChecked(form, 1023))
        Finally
            Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.Normal
        End Try
    End Sub

    <Fact>
    Public Sub ScreenshotSavesTheWindowUnderTheFirstUnusedNumber()
        AssertScreenshot(form)
    End Sub

    <Fact>
    Public Sub MinimizeToTrayHidesTheFormAndItsTrayMenuOpensAndCloses()
        AssertMinimizeToTray(form)
    End Sub
End Class
