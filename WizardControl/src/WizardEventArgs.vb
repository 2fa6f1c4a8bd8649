''' <summary>
''' AfterPageDisplayed: the page shown, and how many pages Back goes from it.
''' </summary>
Public Class WizardPageEventArgs
    Inherits EventArgs

    Public ReadOnly Page As WizardPage
    Public BackSteps As Integer = 1

    Public Sub New(ByVal Page As WizardPage)
        Me.Page = Page
    End Sub

End Class

''' <summary>
''' BeforePageDisplayed: a handler can keep the wizard where it is, or disable Back or Next on
''' the page about to be shown.
''' </summary>
Public Class WizardPageDisplayedEventArgs
    Inherits EventArgs

    Public ReadOnly Page As WizardPage
    Public Cancel As Boolean
    Public DisableBack As Boolean
    Public DisableNext As Boolean

    Public Sub New(ByVal Page As WizardPage)
        Me.Page = Page
    End Sub

End Class

''' <summary>
''' ValidatePage: a handler can refuse to leave the page, or choose the 1-based page Next goes to.
''' </summary>
Public Class WizardPageValidateEventArgs
    Inherits EventArgs

    Public ReadOnly Page As WizardPage
    Public Valid As Boolean = True
    Public NextPage As Integer

    Public Sub New(ByVal Page As WizardPage, ByVal NextPage As Integer)
        Me.Page = Page
        Me.NextPage = NextPage
    End Sub

End Class

''' <summary>
''' BeforeSummaryPageDisplayed: the name/value rows the finish page draws under its introduction,
''' and how many pages Back goes from the finish page.
''' </summary>
Public Class WizardPageSummaryEventArgs
    Inherits EventArgs

    Public ReadOnly NameValues As New Hashtable
    Public NameValueIntroduction As String
    Public BackSteps As Integer = 1

End Class
