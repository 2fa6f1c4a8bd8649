Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

''' <summary>
''' The wizard's designer. A click on the drawn Back and Next buttons goes through to the wizard,
''' whose MouseUp handler moves between pages, and asks for a new page after the last one.
''' </summary>
Friend Class WizardDesigner
    Inherits ParentControlDesigner

    Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean
        Dim Wizard As Wizard = CType(Control, Wizard)
        If Wizard.btnBack Is Nothing Then Return False
        point = Wizard.PointToClient(point)
        Return Wizard.btnBack.Bounds.Contains(point) OrElse Wizard.btnNext.Bounds.Contains(point)
    End Function

    ''' <summary>
    ''' Adds a page through the designer host, so that the form's designer code gets it, and shows it.
    ''' </summary>
    Public Sub OnAddPage(ByVal sender As Object, ByVal e As EventArgs)
        Dim Wizard As Wizard = CType(Control, Wizard)
        Dim Host As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
        Dim Controls As MemberDescriptor = TypeDescriptor.GetProperties(Wizard)("Controls")

        RaiseComponentChanging(Controls)
        Dim Page As WizardPage = CType(Host.CreateComponent(GetType(WizardPage)), WizardPage)
        Wizard.Controls.Add(Page)
        RaiseComponentChanged(Controls, Nothing, Nothing)

        Wizard.intSelectedPage = Wizard.Pages.IndexOf(Page)
        Wizard.UpdatePage()
    End Sub

End Class

''' <summary>
''' The page's designer: a parent designer, so that controls can be dropped on a page.
''' </summary>
Friend Class WizardPageDesigner
    Inherits ParentControlDesigner
End Class
