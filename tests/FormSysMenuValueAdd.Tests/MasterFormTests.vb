<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The system-menu jobs of MasterForm, each clicked as Windows would deliver it.</summary>
Public Class MasterFormTests
    Implements IDisposable

    Private ReadOnly form As New FormSysMenuValueAdd.MasterForm

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own shown form. DoEvents
    ''' lets the messages that Show queues be handled before the test acts on the form.
    ''' </summary>
    Public Sub New()
        form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' xUnit calls this after each test, so the form shown for that test is disposed before the
    ''' next one starts.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    <Fact>
    Public Sub StartAddsItsItemsToTheSystemMenu()
        AssertStartMenu(form)
    End Sub

    <Fact>
    Public Sub AlwaysOnTopTogglesTopMostAndItsCheck()
        AssertAlwaysOnTop(form)
    End Sub

    <Fact>
    Public Sub TransparencySetsOpacityAndMovesTheCheck()
        AssertTransparency(form)
    End Sub

    <Fact>
    Public Sub PrioritySetsTheProcessPriorityAndMovesTheCheck()
        AssertPriority(form)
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
