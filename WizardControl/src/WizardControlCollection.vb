' Keeps a Wizard's child controls and its Pages list in step: the three navigation buttons pass
' straight through, while any other control must be a WizardPage and is registered in Pages before
' joining the controls.
Imports System.Windows.Forms

Friend Class WizardControlCollection
	Inherits Control.ControlCollection

	Private Wizard As Wizard

	Public Sub New(ByVal Owner As Wizard)

		MyBase.New(Owner)

		Me.Wizard = Owner

	End Sub

	Public Overrides Sub Add(ByVal Value As Control)

		If Value Is Wizard.btnBack Or Value Is Wizard.btnNext Or Value Is Wizard.btnCancel Then

			MyBase.Add(Value)

		Else

			If Not TypeOf Value Is WizardPage Then Throw New ArgumentException("Control is not a WizardPage.")

			' The Contains check stops a page already in Pages from being added there twice.
			If Not Wizard.Pages.Contains(CType(Value, WizardPage)) Then
				Wizard.Pages.Add(CType(Value, WizardPage))
			End If
			MyBase.Add(Value)

		End If

	End Sub

	Public Overrides Sub Remove(ByVal Value As Control)

		' Removing a page also drops it from Pages, keeping both lists in step.
		MyBase.Remove(Value)

		If TypeOf Value Is WizardPage AndAlso Wizard.Pages.Contains(CType(Value, WizardPage)) Then

			Wizard.Pages.Remove(CType(Value, WizardPage))

		End If

	End Sub

End Class
