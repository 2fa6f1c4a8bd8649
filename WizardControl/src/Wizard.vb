Imports System.ComponentModel
Imports System.ComponentModel.Design

<DefaultEvent("ValidatePage"), Designer(GetType(WizardDesigner))> _
Public Class Wizard

#Region " Constructor "

    Public Sub New()

        InitializeComponent()
        Me.Initialize()

    End Sub

#End Region

#Region " Declarations "

    Public Event AfterPageDisplayed(ByVal sender As Object, ByVal e As WizardPageEventArgs)
    Public Event BeforePageDisplayed(ByVal sender As Object, ByVal e As WizardPageDisplayedEventArgs)
    Public Event ValidatePage(ByVal sender As Object, ByVal e As WizardPageValidateEventArgs)
    Public Event BeforeSummaryPageDisplayed(ByVal sender As Object, ByVal e As WizardPageSummaryEventArgs)
    Public Event Finished(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Cancelled(ByVal sender As Object, ByVal e As EventArgs)

    Private _Pages As WizardPageCollection
    ''' <summary>
    ''' Page index state: -1 is the welcome page, 0 to Pages.Count-1 are step pages, and Pages.Count
    ''' is the finish/summary page. Painting, button labels and navigation all depend on this range.
    ''' </summary>
    Friend intSelectedPage As Integer = -1
    Private _strTitle As String = "Sample"
    Private summaryArgs As WizardPageSummaryEventArgs
    Private afterPageArgs As WizardPageEventArgs
    Private _CloseForm As Boolean = True
    Private HeadingStringFormat As Drawing.StringFormat
    Private DescriptionStringFormat As Drawing.StringFormat
    Private _imgBannerBitmap As Drawing.Image = Nothing
    Private _imgWelcomeBitmap As Drawing.Image = Nothing
    Private _strWelcomeText As String = "Replace this text with an introductory message for the wizard."

    ' These settings are given defaults so when the control
    ' is resized in design mode they are rendered
    ' properly without the designer doing unnecessary serialization
    ' Note they are hidden from the design time property browser
    Private _BackText As String = "&Back"
    Private _NextText As String = "&Next"
    Private _FinishText As String = "&Finish"
    Private _CancelText As String = "&Cancel"

    ''' <summary>
    ''' "&lt;data&gt;" is replaced with Title when drawn. FinishCloseText is drawn without
    ''' replacement.
    ''' </summary>
    Public WelcomeHeadingText As String = "Welcome to the <data> Wizard"
    Public FinishHeadingText As String = "Completing the <data> Wizard"
    Public FinishSuccessText As String = "You have successfully completed the <data> Wizard."
    Public FinishCloseText As String = "To close this wizard, click Finish."

#End Region

    ''' <summary>
    ''' Returning False keeps the designer from writing these texts to form code, so the defaults
    ''' above apply unless code sets them.
    ''' </summary>
    Private Function ShouldSerializeBackText() As Boolean
        Return False
    End Function

    Private Function ShouldSerializeCancelText() As Boolean
        Return False
    End Function

    Private Function ShouldSerializeFinishText() As Boolean
        Return False
    End Function

    Private Function ShouldSerializeNextText() As Boolean
        Return False
    End Function

#Region " Properties "

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CurrentPage() As WizardPage
        Get
            ' Returns Nothing on the welcome and summary pages.
            If intSelectedPage >= 0 And intSelectedPage < Me.Pages.Count Then
                Return Me.Pages.Item(intSelectedPage)
            Else
                Return Nothing
            End If

        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property BackText() As String
        Get
            Return _BackText
        End Get
        Set(ByVal Value As String)
            _BackText = Value
            If Not btnBack Is Nothing Then btnBack.Text = "< " & _BackText
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property CancelText() As String
        Get
            Return _CancelText
        End Get
        Set(ByVal Value As String)
            _CancelText = Value
            If Not btnCancel Is Nothing Then btnCancel.Text = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property FinishText() As String
        Get
            Return _FinishText
        End Get
        Set(ByVal Value As String)
            If Not btnNext Is Nothing Then
                ' Compare against the old _FinishText before storing the new one. Otherwise a
                ' button showing Finish would keep the stale label and no longer be recognised as
                ' Finish.
                If btnNext.Text = _FinishText Then btnNext.Text = Value
            End If
            _FinishText = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property NextText() As String
        Get
            Return _NextText
        End Get
        Set(ByVal Value As String)
            If Not btnNext Is Nothing Then
                ' Same ordering as FinishText: the " >" suffix must match the old _NextText before
                ' it is replaced.
                If btnNext.Text = _NextText & " >" Then btnNext.Text = Value & " >"
            End If
            _NextText = Value
        End Set
    End Property

    <DefaultValue(True), Category("Wizard"), Description("If True, the wizard applies either a DialogResult.Ok or DialogResult.Cancel to the form automatically.")> _
    Public Property CloseForm() As Boolean
        Get
            Return _CloseForm
        End Get
        Set(ByVal Value As Boolean)
            _CloseForm = Value
        End Set
    End Property

    <Category("Wizard"), Description("The text that appears as an introduction to the wizard on the welcome page.")> _
    Public Property WelcomeText() As String
        Get
            Return _strWelcomeText
        End Get
        Set(ByVal Value As String)
            _strWelcomeText = Value
            ' Welcome text is drawn only on the welcome page, so repaint only there.
            If intSelectedPage = -1 Then Invalidate()
        End Set
    End Property

    Public Sub EnableNextButton(ByVal Enabled As Boolean)
        ' Only acts while the button shows Next, so the Finish button can't be toggled through
        ' this method. Needs the handle created, since btnNext is built in OnHandleCreated.
        If btnNext.Text = _NextText & " >" Then
            btnNext.Enabled = Enabled
        End If
    End Sub

    <DefaultValue("Sample"), Category("Wizard"), Description("The Title of the wizard.")> _
    Public Property Title() As String
        Get
            Return _strTitle
        End Get
        Set(ByVal Value As String)
            _strTitle = Value
            ' Title appears only on the welcome and finish pages.
            If intSelectedPage = -1 Or intSelectedPage = Me.Pages.Count Then Me.Invalidate()
        End Set
    End Property

    <Category("Wizard"), Description("The 164 x 313 pixel image to display in the welcome page.")> _
    Public Property WelcomeBitmap() As Drawing.Image
        Get
            Return _imgWelcomeBitmap
        End Get
        Set(ByVal Value As Drawing.Image)
            If Not Value Is Nothing Then
                ' Must be exactly 164 x 313, the left panel of the welcome and finish pages.
                ' Nothing clears the image.
                If Value.Width <> 164 Or Value.Height <> 313 Then
                    Throw New ArgumentException("Bitmap must be 164 x 313 pixels.")
                Else
                    _imgWelcomeBitmap = Value
                    If intSelectedPage = -1 Then Invalidate()
                End If
            Else
                _imgWelcomeBitmap = Value
            End If
        End Set
    End Property

    <Category("Wizard"), Description("The 49 x 49 pixel image to display in the banners on wizard pages.")> _
    Public Property BannerBitmap() As Drawing.Image
        Get
            Return _imgBannerBitmap
        End Get
        Set(ByVal Value As Drawing.Image)
            If Not Value Is Nothing Then
                ' Must be exactly 49 x 49, the banner square at (443, 5) on step pages.
                If Value.Width <> 49 Or Value.Height <> 49 Then
                    Throw New ArgumentException("Bitmap must be 49 x 49 pixels.")
                Else
                    _imgBannerBitmap = Value
                    Me.Invalidate()
                End If
            Else
                _imgBannerBitmap = Value
            End If
        End Set
    End Property

#End Region

#Region " Intialization "

    Private Sub Initialize()

        ' Double buffering with all painting in WM_PAINT avoids flicker from the full-client
        ' redraws.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)

        ' The step heading is drawn on one line in a 14 px high box.
        HeadingStringFormat = New StringFormat(StringFormatFlags.NoWrap)
        DescriptionStringFormat = New StringFormat

        _Pages = New WizardPageCollection(Me)

    End Sub

#End Region

    Private Function ShouldSerializeControls() As Boolean
        Return False

    End Function


#Region " Private Methods "

    Private Sub Wizard_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Size is forced to 497 x 360 because every drawing rectangle and button position is a
        ' fixed pixel coordinate.
        Me.Size = New System.Drawing.Size(497, 360)
    End Sub


    Private Sub DrawIntroOutro(ByVal g As Graphics)
        Dim TextBounds As Rectangle = Me.ClientRectangle
        Dim HeadingFont As Font

        ' Draw the outer background
        ' and the welcome image
        TextBounds.Height = 313
        g.FillRectangle(Brushes.White, TextBounds)
        TextBounds = New Rectangle(0, 0, 164, 313)
        Dim back As Brush = New SolidBrush(Color.FromArgb(0, 0, 64))
        g.FillRectangle(back, TextBounds)
        back.Dispose()

        If Not _imgWelcomeBitmap Is Nothing Then g.DrawImage(_imgWelcomeBitmap, TextBounds)

        If intSelectedPage = -1 Then

            ' We are on the welcome page
            HeadingFont = New Font("Verdana", 12, FontStyle.Bold)
            TextBounds = New Rectangle(172, 14, 315, 58)
            g.DrawString(WelcomeHeadingText.Replace("<data>", _strTitle), HeadingFont, Brushes.Black, TextBounds, DescriptionStringFormat)

            TextBounds = New Rectangle(172, 78, 315, 223)
            g.DrawString(_strWelcomeText, Me.Font, Brushes.Black, TextBounds, DescriptionStringFormat)

        Else

            ' We are on the finish page
            HeadingFont = New Font("Verdana", 12, FontStyle.Bold)
            TextBounds = New Rectangle(172, 14, 315, 58)
            g.DrawString(FinishHeadingText.Replace("<data>", _strTitle), HeadingFont, Brushes.Black, TextBounds, DescriptionStringFormat)

            TextBounds = New Rectangle(172, 78, 315, 32)
            g.DrawString(FinishSuccessText.Replace("<data>", _strTitle), Me.Font, Brushes.Black, TextBounds, DescriptionStringFormat)

            TextBounds = New Rectangle(172, Me.ClientRectangle.Height - 70, 301, 16)
            g.DrawString(FinishCloseText, Me.Font, Brushes.Black, TextBounds, DescriptionStringFormat)

            ' The introduction and the name/value list are drawn only when the handler added at
            ' least one entry.
            If Me.summaryArgs.NameValues.Count <> 0 Then

                TextBounds = New Rectangle(172, 115, 315, 32)
                g.DrawString(summaryArgs.NameValueIntroduction, Me.Font, Brushes.Black, TextBounds, DescriptionStringFormat)

                DrawSummaryText(g)

            End If

        End If

        HeadingFont.Dispose()

    End Sub

    Private Sub DrawSummaryText(ByVal g As Graphics)
        Dim myRegion As Region = g.Clip
        ' Rows past the clip are cut off. At the fixed 360 px height the clip is 315 x 190
        ' starting at y 140.
        g.Clip = New Region(New Rectangle(172, 140, 315, Me.ClientRectangle.Height - 170))
        Dim width As Integer
        Dim lineHeight As Integer
        Dim maxWidth As Integer = 0
        Dim dic As IDictionaryEnumerator = summaryArgs.NameValues.GetEnumerator()
        While dic.MoveNext()
            ' calculate the max width required to display name and values
            width = Convert.ToInt32(g.MeasureString(DirectCast(dic.Key, String) & ":", Me.Font, New SizeF(100, 20)).Width)
            If (width > maxWidth) Then
                maxWidth = width
            End If
        End While

        lineHeight = Convert.ToInt32(g.MeasureString("|", Me.Font, New SizeF(100, 100)).Height)
        Dim currentY As Integer = 140
        dic = summaryArgs.NameValues.GetEnumerator()
        While dic.MoveNext()
            g.DrawString(DirectCast(dic.Key, String) & ":", Me.Font, Brushes.Black, 172, currentY)
            ' Keys and values are cast with DirectCast, so non-String entries throw
            ' InvalidCastException.
            g.DrawString(DirectCast(dic.Value, String), Me.Font, Brushes.Black, 172 + maxWidth + 5, currentY)
            ' Row step is one measured text line plus 2 px.
            currentY += lineHeight + 2
        End While
        ' Restore the caller's clip so later drawing is not confined to the summary area.
        g.Clip = myRegion
    End Sub

#End Region

#Region " Internal Methods "

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        ' Area below the 313/314 border lines; 46 px high at the fixed size.
        Dim TextBounds As Rectangle = New Rectangle(0, 314, Me.ClientRectangle.Width, Me.ClientRectangle.Height - 314)

        ' Draw the background below the lower
        ' border of the wizard
        e.Graphics.FillRectangle(SystemBrushes.Control, TextBounds)

        ' Draw the lower border of the Wizard
        e.Graphics.DrawLine(SystemPens.ControlDark, 0, 313, Me.ClientRectangle.Width, 313)
        e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, 314, Me.ClientRectangle.Width, 314)

        If (Me.DesignMode) Then
            ' In design mode, emulate the appearance of
            ' the Back and Next buttons
            Dim Font As New Font(Me.Font, FontStyle.Underline)
            Dim sf As New StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString("< Back", Font, Brushes.Blue, btnBack.Bounds, sf)
            e.Graphics.DrawString("Next >", Font, Brushes.Blue, btnNext.Bounds, sf)
            Font.Dispose()
            sf.Dispose()
        End If

        If intSelectedPage = -1 Or intSelectedPage = Me.Pages.Count Then
            ' We are either displaying the welcome page
            ' or the finish page
            Me.DrawIntroOutro(e.Graphics)

        ElseIf intSelectedPage > -1 And intSelectedPage < Me.Pages.Count Then
            ' We are displaying a wizard page

            Dim HeadingFont As New Font(Me.Font, FontStyle.Bold)
            Dim page As WizardPage = Pages.Item(intSelectedPage)

            TextBounds = Me.ClientRectangle
            TextBounds.Height = 58
            e.Graphics.FillRectangle(Brushes.White, TextBounds)

            ' draw the lower border of the wizard page heading
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, 58, Me.ClientRectangle.Width, 58)
            e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, 59, Me.ClientRectangle.Width, 59)

            ' The heading
            TextBounds = New Rectangle(21, 9, 420, 14)
            e.Graphics.DrawString(page.Heading, HeadingFont, Brushes.Black, TextBounds, HeadingStringFormat)

            ' The description
            TextBounds = New Rectangle(43, 24, 398, 30)
            e.Graphics.DrawString(page.Description, Me.Font, Brushes.Black, TextBounds, DescriptionStringFormat)

            ' The banner image
            TextBounds = New Rectangle(443, 5, 49, 49)
            e.Graphics.FillRectangle(Brushes.Navy, TextBounds)
            If Not _imgBannerBitmap Is Nothing Then e.Graphics.DrawImage(_imgBannerBitmap, TextBounds)

            If Me.DesignMode Then
                Dim sf As New StringFormat
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                TextBounds = Me.btnNext.Bounds
                TextBounds.X = Me.btnNext.Right + 5
                TextBounds.Width = Me.ClientRectangle.Width - Me.btnNext.Right - 5
                ' Shows the 1-based page number, design mode only.
                e.Graphics.DrawString("Page " & (intSelectedPage + 1).ToString & " of " & Me.Pages.Count.ToString, _
                       Me.Font, Brushes.Black, TextBounds, sf)
                sf.Dispose()
            End If

            HeadingFont.Dispose()

        ElseIf intSelectedPage = Me.Pages.Count Then

        End If

    End Sub

    ' This is called when a new WizardPage is added
    ' to the Wizard.Pages PageCollection
    ' Note that Page.Wizard may be the same, if the
    ' Page has simply been moved to a new position
    ' in the PageCollection
    Friend Sub PageAdded(ByVal Page As WizardPage)
        ' Add the page to the wizard control
        ' We need to do this becuase we override CreateControlsInstance
        If Not Me.Controls.Contains(Page) Then
            Me.Controls.Add(Page)
        End If

        ' Set the default size and position
        Page.Location = New Point(21, 71)
        Page.Size = New Size(456, 230)

        ' Pages start hidden; UpdatePage shows only the selected one.
        Page.Visible = False
        Page.Wizard = Me

    End Sub

    ' Called when a WizardPage is removed from the PageCollection
    Friend Sub PageRemoved(ByVal Page As WizardPage, ByVal OldIndex As Integer)
        If Me.Controls.Contains(Page) Then
            ' Remove the page from the WizardControl control
            Me.Controls.Remove(Page)
        End If

        ' Make sure we don't have an index that is out of bounds
        If intSelectedPage > Pages.Count - 1 Then
            intSelectedPage = Pages.Count - 1
        End If

        ' Update the current page
        UpdatePage()

        Page.Wizard = Nothing

    End Sub

    ' Sets up the Wizard control to display a specific
    ' page
    Friend Sub UpdatePage()


        ' Don't trigger if the wizard control isn't ready yet
        If Not Me.IsHandleCreated Then Return

        ' Make sure that pages are visible only when
        ' intSelectedPage tells us to show them
        Dim page As WizardPage
        For Each page In Pages
            If Pages.IndexOf(page) <> intSelectedPage Then
                page.Visible = False
            End If
        Next

        ' If we are currently displaying a page, make sure
        ' that page is visible
        If intSelectedPage <> -1 And intSelectedPage <> Pages.Count Then
            Pages.Item(intSelectedPage).Visible = True
        End If

        Me.Invalidate()

        ' The first page, so no backwards navigation
        If intSelectedPage = -1 Then btnBack.Enabled = False

        ' Arrange the back and next buttons
        If intSelectedPage = Pages.Count And Pages.Count <> 0 Then
            btnNext.Text = _FinishText
        Else
            btnNext.Text = _NextText & " >"
        End If

        ' With no pages Next stays disabled, so the wizard cannot leave the welcome page.
        If Pages.Count = 0 Then '3-11-09 fix B1720485
            btnNext.Enabled = False
        End If

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' On the summary page the index equals Pages.Count and summaryArgs.BackSteps decides where
        ' Back lands. The result is clamped to -1..Count-1. With 5 pages and BackSteps 1: 5-1=4,
        ' +1=5, stays 5, -1=4, the last step page. BackSteps 10 gives 5-10+1=-4, clamped to 0,
        ' -1=-1, the welcome page. BackSteps 0 acts like 1.
        If intSelectedPage = Pages.Count Then ' we are around summary page
            ' dec page by pageBackSteps of summary event args
            intSelectedPage -= summaryArgs.BackSteps
            ' max page can be count of pages
            intSelectedPage += 1
            If intSelectedPage < 0 Then intSelectedPage = 0
            If intSelectedPage > Pages.Count Then intSelectedPage = Pages.Count
            intSelectedPage -= 1
        Else
            ' navigate based on afterPageArgs.BackSteps
            intSelectedPage -= afterPageArgs.BackSteps
        End If

        ' go back to welcome page
        If (intSelectedPage < -1) Then
            intSelectedPage = -1
        End If

        ' Going back always re-enables Next and raises only AfterPageDisplayed. ValidatePage and
        ' BeforePageDisplayed fire only when moving forward.
        btnNext.Enabled = True

        UpdatePage()
        If (intSelectedPage > -1) Then
            'autofire AfterPageDisplayed
            afterPageArgs = New WizardPageEventArgs(Pages.Item(intSelectedPage))
            RaiseEvent AfterPageDisplayed(Me, afterPageArgs)
        End If

    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        ' Finish is recognised only by the button's label. That is why the FinishText and NextText
        ' setters relabel the button only when it currently shows their old text.
        If btnNext.Text = _FinishText Then

            ' If the last page was reached, set the form's
            ' DialogResult property to "OK" automatically
            If _CloseForm And Not Me.ParentForm Is Nothing Then
                Me.ParentForm.DialogResult = Windows.Forms.DialogResult.OK
                Return
            End If

            ' Fire the Finished event
            RaiseEvent Finished(Me, System.EventArgs.Empty)

            Return
        End If

        ' Moving to next page
        Dim PageDisplayedEventArgs As WizardPageDisplayedEventArgs
        Dim PreviousPage As Integer = intSelectedPage
        ' The welcome page raises no ValidatePage; it always moves to index 0, or to the summary
        ' page when there are no pages.
        If intSelectedPage <> -1 Then
            ' fire validation event
            Dim ValidateEventArgs As New WizardPageValidateEventArgs(Pages.Item(intSelectedPage), intSelectedPage + 2)
            RaiseEvent ValidatePage(Me, ValidateEventArgs)
            ' if vaidation failed return
            If Not ValidateEventArgs.Valid Then Return
            ' set the selected index from eventarg specified page
            If ValidateEventArgs.NextPage < 1 Or ValidateEventArgs.NextPage > (Pages.Count + 1) Then
                Throw New ArgumentException("Page is out of bounds.")
            Else
                intSelectedPage = ValidateEventArgs.NextPage - 1
            End If
        Else
            ' if invalid or nocurrent page, increment selected page by one
            intSelectedPage += 1
        End If

        ' Fire the BeforePageDisplayed Event (and escape when a condition occurs)
        If intSelectedPage < Pages.Count Then
            PageDisplayedEventArgs = New WizardPageDisplayedEventArgs(Pages.Item(intSelectedPage))
            RaiseEvent BeforePageDisplayed(Me, PageDisplayedEventArgs)

            ' When the cancel property is set to true, stop the
            ' navigation process and stay on the page Next was clicked on
            If PageDisplayedEventArgs.Cancel Then
                intSelectedPage = PreviousPage
                Return
            End If

            ' Before the last button move is approved
            ' make sure to update the summary page information
        Else
            ' summaryArgs is assigned here before the index reaches Pages.Count. DrawIntroOutro
            ' and btnBack_Click read it only on the summary page.
            summaryArgs = New WizardPageSummaryEventArgs()

            RaiseEvent BeforeSummaryPageDisplayed(Me, summaryArgs)

        End If

        ' If we have not stopped the PageDisplayed event
        ' do a final check that the user hasn't disabled
        ' the next or back buttons
        btnBack.Enabled = True
        btnNext.Enabled = True

        UpdatePage()

        ' If next and back disabled onPageDisplay
        If intSelectedPage < Pages.Count Then
            ' PageDisplayedEventArgs is assigned only under this same condition above, so it is
            ' set whenever it is read here.
            If PageDisplayedEventArgs.DisableBack = True Then btnBack.Enabled = False

            If PageDisplayedEventArgs.DisableNext = True Then btnNext.Enabled = False
        End If
        'fire AfterPageDisplayed
        If (intSelectedPage < Pages.Count) Then
            ' The BackSteps of these args are read by the next Back click on this page.
            afterPageArgs = New WizardPageEventArgs(Pages.Item(intSelectedPage))
            RaiseEvent AfterPageDisplayed(Me, afterPageArgs)
        End If

    End Sub

    ''' <summary>
    ''' Runs the full Next logic, including validation and the Finish handling. The EventArgs are
    ''' not read.
    ''' </summary>
    Public Sub AdvancePage()

        ' Advance the wizard forwards by triggering btnNext_Click

        btnNext_Click(Me, Nothing)

    End Sub

    Public Sub JumpToPage(ByVal Page As Integer)
        ' Page is 1-based and limited to step pages.
        If Page < 1 Or Page > Pages.Count Then Throw New ArgumentException("Page out of range.")

        ' Only the current or an earlier page is allowed. No navigation events are raised.
        If Page - 1 > intSelectedPage Then Throw New ArgumentException("You can only jump to a page previous to the current page.")

        intSelectedPage = Page - 1

        UpdatePage()

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NextButton() As System.Windows.Forms.Button
        Get
            Return btnNext
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BackButton() As System.Windows.Forms.Button
        Get
            Return btnBack
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CancelButton() As System.Windows.Forms.Button
        Get
            Return btnCancel
        End Get
    End Property


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' Close the form if requested
        If _CloseForm And Not Me.ParentForm Is Nothing Then
            Me.ParentForm.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            ' Otherwise, fire the Cancelled event
            RaiseEvent Cancelled(Me, System.EventArgs.Empty)

        End If

    End Sub


    ' Adds the standard buttons when the Wizard control's handle is created
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)

        MyBase.OnHandleCreated(e)

        ' The buttons are made once: a handle made again, after a style change, keeps them.
        If btnBack Is Nothing Then
            btnBack = New Button
            btnBack.Location = New Point(253, 328)
            btnBack.Size = New System.Drawing.Size(75, 23)
            btnBack.FlatStyle = FlatStyle.System
            ' The "< " prefix is added to the label, not stored in _BackText.
            btnBack.Text = "< " & _BackText

            btnNext = New Button
            btnNext.Location = New Point(328, 328)
            btnNext.Size = New System.Drawing.Size(75, 23)
            btnNext.FlatStyle = FlatStyle.System
            btnNext.Text = _NextText & " >"

            btnCancel = New Button
            btnCancel.Location = New Point(413, 328)
            btnCancel.Size = New System.Drawing.Size(75, 23)
            btnCancel.FlatStyle = FlatStyle.System
            btnCancel.Text = _CancelText

            If Not Me.DesignMode Then
                ' Add the buttons
                Me.Controls.AddRange(New Control() {btnBack, btnNext, btnCancel})
            End If
        End If

        ' Our Page property was assigned before this
        ' handle was created
        UpdatePage()

    End Sub


