' Defines the page type a Wizard hosts and the list that tracks its pages. A WizardPage is a
' fixed-size container whose Heading and Description make the wizard repaint while it is the
' selected page. WizardPageCollection stores pages in order and reports each addition and removal
' to its Wizard through PageAdded and PageRemoved. WizardPageConverter lets the forms designer
' serialize a page as a call to its parameterless constructor.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Drawing2D
Imports System.Reflection

Friend Class WizardPageConverter
	Inherits TypeConverter

	Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destType As System.Type) As Boolean

		If destType Is GetType(InstanceDescriptor) Then Return True
		Return MyBase.CanConvertTo(context, destType)

	End Function

	Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As System.Type) As Object

		If destType Is GetType(InstanceDescriptor) Then

			' The page is described by its parameterless constructor with no arguments; isComplete
			' False tells the serializer that properties such as Heading must still be written
			' separately.
			Dim ci As ConstructorInfo = GetType(WizardPage).GetConstructor(Type.EmptyTypes)
			Return New InstanceDescriptor(ci, Nothing, False)

		Else

			Return MyBase.ConvertTo(context, culture, value, destType)

		End If

	End Function

End Class

<ToolboxItem(False), DesignerAttribute(GetType(WizardPageDesigner)), _
 TypeConverterAttribute(GetType(WizardPageConverter))> _
Public Class WizardPage
	Inherits ContainerControl

	''' <summary>
	''' Owning wizard, Nothing until assigned; both text setters check it before asking for a
	''' repaint.
	''' </summary>
	Friend Wizard As Wizard

	Private _strHeading As String = "Heading"
	Private _strDescription As String = "Sub Heading"

	Private components As System.ComponentModel.IContainer

	Public Sub New()

		MyBase.New()

		InitializeComponent()

		Me.Initialize()

	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)

		If (disposing) Then

			If Not (components Is Nothing) Then

				components.Dispose()

			End If

		End If

		MyBase.Dispose(disposing)

	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()

		components = New System.ComponentModel.Container()

	End Sub

	<Category("Wizard"), DefaultValue("Sub Heading"), _
	 Description("The description displayed in the wizard when this page is displayed.")> _
	Public Property Description() As String

		Get
			Return _strDescription
		End Get
		Set(ByVal Value As String)

			_strDescription = Value

			If Not Wizard Is Nothing Then

				' Only the selected page's text is on screen, so only then is a repaint needed; a
				' page not in Pages has index -1.
				If Wizard.intSelectedPage = Wizard.Pages.IndexOf(Me) Then Wizard.Invalidate()

			End If

		End Set

	End Property

	<Category("Wizard"), DefaultValue("Heading"), _
	 Description("The main heading displayed in the wizard when this page is displayed.")> _
	Public Property Heading() As String

		Get
			Return _strHeading
		End Get
		Set(ByVal Value As String)

			_strHeading = Value

			If Not Wizard Is Nothing Then

				If Wizard.intSelectedPage = Wizard.Pages.IndexOf(Me) Then Wizard.Invalidate()

			End If

		End Set

	End Property

	Private Sub Initialize()

		SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)

	End Sub

	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

		MyBase.OnPaint(e)

		If DesignMode Then
			Dim Pen As New Pen(SystemColors.ControlDark)

			Pen.DashStyle = Drawing2D.DashStyle.Dot
			Dim rctClient As Rectangle = ClientRectangle

			' DrawRectangle covers Width+1 by Height+1 pixels, so shrinking by one keeps the right
			' and bottom edges visible.
			rctClient.Width -= 1
			rctClient.Height -= 1

			e.Graphics.DrawRectangle(Pen, rctClient)
			e.Graphics.DrawLine(Pen, 21, 0, 21, ClientRectangle.Height)
			e.Graphics.DrawLine(Pen, ClientRectangle.Width - 21, 0, ClientRectangle.Width - 21, ClientRectangle.Height)

			Pen.Dispose()
		End If

	End Sub

	''' <summary>
	''' Docking is hidden and its setter ignores any value, so the page keeps its own placement.
	''' </summary>
	<Browsable(False)> _
	Public Overrides Property Dock() As DockStyle

		Get
			Return MyBase.Dock
		End Get
		Set(ByVal Value As DockStyle)
			' Do nothing
		End Set

	End Property

	<Browsable(False)> _
	Public Overrides Property Text() As String

		Get
			Return MyBase.Text
		End Get
		Set(ByVal Value As String)
			MyBase.Text = Value
		End Set

	End Property

	Private Sub WizardPage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

		' Every resize snaps the page back to 456 by 230, fixing its size whatever a caller sets.
		Me.Size = New Size(456, 230)

	End Sub

End Class

Public Class WizardPageCollection
	Inherits System.Collections.CollectionBase

	Private Wizard As Wizard

	Friend Sub New(ByVal Wizard As Wizard)

		Me.Wizard = Wizard

	End Sub

	Public Function Add(ByVal Page As WizardPage) As Integer

		Dim intIndex As Integer
		intIndex = List.Add(Page)

		Wizard.PageAdded(Page)

		Return intIndex
	End Function

	Default ReadOnly Property Item(ByVal Index As Integer) As WizardPage
		Get
			Return CType(List(Index), WizardPage)
		End Get
	End Property

	Public Sub Insert(ByVal Index As Integer, ByVal Page As WizardPage)

		List.Insert(Index, Page)

		Wizard.PageAdded(Page)

	End Sub

	Public Sub Remove(ByVal Page As WizardPage)

		Dim intIndex As Integer
		' The index is read before removal, since it is lost afterwards, and handed to
		' PageRemoved; for a page not in the list, List.Remove throws ArgumentException first.
		intIndex = List.IndexOf(Page)

		List.Remove(Page)

		Wizard.PageRemoved(Page, intIndex)

	End Sub

	Public Function Contains(ByVal Page As WizardPage) As Boolean
		Return List.Contains(Page)
	End Function

	Public Function IndexOf(ByVal Page As WizardPage) As Integer
		Return List.IndexOf(Page)
	End Function

End Class
