Imports System.ComponentModel.Design

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Wizard as a form holds it: a shown form with a wizard of three pages, clicked through its
''' own buttons.
''' </summary>
Public Class WizardTests
    Implements IDisposable

    ''' <summary>
    ''' A plain form hosts the wizard; Cancel and Finish end through its DialogResult unless
    ''' CloseForm is off.
    ''' </summary>
    Private ReadOnly Form As New Form
    ''' <summary>
    ''' WithEvents lets the Handles clauses below wire the wizard's events to the hooks.
    ''' </summary>
    Private WithEvents Wizard As New Wizard
    ''' <summary>
    ''' Pages in order: the first Next shows Page(0), and ValidatePage's NextPage counts them from
    ''' 1.
    ''' </summary>
    Private ReadOnly Page() As WizardPage = {New WizardPage, New WizardPage, New WizardPage}
    ''' <summary>
    ''' Counts of Finished and Cancelled events; the tests below show them raised only with
    ''' CloseForm off.
    ''' </summary>
    Private Finished, Cancelled As Integer
    ''' <summary>
    ''' Each test sets the hooks it needs to change the event args; a hook left Nothing makes its
    ''' handler do nothing.
    ''' </summary>
    Private Validate As Action(Of WizardPageValidateEventArgs)
    Private BeforeDisplay As Action(Of WizardPageDisplayedEventArgs)
    Private AfterDisplay As Action(Of WizardPageEventArgs)
    Private Summary As Action(Of WizardPageSummaryEventArgs)

    Public Sub New()
        Wizard.Controls.AddRange(Page)
        ' A fixed size, so the finish page's summary lands on the pixel rectangles Inked measures.
        Wizard.Size = New Size(497, 360)
        Form.Controls.Add(Wizard)
        Form.Show()
        ' DoEvents lets the form create handles and lay out before any button is clicked.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

    ''' <summary>
    ''' The handlers pass each event's args to its hook, if one is set, before the wizard reads them
    ''' back.
    ''' </summary>
    Private Sub Wizard_ValidatePage(ByVal sender As Object, ByVal e As WizardPageValidateEventArgs) Handles Wizard.ValidatePage
        Validate?.Invoke(e)
    End Sub
    Private Sub Wizard_BeforePageDisplayed(ByVal sender As Object, ByVal e As WizardPageDisplayedEventArgs) Handles Wizard.BeforePageDisplayed
        BeforeDisplay?.Invoke(e)
    End Sub
    Private Sub Wizard_AfterPageDisplayed(ByVal sender As Object, ByVal e As WizardPageEventArgs) Handles Wizard.AfterPageDisplayed
        AfterDisplay?.Invoke(e)
    End Sub
    Private Sub Wizard_BeforeSummaryPageDisplayed(ByVal sender As Object, ByVal e As WizardPageSummaryEventArgs) Handles Wizard.BeforeSummaryPageDisplayed
        Summary?.Invoke(e)
    End Sub
    Private Sub Wizard_Finished(ByVal sender As Object, ByVal e As EventArgs) Handles Wizard.Finished
        Finished += 1
    End Sub
    Private Sub Wizard_Cancelled(ByVal sender As Object, ByVal e As EventArgs) Handles Wizard.Cancelled
        Cancelled += 1
    End Sub

    ''' <summary>
    ''' Clicks the wizard's own Next button, so each step takes the same path as a user's click.
    ''' </summary>
    Private Sub ClickNext(ByVal times As Integer)
        For n As Integer = 1 To times
            Wizard.NextButton.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub NextGoesFromTheWelcomePageThroughThePagesToFinish()
        ' A current page of Nothing is the welcome page before the first Next and the finish page
        ' after the last.
        Assert.Null(Wizard.CurrentPage)
        For Each p As WizardPage In Page
            ClickNext(1)
            Assert.Same(p, Wizard.CurrentPage)
            Assert.True(p.Visible)
        Next
        ClickNext(1)
        Assert.Null(Wizard.CurrentPage)
        ' On the finish page the Next button reads Finish, with its access key marked by the
        ' ampersand.
        Assert.Equal("&Finish", Wizard.NextButton.Text)
    End Sub

    <Fact>
    Public Sub ValidatePageKeepsThePageOrSendsNextWhereItSays()
        ClickNext(1)
        ' Valid set to False keeps the wizard on Page(0).
        Validate = Sub(e) e.Valid = False
        ClickNext(1)
        Assert.Same(Page(0), Wizard.CurrentPage)
        ' NextPage is 1-based: 3 sends Next from Page(0) to Page(2), skipping Page(1).
        Validate = Sub(e) e.NextPage = 3
        ClickNext(1)
        Assert.Same(Page(2), Wizard.CurrentPage)
        ' NextPage 5, past the three pages, makes AdvancePage throw ArgumentException.
        Validate = Sub(e) e.NextPage = 5
        Assert.Throws(Of ArgumentException)(Sub() Wizard.AdvancePage())
    End Sub

    <Fact>
    Public Sub BeforePageDisplayedCancelsOrDisablesTheButtons()
        ' Cancel on the first page keeps the welcome page.
        BeforeDisplay = Sub(e) e.Cancel = True
        ClickNext(1)
        Assert.Null(Wizard.CurrentPage)
        BeforeDisplay = Sub(e)
                            e.DisableBack = True
                            e.DisableNext = True
                        End Sub
        ' The Disable flags turn off Back and Next on the page that is then shown.
        ClickNext(1)
        Assert.Same(Page(0), Wizard.CurrentPage)
        Assert.False(Wizard.BackButton.Enabled)
        Assert.False(Wizard.NextButton.Enabled)
        ' A cancel after ValidatePage sent Next further on stays on the page Next was clicked on.
        Validate = Sub(e) e.NextPage = 3
        BeforeDisplay = Sub(e) e.Cancel = True
        ' AdvancePage goes through ValidatePage and BeforePageDisplayed just as a Next click does.
        Wizard.AdvancePage()
        Assert.Same(Page(0), Wizard.CurrentPage)
    End Sub

    <Fact>
    Public Sub BackGoesBackStepsPagesAndIsClampedFromTheFinishPage()
        ' BackSteps set when Page(2) is shown makes Back from it go two pages, to Page(0).
        AfterDisplay = Sub(e) If e.Page Is Page(2) Then e.BackSteps = 2
        ClickNext(3)
        Wizard.BackButton.PerformClick()
        Assert.Same(Page(0), Wizard.CurrentPage)
        ' From the finish page, BackSteps 1 returns to the last page, Page(2).
        Summary = Sub(e) e.BackSteps = 1
        ClickNext(3)
        Wizard.BackButton.PerformClick()
        Assert.Same(Page(2), Wizard.CurrentPage)
        ' From Page(2), one Next reaches the finish page; 10 steps back is more than there are, so
        ' Back stops at the welcome page, where it is disabled.
        Summary = Sub(e) e.BackSteps = 10
        ClickNext(1)
        Wizard.BackButton.PerformClick()
        Assert.Null(Wizard.CurrentPage)
        Assert.False(Wizard.BackButton.Enabled)
    End Sub

    ''' <summary>How many pixels of the summary's place on the finish page are not white.</summary>
    Private Function Inked(ByVal area As Rectangle) As Integer
        ' Draws the whole wizard into a bitmap and counts non-white pixels inside the area; Inked
        ' is the function's own return variable, starting at 0.
        Dim shot As New Bitmap(Wizard.Width, Wizard.Height)
        Wizard.DrawToBitmap(shot, New Rectangle(Point.Empty, Wizard.Size))
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                If shot.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then Inked += 1
            Next
        Next
    End Function

    <Fact>
    Public Sub TheFinishPageDrawsTheSummaryIntroductionAndRows()
        ' Pixel rectangles for the introduction line and the rows below it, for a wizard of the
        ' size set in New.
        Dim introduction As New Rectangle(172, 115, 315, 25)
        Dim rows As New Rectangle(172, 140, 315, 150)
        ClickNext(4)
        ' With no summary set, both areas stay blank.
        Assert.Equal(0, Inked(introduction))
        Assert.Equal(0, Inked(rows))
        ' Back and then Next again raises BeforeSummaryPageDisplayed anew, so the hook set in
        ' between takes effect.
        Wizard.BackButton.PerformClick()
        Summary = Sub(e)
                      e.NameValueIntroduction = "These will be built:"
                      e.NameValues("Target") = "build.sql"
                      e.NameValues("Tables") = "2"
                  End Sub
        ClickNext(1)
        Assert.NotEqual(0, Inked(introduction))
        Assert.NotEqual(0, Inked(rows))
    End Sub

    <Fact>
    Public Sub CancelAndFinishCloseTheFormOrRaiseTheirEvents()
        ' With CloseForm at its default, Cancel and Finish end through the form's DialogResult and
        ' raise neither event.
        Wizard.CancelButton.PerformClick()
        Assert.Equal(DialogResult.Cancel, Form.DialogResult)
        Form.Show()
        ClickNext(4)
        Wizard.NextButton.PerformClick()
        Assert.Equal(DialogResult.OK, Form.DialogResult)
        Assert.Equal(0, Finished + Cancelled)

        Form.Show()
        ' With CloseForm off, the same buttons raise Finished and Cancelled and leave DialogResult
        ' at None.
        Wizard.CloseForm = False
        Form.DialogResult = DialogResult.None
        ' The wizard is still on the finish page, so this Next is Finish.
        Wizard.NextButton.PerformClick()
        Wizard.CancelButton.PerformClick()
        Assert.Equal(1, Finished)
        Assert.Equal(1, Cancelled)
        Assert.Equal(DialogResult.None, Form.DialogResult)
    End Sub

    <Fact>
    Public Sub JumpToPageAdvancePageAndEnableNextButton()
        ' Two AdvancePage calls from the welcome page reach Page(1).
        Wizard.AdvancePage()
        Wizard.AdvancePage()
        Assert.Same(Page(1), Wizard.CurrentPage)
        Assert.Throws(Of ArgumentException)(Sub() Wizard.JumpToPage(3))
        ' JumpToPage(1) shows Page(0), so the number counts from 1.
        Wizard.JumpToPage(1)
        Assert.Same(Page(0), Wizard.CurrentPage)
        Wizard.EnableNextButton(False)
        Assert.False(Wizard.NextButton.Enabled)
        Wizard.EnableNextButton(True)
        Wizard.AdvancePage()
        Wizard.AdvancePage()
        Wizard.AdvancePage()
        ' On the finish page, EnableNextButton(False) leaves the Finish button enabled.
        Wizard.EnableNextButton(False)
        Assert.True(Wizard.NextButton.Enabled)
    End Sub

    <Fact>
    Public Sub ButtonTextsRelabelTheButtons()
        ' Back and Next get arrows added, "< " before and " >" after; Cancel and Finish show their
        ' text as set.
        Wizard.BackText = "Previous"
        Wizard.CancelText = "Stop"
        Wizard.FinishText = "Done"
        Wizard.NextText = "Forward"
        Assert.Equal("< Previous", Wizard.BackButton.Text)
        Assert.Equal("Stop", Wizard.CancelButton.Text)
        Assert.Equal("Forward >", Wizard.NextButton.Text)
        ClickNext(4)
        Assert.Equal("Done", Wizard.NextButton.Text)
        ' Setting FinishText on the finish page relabels the button at once, and setting NextText
        ' then leaves it as it is.
        Wizard.FinishText = "Build"
        Wizard.NextText = "On"
        Assert.Equal("Build", Wizard.NextButton.Text)
    End Sub

    <Fact>
    Public Sub BitmapsOfTheWrongSizeAreRefused()
        ' The welcome bitmap must be 164 by 313 and the banner 49 by 49; each size is refused for
        ' the other.
        Assert.Throws(Of ArgumentException)(Sub() Wizard.WelcomeBitmap = New Bitmap(49, 49))
        Assert.Throws(Of ArgumentException)(Sub() Wizard.BannerBitmap = New Bitmap(164, 313))
        Wizard.WelcomeBitmap = New Bitmap(164, 313)
        Wizard.BannerBitmap = New Bitmap(49, 49)
        Assert.Equal(49, Wizard.BannerBitmap.Width)
    End Sub

    <Fact>
    Public Sub ControlsTakeWizardPagesOnlyAndGiveUpAButton()
        ' Only WizardPages are taken as controls; a page added later goes to the end of the page
        ' order, so it is the fourth Next's page.
        Assert.Throws(Of ArgumentException)(Sub() Wizard.Controls.Add(New TextBox))
        Dim fourth As New WizardPage
        Wizard.Controls.Add(fourth)
        ClickNext(4)
        Assert.Same(fourth, Wizard.CurrentPage)
        ' The wizard's own buttons can still be removed from its controls.
        Wizard.Controls.Remove(Wizard.CancelButton)
        Assert.DoesNotContain(Wizard.CancelButton, Wizard.Controls.Cast(Of Control)())
    End Sub

    <Fact>
    Public Sub AtDesignTimeNextWithNoPagesKeepsTheWizardAndOnAddPageAddsAPage()
        Using surface As New DesignSurface(GetType(Form))
            Dim host As IDesignerHost = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim designed As Wizard = CType(host.CreateComponent(GetType(Wizard)), Wizard)
            CType(host.RootComponent, Form).Controls.Add(designed)
            ' A click on the drawn Next button, made with the handle, and No to another page.
            Assert.NotEqual(IntPtr.Zero, designed.Handle)
            ' A left click at 365,339, on the drawn Next button; OnMouseUp is protected, so it is
            ' called through reflection.
            Dim click As New MouseEventArgs(MouseButtons.Left, 1, 365, 339, 0)
            Assert.Equal({"Next Page"}, Answering(Sub() GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(designed, {click}),
                                                  Function(box) DialogResult.No))
            ' Answering No adds no page and leaves the wizard itself selected on the design
            ' surface.
            Assert.Same(designed, CType(host.GetService(GetType(ISelectionService)), ISelectionService).PrimarySelection)
            ' OnAddPage goes through the designer host, so each page also becomes a component of
            ' the container; the page just added, index 1, is the one shown.
            CType(host.GetDesigner(designed), WizardDesigner).OnAddPage(Nothing, Nothing)
            CType(host.GetDesigner(designed), WizardDesigner).OnAddPage(Nothing, Nothing)
            Dim added As WizardPage = designed.Pages.Item(1)
            Assert.Equal(2, designed.Pages.Count)
            Assert.Same(added, designed.CurrentPage)
            Assert.Contains(added, host.Container.Components.Cast(Of Object)())
        End Using
    End Sub

End Class
