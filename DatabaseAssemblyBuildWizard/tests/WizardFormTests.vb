Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tool's jobs through its real form and module, with the provider that the program's config
''' names loaded from its file, on the stand-in's Sample database.
''' </summary>
Public Class WizardFormTests
    Implements IDisposable

    ''' <summary>
    ''' Line feed alone: the provider's DDL and the written script end lines with Lf, not CrLf, so
    ''' expected texts are built with it.
    ''' </summary>
    Private Shared ReadOnly Lf As String = ControlChars.Lf
    Private ReadOnly Form As Form_dbAssWiz
    ''' <summary>
    ''' A fresh file name in the temp folder for each test instance, so the overwrite tests start
    ''' from a file only they wrote; Dispose deletes it.
    ''' </summary>
    Private ReadOnly Target As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sql")

    Public Sub New()
        ' Where the program starts: the provider's file and the saved session are found there.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Make builds the Sample database only on its first call in the run and returns at once
        ' afterwards.
        SampleDatabase.Make()
        ' No test sees a session saved by an earlier one, such as the file
        ' CancelSavesTheSessionWhenAskedTo writes.
        IO.File.Delete("WizardSettings.xml")
        Form = New Form_dbAssWiz
        Form.Show()
        ' DoEvents lets the shown form create its handles and lay out before the test drives its
        ' controls.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        IO.File.Delete(Target)
        IO.File.Delete("WizardSettings.xml")
    End Sub

    ''' <summary>Types the Sample database's connection string and chooses the provider.</summary>
    Private Sub ChooseSample()
        ' Order matters: the provider box is disabled until a connection string is typed, and
        ' choosing the provider afterwards is what fills the tree.
        Form.TextBox_ODBCConnection.Text = SampleDatabase.Connect
        Form.ComboBox_SchemaProvidors.SelectedItem = "SQL Server"
    End Sub

    ''' <summary>
    ''' Walks the tree by node text, one level per argument. Single throws when a level has no node
    ''' of that text or more than one, so a wrong path fails the test at once.
    ''' </summary>
    Private Function Node(ByVal ParamArray path() As String) As TreeNode
        Dim found As TreeNode = Nothing
        Dim nodes As TreeNodeCollection = Form.TreeView_DBItems.Nodes
        For Each text As String In path
            found = nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = text)
            nodes = found.Nodes
        Next
        Return found
    End Function

    ''' <summary>
    ''' Ordinal sorting keeps the comparisons independent of the order the Hashtable-backed
    ''' collections yield.
    ''' </summary>
    Private Shared Function Texts(ByVal nodes As TreeNodeCollection) As String()
        Return nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(t) t, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>
    ''' Flattens the tree depth first, each node before its children, so Assert.All reaches every
    ''' node at every level.
    ''' </summary>
    Private Shared Function Everything(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(Everything(n.Nodes)))
    End Function

    ''' <summary>
    ''' Uses the wizard's own Next button, so page validation and finishing run as for a user; a
    ''' refused click leaves the page as it was.
    ''' </summary>
    Private Sub ClickNext(Optional ByVal times As Integer = 1)
        For n As Integer = 1 To times
            Form.Wizard_DBAssy.NextButton.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub TheDataSourcePageFillsTheTreeFromTheConfiguredProvider()
        ' One provider is configured, so the box lists just it. Field nodes show the field's DDL,
        ' and permission nodes read permission:object:grantee, with an empty object part for a
        ' statement permission.
        Assert.Equal({"SQL Server"}, Form.ComboBox_SchemaProvidors.Items.Cast(Of String)())
        Assert.False(Form.ComboBox_SchemaProvidors.Enabled)
        ChooseSample()
        Assert.True(Form.ComboBox_SchemaProvidors.Enabled)
        Assert.Equal({"Tables", "Stored Procedures", "Users", "User Groups", "Views"}, Form.TreeView_DBItems.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal({"Fields", "Permissions", "Reference Data"}, Texts(Node("Tables", "[Order Details]").Nodes))
        Assert.Contains("Price decimal(10,2) NOT NULL ", Texts(Node("Tables", "[Order Details]", "Fields").Nodes))
        Assert.Equal({"execute:AddOrder:carol"}, Texts(Node("Stored Procedures", "AddOrder", "Permissions").Nodes))
        Assert.Equal({"create table::alice", "execute:GetCustomer:alice", "select:Customers:alice"}, Texts(Node("Users", "alice", "Permissions").Nodes))
        Assert.Contains("update:[Order Details]:sales", Texts(Node("User Groups", "sales", "Permissions").Nodes))
        Assert.Equal({"Fields", "Permissions"}, Texts(Node("Views", "CustomerOrders").Nodes))
    End Sub

    <Fact>
    Public Sub NextIsRefusedWithoutASourceATickedObjectOrAnExistingTargetFolder()
        ' From the welcome page, the first Next shows the data source page and the second is
        ' refused for lack of a connection string; after the string is typed, a provider still has
        ' to be chosen.
        ClickNext(2)
        Assert.Same(Form.WizardPage_DataSource, Form.Wizard_DBAssy.CurrentPage)
        Form.TextBox_ODBCConnection.Text = SampleDatabase.Connect
        ClickNext()
        Assert.Same(Form.WizardPage_DataSource, Form.Wizard_DBAssy.CurrentPage)
        Form.ComboBox_SchemaProvidors.SelectedItem = "SQL Server"
        ClickNext()
        ' Ticking only the Tables node is refused too: Next needs a ticked object under a kind,
        ' not just the kind.
        Node("Tables").Checked = True
        ClickNext()
        Assert.Same(Form.WizardPage_DBItems, Form.Wizard_DBAssy.CurrentPage)
        Node("Tables").Checked = False
        ' A ticked object is enough, even with its kind node unticked.
        Node("Tables", "Customers").Checked = True
        ClickNext()
        ' A folder that doesn't exist keeps the wizard on the target page; the file itself need
        ' not exist, as the temp file name shows.
        Form.TextBox_Output.Text = "/no/such/folder/build.sql"
        ClickNext()
        Assert.Same(Form.WizardPage_Target, Form.Wizard_DBAssy.CurrentPage)
        Form.TextBox_Output.Text = Target
        ClickNext()
        ' A current page of Nothing is the finish page here.
        Assert.Null(Form.Wizard_DBAssy.CurrentPage)
    End Sub

    <Fact>
    Public Sub TheTargetButtonTakesTheSaveDialogsFileName()
        ChooseSample()
        Node("Tables", "Customers").Checked = True
        ' Three Nexts from the welcome page reach the target page; the ticked table lets the
        ' object page pass.
        ClickNext(3)
        ' The answer sets the dialog's file name before returning OK, as a user picking a file
        ' would; the button then copies that name into the output box.
        Dim titles() As String = Answering(Sub() Form.Button_SelectTarget.PerformClick(),
                                           Function(dialog)
                                               Form.SaveFileDialog_Target.FileName = Target
                                               Return DialogResult.OK
                                           End Function)
        Assert.Equal({"Database Build Target"}, titles)
        Assert.Equal(Target, Form.TextBox_Output.Text)
    End Sub

    <Fact>
    Public Sub FinishWritesTheTickedObjectsIntoTheTargetAskingFirstOverAFile()
        IO.File.WriteAllText(Target, "old")
        ChooseSample()
        ' Kind nodes are ticked along with their objects; views are left unticked, and the script
        ' must then hold no CREATE VIEW though the database has views.
        For Each path As String In {"Tables", "Tables/Customers", "Tables/[Order Details]", "Users", "Users/alice", "Users/bob"}
            Node(path.Split("/"c)).Checked = True
        Next
        Form.TextBox_Output.Text = Target
        ' Four Nexts reach the finish page; the fifth is Finish, which asks before writing over
        ' the existing file.
        ClickNext(4)
        Assert.Equal({"Output file"}, Answering(Sub() ClickNext(), Function(box) DialogResult.Yes))
        Assert.Equal(DialogResult.OK, Form.DialogResult)

        Dim script As String = IO.File.ReadAllText(Target)
        ' Each table's batch is its CREATE TABLE and then its grants, each closed by go; the
        ' group's update grant on the order table comes with that table.
        For Each batch As String In {"CREATE TABLE Customers" & Lf, "GRANT select ON Customers TO alice" & Lf & "go" & Lf,
                                     "CREATE TABLE [Order Details]" & Lf, "GRANT update ON [Order Details] TO sales" & Lf & "go" & Lf,
                                     "sp_adduser 'alice'" & Lf & "go" & Lf, "sp_adduser 'bob'" & Lf & "go" & Lf}
            Assert.Contains(batch, script)
        Next
        ' The old content is replaced, not appended to.
        Assert.DoesNotContain("old", script)
        Assert.DoesNotContain("CREATE VIEW", script)
        ' Every line that starts with go is exactly go, with nothing after it.
        Assert.All(script.Split(Lf(0)).Where(Function(line) line.StartsWith("go")), Sub(line) Assert.Equal("go", line))
    End Sub

    <Fact>
    Public Sub DecliningToOverwriteLeavesTheFileAsItWas()
        IO.File.WriteAllText(Target, "old")
        ChooseSample()
        Node("Tables").Checked = True
        Node("Tables", "Customers").Checked = True
        Form.TextBox_Output.Text = Target
        ClickNext(4)
        ' Answering No to the overwrite question leaves the old text untouched.
        Answering(Sub() ClickNext(), Function(box) DialogResult.No)
        Assert.Equal("old", IO.File.ReadAllText(Target))
    End Sub

    <Fact>
    Public Sub CancelSavesTheSessionWhenAskedTo()
        ChooseSample()
        Form.TextBox_Output.Text = Target
        ' Yes to the cancel question saves the session, and the form still closes with Cancel.
        Assert.Equal({"Cancel wizard"}, Answering(Sub() Form.Wizard_DBAssy.CancelButton.PerformClick(), Function(box) DialogResult.Yes))
        Assert.Equal(DialogResult.Cancel, Form.DialogResult)
        Using file As IO.FileStream = IO.File.OpenRead("WizardSettings.xml")
            ' Read back through the program's SettingsBinder, which binds only the settings type.
            Dim saved As DataAssemblyBuildWizardSettings = CType(New BinaryFormatter With {.Binder = New SettingsBinder}.Deserialize(file), DataAssemblyBuildWizardSettings)
            Assert.Equal({SampleDatabase.Connect, "SQL Server", Target}, {saved.ODBCConnection, saved.DataSchemaProvidor, saved.OutputDirectory})
        End Using
    End Sub

    <Fact>
    Public Sub MainOffersTheSavedSessionAndYesRestoresIt()
        ' Writes a session file by hand, so Main finds one at start-up.
        Dim saved As New DataAssemblyBuildWizardSettings With {.ODBCConnection = SampleDatabase.Connect, .DataSchemaProvidor = "SQL Server", .OutputDirectory = Target}
        Using file As IO.FileStream = IO.File.Create("WizardSettings.xml")
            Call New BinaryFormatter().Serialize(file, saved)
        End Using
        Dim shown() As String = Nothing
        ' Main asks about the saved session first and then shows the wizard modally. The second
        ' answer reads the restored controls and cancels so that Main returns; five top nodes mean
        ' the restored provider filled the tree.
        Dim titles() As String = Answering(AddressOf DataAssemblyBuildWizardmain.Main,
                                           Function(box) DialogResult.Yes,
                                           Function(wizard)
                                               Dim restored As Form_dbAssWiz = CType(wizard, Form_dbAssWiz)
                                               shown = {restored.TextBox_ODBCConnection.Text, restored.ComboBox_SchemaProvidors.Text, restored.TextBox_Output.Text, CStr(restored.TreeView_DBItems.Nodes.Count)}
                                               Return DialogResult.Cancel
                                           End Function)
        Assert.Equal({"Saved session", "Database Build Tool"}, titles)
        Assert.Equal({SampleDatabase.Connect, "SQL Server", Target, "5"}, shown)
    End Sub

    <Fact>
    Public Sub SelectAllAndUnselectAllTickAndUntickEveryNode()
        ChooseSample()
        ' Select All ticks every node at every depth, and Unselect All clears them all.
        Form.MenuItem_SelectAll.PerformClick()
        Assert.All(Everything(Form.TreeView_DBItems.Nodes), Sub(n) Assert.True(n.Checked))
        Form.MenuItem_UnselectAll.PerformClick()
        Assert.All(Everything(Form.TreeView_DBItems.Nodes), Sub(n) Assert.False(n.Checked))
    End Sub

    <Fact>
    Public Sub TheProviderSectionRefusesAKeyThatRepeatsAnother()
        Dim section As New Xml.XmlDocument
        section.LoadXml("<dataSchemaProvidors><dataSchemaProvidor Key='A' ImplementingAssembly='a.dll' ImplementingClassType='A.T' />" &
                        "<dataSchemaProvidor Key='A' ImplementingAssembly='b.dll' ImplementingClassType='B.T' /></dataSchemaProvidors>")
        ' Create takes the section's XML node as its third argument; a Key repeated in it throws
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New DataSchemaProvidors().Create(Nothing, Nothing, section.DocumentElement))
    End Sub

    <Fact>
    Public Sub TheSettingsBinderRefusesAnotherType()
        Dim binder As New SettingsBinder
        ' The binder ignores the assembly name and binds the settings type by its full name; any
        ' other type, here a Hashtable, raises SerializationException.
        Assert.Same(GetType(DataAssemblyBuildWizardSettings), binder.BindToType("another build", GetType(DataAssemblyBuildWizardSettings).FullName))
        Assert.Throws(Of SerializationException)(Function() binder.BindToType("mscorlib", "System.Collections.Hashtable"))
    End Sub

End Class
