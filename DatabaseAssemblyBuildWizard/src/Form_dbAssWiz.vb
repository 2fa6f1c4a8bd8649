' Runs a wizard that reads a database's schema through a chosen schema provider, shows its objects
' in a tree with check boxes, and writes the DDL of the ticked objects to a file. The constructor
' fills the provider list. Entering a connection string enables that list, and picking a provider
' rebuilds the tree through RefreshDatabaseDefinition. ValidatePage controls moving between pages,
' and Finished hands the output path to GenerateSQLOutput. GenerateSQLOutput finds each category
' by its position in the tree, so it depends on RefreshDatabaseDefinition adding the categories in
' the same fixed order. Cancelling can save the entered settings to a file first.
#Region "Imports"
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml
Imports DataSchemaBase
Imports System.Runtime.Serialization.Formatters.Binary
#End Region


#Region "Form_dbAssWiz"
Public Class Form_dbAssWiz

#Region "Treeview images"
    ''' <summary>
    ''' Each value is an index into the tree view's image list, used for both the normal and the
    ''' selected image of a node.
    ''' </summary>
    Private Enum TreeviewImages
        Tables = 0
        Procs = 1
        Users = 2
        Views = 3
        UserGroups = 4
        Fields = 5
        Permissions = 6
    End Enum
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        For Each dsp As DataSchemaProvidor In InstalledDataSchemaProvidors.Values

            ' Only each provider's key is listed, and the combo's text is later used as the key to
            ' look the provider up again in InstalledDataSchemaProvidors.
            ComboBox_SchemaProvidors.Items.Add(dsp.Key)
        Next
    End Sub

#End Region