#End Region

#Region " Designer Support "

    Private Sub Wizard_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        If Me.DesignMode Then
            Dim WD As WizardDesigner
            Dim SS As ISelectionService = CType(Me.GetService(GetType(ISelectionService)), ISelectionService)
            Dim DH As IDesignerHost = CType(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim Selection As ArrayList = New ArrayList


            If btnBack.Bounds.Contains(e.X, e.Y) Then

                ' A click on the emulated Back button in the
                ' taskbar in design mode
                If intSelectedPage > -1 Then
                    ' A click on the back button is like
                    ' a click on the actual button
                    intSelectedPage -= 1

                    ' Select the appropriate page in the forms
                    ' designer
                    UpdatePage()
                    ' Back from the first page selects the wizard itself, matching the welcome
                    ' page.
                    If intSelectedPage = -1 Then
                        Selection.Add(Me)
                    Else
                        Selection.Add(Pages.Item(intSelectedPage))
                    End If
                Else
                    Selection.Add(Me)
                End If


            ElseIf btnNext.Bounds.Contains(e.X, e.Y) Then

                ' A click on the emulated Next button in the
                ' taskbar in design mode
                If intSelectedPage < Pages.Count - 1 Then

                    ' Design-time Next stops at the last step page and never reaches the summary
                    ' page.
                    intSelectedPage += 1
                    UpdatePage()
                    Selection.Add(Pages.Item(intSelectedPage))

                Else

                    ' Add a page if the user clicks Next
                    ' and the selected page is the last page
                    If MessageBox.Show("Would you like to add another page?", _
                            "Next Page", MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Question) = DialogResult.Yes Then

                        WD = CType(DH.GetDesigner(Me), WizardDesigner)
                        WD.OnAddPage(Nothing, Nothing)

                        'Select the new page
                        Selection.Add(Pages.Item(intSelectedPage))

                    ElseIf intSelectedPage = -1 Then
                        ' With no pages the welcome page stands, as the wizard itself
                        Selection.Add(Me)
                    Else
                        Selection.Add(Pages.Item(intSelectedPage))
                    End If

                End If

            Else

                ' Click on the wizard control itself
                ' (not a Back or Next button)
                Selection.Add(Me)

            End If

            SS.SetSelectedComponents(Selection)


        End If

    End Sub

    Protected Overrides Function CreateControlsInstance() As System.Windows.Forms.Control.ControlCollection
        Return New WizardControlCollection(Me)
    End Function

    ' We need to give designer access to this property, because the control
    ' collection does not exist until the page is added to a container. 
    ' Unless this property is provided the Designer will have to create 
    ' another instance of Pages, rather than referring to an already
    ' existing page in the control collection.
    Friend ReadOnly Property Pages() As WizardPageCollection
        Get
            Return Me._Pages
        End Get
    End Property

#End Region

End Class
