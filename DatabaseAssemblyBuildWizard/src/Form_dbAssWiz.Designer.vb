Partial Class Form_dbAssWiz
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    Friend WithEvents WizardPage_DataSource As WizardControl.WizardPage
    Friend WithEvents MenuItem_SelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents ComboBox_SchemaProvidors As System.Windows.Forms.ComboBox
    Friend WithEvents ContextMenu_DBItemList As System.Windows.Forms.ContextMenu
    Friend WithEvents Wizard_DBAssy As WizardControl.Wizard
    Friend WithEvents TextBox_Output As System.Windows.Forms.TextBox
    Friend WithEvents WizardPage_DBItems As WizardControl.WizardPage
    Friend WithEvents WizardPage_Target As WizardControl.WizardPage
    Friend WithEvents Button_SelectTarget As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_GotDotNet As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel_Divil As System.Windows.Forms.LinkLabel
    Friend WithEvents ImageList_DBItems As System.Windows.Forms.ImageList
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TreeView_DBItems As System.Windows.Forms.TreeView
    Friend WithEvents TextBox_ODBCConnection As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog_Target As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MenuItem_UnselectAll As System.Windows.Forms.MenuItem
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form_dbAssWiz))
        Me.Wizard_DBAssy = New WizardControl.Wizard
        Me.WizardPage_DataSource = New WizardControl.WizardPage
        Me.TextBox_ODBCConnection = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ComboBox_SchemaProvidors = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.WizardPage_DBItems = New WizardControl.WizardPage
        Me.TreeView_DBItems = New System.Windows.Forms.TreeView
        Me.ContextMenu_DBItemList = New System.Windows.Forms.ContextMenu
        Me.MenuItem_SelectAll = New System.Windows.Forms.MenuItem
        Me.MenuItem_UnselectAll = New System.Windows.Forms.MenuItem
        Me.ImageList_DBItems = New System.Windows.Forms.ImageList(Me.components)
        Me.WizardPage_Target = New WizardControl.WizardPage
        Me.Button_SelectTarget = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox_Output = New System.Windows.Forms.TextBox
        Me.LinkLabel_GotDotNet = New System.Windows.Forms.LinkLabel
        Me.LinkLabel_Divil = New System.Windows.Forms.LinkLabel
        Me.SaveFileDialog_Target = New System.Windows.Forms.SaveFileDialog
        Me.Wizard_DBAssy.SuspendLayout()
        Me.WizardPage_DataSource.SuspendLayout()
        Me.WizardPage_DBItems.SuspendLayout()
        Me.WizardPage_Target.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard_DBAssy
        '
        Me.Wizard_DBAssy.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.Wizard_DBAssy.BannerBitmap = Nothing
        Me.Wizard_DBAssy.CausesValidation = False
        Me.Wizard_DBAssy.CloseForm = False
        Me.Wizard_DBAssy.Controls.AddRange(New System.Windows.Forms.Control() {Me.WizardPage_DataSource, Me.WizardPage_DBItems, Me.WizardPage_Target})
        Me.Wizard_DBAssy.Name = "Wizard_DBAssy"
        Me.Wizard_DBAssy.Size = New System.Drawing.Size(497, 360)
        Me.Wizard_DBAssy.TabIndex = 0
        Me.Wizard_DBAssy.Title = "Databse Build"
        Me.Wizard_DBAssy.WelcomeBitmap = Nothing
        Me.Wizard_DBAssy.WelcomeText = "This tool allows you to package and deploy a database schema"
        '
        'WizardPage_DataSource
        '
        Me.WizardPage_DataSource.AccessibleDescription = "Select source database to build a release from"
        Me.WizardPage_DataSource.AccessibleName = "Source Database Panel"
        Me.WizardPage_DataSource.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBox_ODBCConnection, Me.Label2, Me.ComboBox_SchemaProvidors, Me.Label1})
        Me.WizardPage_DataSource.Description = "The database to be exported"
        Me.WizardPage_DataSource.Heading = "Data Source"
        Me.WizardPage_DataSource.Location = New System.Drawing.Point(21, 71)
        Me.WizardPage_DataSource.Name = "WizardPage_DataSource"
        Me.WizardPage_DataSource.Size = New System.Drawing.Size(456, 230)
        Me.WizardPage_DataSource.TabIndex = 0
        '
        'TextBox_ODBCConnection
        '
        Me.TextBox_ODBCConnection.Location = New System.Drawing.Point(56, 40)
        Me.TextBox_ODBCConnection.Name = "TextBox_ODBCConnection"
        Me.TextBox_ODBCConnection.Size = New System.Drawing.Size(360, 20)
        Me.TextBox_ODBCConnection.TabIndex = 7
        Me.TextBox_ODBCConnection.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "ODBC Connection string"
        '
        'ComboBox_SchemaProvidors
        '
        Me.ComboBox_SchemaProvidors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_SchemaProvidors.Enabled = False
        Me.ComboBox_SchemaProvidors.Location = New System.Drawing.Point(56, 104)
        Me.ComboBox_SchemaProvidors.Name = "ComboBox_SchemaProvidors"
        Me.ComboBox_SchemaProvidors.Size = New System.Drawing.Size(360, 21)
        Me.ComboBox_SchemaProvidors.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Data Schema Providor :"
        '
        'WizardPage_DBItems
        '
        Me.WizardPage_DBItems.AccessibleDescription = "Database schema items to build"
        Me.WizardPage_DBItems.AccessibleName = "Database items Panel"
        Me.WizardPage_DBItems.Controls.AddRange(New System.Windows.Forms.Control() {Me.TreeView_DBItems})
        Me.WizardPage_DBItems.Description = "Select the objects to package for export"
        Me.WizardPage_DBItems.Heading = "Database items"
        Me.WizardPage_DBItems.Location = New System.Drawing.Point(21, 71)
        Me.WizardPage_DBItems.Name = "WizardPage_DBItems"
        Me.WizardPage_DBItems.Size = New System.Drawing.Size(456, 230)
        Me.WizardPage_DBItems.TabIndex = 1
        '
        'TreeView_DBItems
        '
        Me.TreeView_DBItems.CheckBoxes = True
        Me.TreeView_DBItems.ContextMenu = Me.ContextMenu_DBItemList
        Me.TreeView_DBItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView_DBItems.FullRowSelect = True
        Me.TreeView_DBItems.ImageList = Me.ImageList_DBItems
        Me.TreeView_DBItems.Name = "TreeView_DBItems"
        Me.TreeView_DBItems.ShowRootLines = False
        Me.TreeView_DBItems.Size = New System.Drawing.Size(456, 230)
        Me.TreeView_DBItems.TabIndex = 1
        '
        'ContextMenu_DBItemList
        '
        Me.ContextMenu_DBItemList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem_SelectAll, Me.MenuItem_UnselectAll})
        '
        'MenuItem_SelectAll
        '
        Me.MenuItem_SelectAll.Index = 0
        Me.MenuItem_SelectAll.Text = "&Select All"
        '
        'MenuItem_UnselectAll
        '
        Me.MenuItem_UnselectAll.Index = 1
        Me.MenuItem_UnselectAll.Text = "&Unselect All"
        '
        'ImageList_DBItems
        '
        Me.ImageList_DBItems.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList_DBItems.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList_DBItems.ImageStream = CType(resources.GetObject("ImageList_DBItems.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList_DBItems.TransparentColor = System.Drawing.Color.Transparent
        '
        'WizardPage_Target
        '
        Me.WizardPage_Target.AccessibleDescription = "Database build target location"
        Me.WizardPage_Target.AccessibleName = "Build Target"
        Me.WizardPage_Target.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button_SelectTarget, Me.Label3, Me.TextBox_Output})
        Me.WizardPage_Target.Description = "Select the location to build the database installer files"
        Me.WizardPage_Target.Heading = "Target"
        Me.WizardPage_Target.Location = New System.Drawing.Point(21, 71)
        Me.WizardPage_Target.Name = "WizardPage_Target"
        Me.WizardPage_Target.Size = New System.Drawing.Size(456, 230)
        Me.WizardPage_Target.TabIndex = 2
        '
        'Button_SelectTarget
        '
        Me.Button_SelectTarget.AccessibleDescription = "Select the database build target location"
        Me.Button_SelectTarget.AccessibleName = "Database Build Location"
        Me.Button_SelectTarget.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.Button_SelectTarget.Location = New System.Drawing.Point(400, 40)
        Me.Button_SelectTarget.Name = "Button_SelectTarget"
        Me.Button_SelectTarget.Size = New System.Drawing.Size(32, 24)
        Me.Button_SelectTarget.TabIndex = 2
        Me.Button_SelectTarget.Text = ". . ."
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(24, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(264, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Target location to place the database build output"
        '
        'TextBox_Output
        '
        Me.TextBox_Output.Location = New System.Drawing.Point(24, 40)
        Me.TextBox_Output.Name = "TextBox_Output"
        Me.TextBox_Output.ReadOnly = True
        Me.TextBox_Output.Size = New System.Drawing.Size(368, 20)
        Me.TextBox_Output.TabIndex = 0
        Me.TextBox_Output.Text = "c:\temp\build"
        '
        'LinkLabel_GotDotNet
        '
        Me.LinkLabel_GotDotNet.CausesValidation = False
        Me.LinkLabel_GotDotNet.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel_GotDotNet.Location = New System.Drawing.Point(8, 320)
        Me.LinkLabel_GotDotNet.Name = "LinkLabel_GotDotNet"
        Me.LinkLabel_GotDotNet.Size = New System.Drawing.Size(144, 16)
        Me.LinkLabel_GotDotNet.TabIndex = 1
        Me.LinkLabel_GotDotNet.TabStop = True
        Me.LinkLabel_GotDotNet.Text = "Source on GotDotNet"
        '
        'LinkLabel_Divil
        '
        Me.LinkLabel_Divil.CausesValidation = False
        Me.LinkLabel_Divil.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel_Divil.Location = New System.Drawing.Point(8, 336)
        Me.LinkLabel_Divil.Name = "LinkLabel_Divil"
        Me.LinkLabel_Divil.Size = New System.Drawing.Size(144, 16)
        Me.LinkLabel_Divil.TabIndex = 2
        Me.LinkLabel_Divil.TabStop = True
        Me.LinkLabel_Divil.Text = "Portions (c) www.divil.co.uk"
        '
        'SaveFileDialog_Target
        '
        Me.SaveFileDialog_Target.CreatePrompt = True
        Me.SaveFileDialog_Target.DefaultExt = "sql"
        Me.SaveFileDialog_Target.FileName = "dbWiz.sql"
        Me.SaveFileDialog_Target.RestoreDirectory = True
        Me.SaveFileDialog_Target.Title = "Database Build Target"
        '
        'Form_dbAssWiz
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(496, 357)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LinkLabel_Divil, Me.LinkLabel_GotDotNet, Me.Wizard_DBAssy})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_dbAssWiz"
        Me.Text = "Database Build Tool"
        Me.Wizard_DBAssy.ResumeLayout(False)
        Me.WizardPage_DataSource.ResumeLayout(False)
        Me.WizardPage_DBItems.ResumeLayout(False)
        Me.WizardPage_Target.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

#Region "Dispose"
    ' Clean up any resources being used.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