#Region "Linklabels - GotDotNet and Divil"
    ''' <summary>
    ''' Hands a fixed web address to Process.Start, which opens it with the system's default
    ''' handler.
    ''' </summary>
    Private Sub LinkLabel_GotDotNet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel_GotDotNet.Click
        Process.Start("http://www.gotdotnet.com/workspaces/workspace.aspx?id=d8d4211c-556b-41cf-8575-378f74dff558")
    End Sub

    ''' <summary>
    ''' Same as the link above, with a different fixed address.
    ''' </summary>
    Private Sub LinkLabel_Divil_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel_Divil.Click
        Process.Start("http://www.divil.co.uk/net/controls/wizardcontrol/")

    End Sub

#End Region

#Region "Get Database definition"
    ''' <summary>
    ''' Rebuilds the tree from the provider's schema, adding top-level categories in a fixed order:
    ''' Tables, Stored Procedures, Users, User Groups, Views. A category is added only if the
    ''' provider supports it. With no provider or no instance the tree is simply left empty. The
    ''' parameter is ByRef but is never reassigned here.
    ''' </summary>
    Private Sub RefreshDatabaseDefinition(ByRef SelectedSchemaProvidor As DataSchemaProvidor)

        ' Clearing first means switching providers never leaves nodes from the previous schema
        ' behind.
        TreeView_DBItems.Nodes.Clear()

        If (Not (SelectedSchemaProvidor) Is Nothing) Then
            Dim ds As DataSchemaBase.IDataSourceBase = SelectedSchemaProvidor.Instance
            If (Not ds Is Nothing) Then
                With ds
                    ' The connection string must be set before any collection is read, since the
                    ' schema comes from that connection.
                    .ConnectionString = TextBox_ODBCConnection.Text
                    If (.SupportsTables) Then

                        Dim tablesNode As System.Windows.Forms.TreeNode
                        tablesNode = TreeView_DBItems.Nodes.Add("Tables")
                        tablesNode.ImageIndex = TreeviewImages.Tables
                        tablesNode.SelectedImageIndex = TreeviewImages.Tables

                        For Each t As DataSchemaBase.ITableBase In .Tables.Values
                            ' Traces each table's full DDL to the debug output only; it has no
                            ' effect on the tree.
                            System.Diagnostics.Debug.WriteLine(t.DDL)

                            ' The node text is the table name, and GenerateSQLOutput uses that
                            ' text as the key to fetch the table's DDL again.
                            Dim tableNode As TreeNode = tablesNode.Nodes.Add(t.Name)
                            If (t.Fields.Count > 0) Then
                                ' Field and permission nodes sit one level below the table node,
                                ' and GenerateSQLOutput only looks one level below the category,
                                ' so ticking them writes nothing.
                                Dim fieldnode As TreeNode = tableNode.Nodes.Add("Fields")
                                fieldnode.ImageIndex = TreeviewImages.Fields
                                fieldnode.SelectedImageIndex = TreeviewImages.Fields
                                For Each f As IFieldBase In t.Fields.Values
                                    ' Each field is shown by its DDL text rather than just its
                                    ' name.
                                    fieldnode.Nodes.Add(f.DDL)
                                Next
                            End If
                            If (t.Permissions.Count > 0) Then
                                Dim permissionnode As TreeNode = tableNode.Nodes.Add("Permissions")
                                permissionnode.ImageIndex = TreeviewImages.Permissions
                                permissionnode.SelectedImageIndex = TreeviewImages.Permissions
                                For Each p As IPermissionBase In t.Permissions.Values
                                    ' Display text only, in the form
                                    ' "PermissionName:ObjectName:GranteeName". Nothing reads it
                                    ' back.
                                    permissionnode.Nodes.Add(p.PermissionName & ":" & p.ObjectName & ":" & p.GranteeName)
                                Next
                            End If

                            ' Added to every table as a node with no children, whether or not the
                            ' table has any data.
                            tableNode.Nodes.Add("Reference Data")

                        Next
                    End If

                    If (.SupportsStoredProcedures) Then

                        Dim procNode As TreeNode = TreeView_DBItems.Nodes.Add("Stored Procedures")
                        procNode.ImageIndex = TreeviewImages.Procs
                        procNode.SelectedImageIndex = TreeviewImages.Procs

                        For Each proc As IStoredProcedureBase In .StoredProcedures.Values

                            ' As with tables, the procedure name becomes the node text that
                            ' GenerateSQLOutput uses as its lookup key.
                            Dim tmpProcNode As TreeNode = procNode.Nodes.Add(proc.Name)
                            tmpProcNode.ImageIndex = TreeviewImages.Procs
                            tmpProcNode.SelectedImageIndex = TreeviewImages.Procs

                            If (proc.Permissions.Count > 0) Then
                                Dim permissionnode As TreeNode = tmpProcNode.Nodes.Add("Permissions")
                                permissionnode.ImageIndex = TreeviewImages.Permissions
                                permissionnode.SelectedImageIndex = TreeviewImages.Permissions
                                For Each p As IPermissionBase In proc.Permissions.Values
                                    permissionnode.Nodes.Add(p.PermissionName & ":" & p.ObjectName & ":" & p.GranteeName)
                                Next
                            End If
                        Next
                    End If

                    If (.SupportsUsers) Then
                        Dim userNode As TreeNode = TreeView_DBItems.Nodes.Add("Users")
                        userNode.ImageIndex = TreeviewImages.Users
                        userNode.SelectedImageIndex = TreeviewImages.Users

                        For Each u As DataSchemaBase.IUserBase In .Users.Values
                            ' User nodes follow the same pattern, keyed by name, with an optional
                            ' Permissions child.
                            Dim tmpuserNode As TreeNode = userNode.Nodes.Add(u.Name)
                            tmpuserNode.ImageIndex = TreeviewImages.Users
                            tmpuserNode.SelectedImageIndex = TreeviewImages.Users
                            If (u.Permissions.Count > 0) Then
                                Dim permissionnode As TreeNode = tmpuserNode.Nodes.Add("Permissions")
                                permissionnode.ImageIndex = TreeviewImages.Permissions
                                permissionnode.SelectedImageIndex = TreeviewImages.Permissions
                                For Each p As IPermissionBase In u.Permissions.Values
                                    permissionnode.Nodes.Add(p.PermissionName & ":" & p.ObjectName & ":" & p.GranteeName)
                                Next
                            End If
                        Next
                    End If

                    If (.SupportsUserGroups) Then

                        Dim usergroupNode As TreeNode = TreeView_DBItems.Nodes.Add("User Groups")
                        usergroupNode.ImageIndex = TreeviewImages.UserGroups
                        usergroupNode.SelectedImageIndex = TreeviewImages.UserGroups

                        For Each ug As DataSchemaBase.IUserGroupBase In .UserGroups.Values

                            ' User group nodes follow the same pattern, keyed by name, with an
                            ' optional Permissions child.
                            Dim tmpusergroup As TreeNode = usergroupNode.Nodes.Add(ug.Name)
                            tmpusergroup.ImageIndex = TreeviewImages.UserGroups
                            tmpusergroup.SelectedImageIndex = TreeviewImages.UserGroups
                            If (ug.Permissions.Count > 0) Then
                                Dim permissionnode As TreeNode = tmpusergroup.Nodes.Add("Permissions")
                                permissionnode.ImageIndex = TreeviewImages.Permissions
                                permissionnode.SelectedImageIndex = TreeviewImages.Permissions
                                For Each p As IPermissionBase In ug.Permissions.Values
                                    permissionnode.Nodes.Add(p.PermissionName & ":" & p.ObjectName & ":" & p.GranteeName)
                                Next
                            End If
                        Next
                    End If

                    ' Hook up views 
                    If (.SupportsViews) Then
                        Dim ViewNode As TreeNode = TreeView_DBItems.Nodes.Add("Views")
                        ViewNode.ImageIndex = TreeviewImages.Views
                        ViewNode.SelectedImageIndex = TreeviewImages.Views

                        For Each v As DataSchemaBase.IViewBase In .Views.Values
                            ' View nodes mirror table nodes, with Fields and Permissions children
                            ' but no Reference Data node.
                            Dim tmpViewNode As TreeNode = ViewNode.Nodes.Add(v.Name)
                            tmpViewNode.ImageIndex = TreeviewImages.Views
                            tmpViewNode.SelectedImageIndex = TreeviewImages.Views
                            If (v.Fields.Count > 0) Then
                                Dim fieldnode As TreeNode = tmpViewNode.Nodes.Add("Fields")
                                fieldnode.ImageIndex = TreeviewImages.Fields
                                fieldnode.SelectedImageIndex = TreeviewImages.Fields
                                For Each f As IFieldBase In v.Fields.Values
                                    fieldnode.Nodes.Add(f.DDL)
                                Next
                            End If
                            If (v.Permissions.Count > 0) Then
                                Dim permissionnode As TreeNode = tmpViewNode.Nodes.Add("Permissions")
                                permissionnode.ImageIndex = TreeviewImages.Permissions
                                permissionnode.SelectedImageIndex = TreeviewImages.Permissions
                                For Each p As IPermissionBase In v.Permissions.Values
                                    permissionnode.Nodes.Add(p.PermissionName & ":" & p.ObjectName & ":" & p.GranteeName)
                                Next
                            End If
                        Next
                    End If
                End With


            End If
        End If

    End Sub
#End Region

#Region "Create database build file"
    ''' <summary>
    ''' Writes the DDL of every ticked object directly under a category node, one category after
    ''' another, with nothing added between the DDL strings. If the file exists and the user answers
    ''' No, it returns without writing anything. If the provider named in the combo is not found, an
    ''' empty file is still created and closed.
    ''' </summary>
    Private Sub GenerateSQLOutput(ByVal Filename As String)

        Dim outputStream As System.IO.FileStream
        Dim outputFile As FileInfo = New FileInfo(Filename)
        If outputFile.Exists Then
            ' The existing file is deleted before Create so that no old content is left behind.
            If MessageBox.Show("File exists, overwrite?", "Output file", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
            outputFile.Delete()
        End If

        outputStream = outputFile.Create()
        Dim sw As StreamWriter = New StreamWriter(outputStream)

        If (Not InstalledDataSchemaProvidors.Item(ComboBox_SchemaProvidors.Text) Is Nothing) Then
            With InstalledDataSchemaProvidors.Item(ComboBox_SchemaProvidors.Text).Instance

                ' Tracks which top-level node to read next, copying the order used in
                ' RefreshDatabaseDefinition. For example, a provider that supports only tables and
                ' users has Tables at 0 and Users at 1. Users is reached here at offset 1 because
                ' the procedures branch, being skipped, never adds to the offset.
                Dim nodeOffset As Integer = 0
                If .SupportsTables Then
                    Dim tableNode As TreeNode = TreeView_DBItems.Nodes.Item(nodeOffset)
                    nodeOffset += 1
                    Dim tmpNode As TreeNode
                    With .Tables
                        For Each tmpNode In tableNode.Nodes
                            If tmpNode.Checked Then
                                ' Looks the object up by its node text, so this relies on the
                                ' collection being keyed by the same name shown in the tree.
                                sw.Write(.Item(tmpNode.Text).DDL)
                            End If
                        Next
                    End With
                End If

                If .SupportsStoredProcedures Then
                    Dim procNode As TreeNode = TreeView_DBItems.Nodes.Item(nodeOffset)
                    nodeOffset += 1
                    Dim tmpNode As TreeNode
                    With .StoredProcedures
                        For Each tmpNode In procNode.Nodes
                            If tmpNode.Checked Then
                                sw.Write(.Item(tmpNode.Text).DDL)
                            End If
                        Next
                    End With
                End If

                If .SupportsUsers Then
                    Dim userNode As TreeNode = TreeView_DBItems.Nodes.Item(nodeOffset)
                    nodeOffset += 1
                    Dim tmpNode As TreeNode
                    With .Users
                        For Each tmpNode In userNode.Nodes
                            If tmpNode.Checked Then
                                sw.Write(.Item(tmpNode.Text).DDL)
                            End If
                        Next
                    End With
                End If

                If .SupportsUserGroups Then
                    Dim userNode As TreeNode = TreeView_DBItems.Nodes.Item(nodeOffset)
                    nodeOffset += 1
                    Dim tmpNode As TreeNode
                    With .UserGroups
                        For Each tmpNode In userNode.Nodes
                            If tmpNode.Checked Then
                                sw.Write(.Item(tmpNode.Text).DDL)
                            End If
                        Next
                    End With
                End If

                ' Views is the last category, so the offset does not need to move past it.
                If .SupportsViews Then
                    Dim viewNode As TreeNode = TreeView_DBItems.Nodes.Item(nodeOffset)
                    Dim tmpNode As TreeNode
                    With .Views
                        For Each tmpNode In viewNode.Nodes
                            If tmpNode.Checked Then
                                sw.Write(.Item(tmpNode.Text).DDL)
                            End If
                        Next
                    End With
                End If

            End With

        End If
        ' Closing the writer flushes its buffer to the stream; without this, the last DDL text
        ' could be lost.
        sw.Close()
        outputStream.Close()

    End Sub
#End Region

#Region "Handlers"

    Private Sub TextBox_ODBCConnection_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_ODBCConnection.TextChanged
        ' The provider list stays disabled until a connection string exists, because choosing a
        ' provider immediately reads the schema using that string.
        ComboBox_SchemaProvidors.Enabled = TextBox_ODBCConnection.Text.Length > 0
    End Sub

    Private Sub ComboBox_SchemaProvidors_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_SchemaProvidors.SelectedValueChanged
        With InstalledDataSchemaProvidors
            ' The combo text is the provider key added in the constructor.
            Dim dsp As DataSchemaProvidor = .Item(ComboBox_SchemaProvidors.Text)
            RefreshDatabaseDefinition(dsp)
            ' Stores the provider object back under the same key once the tree has been built.
            .Item(ComboBox_SchemaProvidors.Text) = dsp
        End With

    End Sub

    ''' <summary>
    ''' Only the three named pages are checked. On the data source page, e.Valid is only ever set to
    ''' False, never to True.
    ''' </summary>
    Private Sub Wizard_DBAssy_ValidatePage(ByVal sender As Object, ByVal e As WizardControl.WizardPageValidateEventArgs) Handles Wizard_DBAssy.ValidatePage

        Select Case e.Page.Name

            Case WizardPage_DataSource.Name
                If TextBox_ODBCConnection.Text = "" OrElse ComboBox_SchemaProvidors.Text = "" Then
                    e.Valid = False
                End If
            Case WizardPage_DBItems.Name
                Dim tn, item As TreeNode
                ' The objects under each category are inspected, as only ticked objects are
                ' written, and one ticked object is enough. With an empty tree the loop never runs
                ' and e.Valid keeps whatever value it arrived with.
                For Each tn In TreeView_DBItems.Nodes
                    ' Each category starts out invalid. Exit For stops a True from being
                    ' overwritten: with no ticked table but one ticked procedure, Tables leaves
                    ' False, then Stored Procedures sets True and the loop stops.
                    e.Valid = False
                    For Each item In tn.Nodes
                        If item.Checked Then e.Valid = True
                    Next
                    If e.Valid Then Exit For
                Next

            Case WizardPage_Target.Name
                ' Only the folder has to exist; the file itself may be new, since
                ' GenerateSQLOutput creates it.
                e.Valid = False
                If TextBox_Output.Text <> "" Then
                    Dim tmpfi As FileInfo = New FileInfo(TextBox_Output.Text)
                    If (tmpfi.Directory.Exists) Then
                        e.Valid = True
                    End If
                End If

        End Select

    End Sub

    Private Sub MenuItem_SelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_SelectAll.Click
        CheckAll(TreeView_DBItems.Nodes, True)
    End Sub

    Private Sub MenuItem_UnselectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_UnselectAll.Click
        CheckAll(TreeView_DBItems.Nodes, False)
    End Sub

    ''' <summary>
    ''' Ticks or unticks the nodes and every node below them.
    ''' </summary>
    Private Sub CheckAll(ByVal Nodes As TreeNodeCollection, ByVal Checked As Boolean)
        ' Recurses depth first, so Select All also ticks Fields, Permissions and Reference Data
        ' nodes. GenerateSQLOutput ignores those nodes.
        For Each tn As TreeNode In Nodes
            tn.Checked = Checked
            CheckAll(tn.Nodes, Checked)
        Next
    End Sub

    ''' <summary>
    ''' Overrides the base handler without calling it, so nothing from the base class runs on
    ''' closing.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
    End Sub

    Private Sub Button_SelectTarget_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_SelectTarget.Click

        ' The dialog starts in the current output file's folder only when that file already
        ' exists.
        If TextBox_Output.Text <> "" Then
            Dim filename As FileInfo = New FileInfo(TextBox_Output.Text)
            If filename.Exists Then
                SaveFileDialog_Target.InitialDirectory = filename.Directory.ToString
            End If
        End If
        SaveFileDialog_Target.ShowDialog()

        ' The dialog's result is not checked, so the text box takes FileName however the dialog
        ' was closed.
        TextBox_Output.Text = SaveFileDialog_Target.FileName
    End Sub

    Private Sub Wizard_DBAssy_Finished(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wizard_DBAssy.Finished

        ' The form closes with OK even when the overwrite prompt inside GenerateSQLOutput was
        ' declined.
        GenerateSQLOutput(TextBox_Output.Text)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub


    Private Sub Wizard_DBAssy_Cancelled(ByVal sender As Object, ByVal e As System.EventArgs) Handles Wizard_DBAssy.Cancelled
        ' Either answer ends with the form closing with Cancel; the answer only decides whether
        ' settings are saved first.
        If MessageBox.Show("Save current session before exiting?", "Cancel wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            With Wizardsettings
                .ODBCConnection = TextBox_ODBCConnection.Text()
                .DataSchemaProvidor = ComboBox_SchemaProvidors.Text
                .OutputDirectory = TextBox_Output.Text

            End With
            ' The relative name resolves against the process's current directory. The content is
            ' written in BinaryFormatter's binary form, not as XML text.
            Dim outputstream As FileStream = File.Create("WizardSettings.xml")
            Dim fmt As BinaryFormatter = New BinaryFormatter
            ' BinaryFormatter needs the settings object's type to be serializable, or Serialize
            ' throws.
            fmt.Serialize(outputstream, Wizardsettings)
            outputstream.Close()

        End If
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region


End Class
#End Region
