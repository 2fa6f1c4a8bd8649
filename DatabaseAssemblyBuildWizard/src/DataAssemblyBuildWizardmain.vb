' Starts the provider-based build wizard. Main first hooks assembly load, assembly resolve and
' type resolve events that write to the console. It then offers to restore the last session from
' WizardSettings.xml, using a BinaryFormatter restricted by SettingsBinder. Finally it copies the
' settings into the wizard form and shows the form modally. The module fields are shared state:
' the provider dictionary is built from configuration, and Wizardsettings is either a fresh object
' or the one read from the file.
Imports System.Runtime.Remoting					 ' ObjectHandle
Imports System.Reflection					         ' Assembly, Type
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Module DataAssemblyBuildWizardmain

	''' <summary>
	''' Built by the InstalledSchemaProvidors constructor from the dataSchemaProvidors configuration
	''' section.
	''' </summary>
	Public InstalledDataSchemaProvidors As InstalledSchemaProvidors = New InstalledSchemaProvidors
   ''' <summary>
   ''' Replaced wholesale when a saved session is loaded; otherwise all three of its strings start
   ''' as Nothing.
   ''' </summary>
   Public Wizardsettings As DataAssemblyBuildWizardSettings = New DataAssemblyBuildWizardSettings

       <STAThread()> _
       Sub Main()
           ' Handlers are attached before deserialization or any provider loading, so later
           ' assembly loads in this AppDomain get logged.
           AddHandler AppDomain.CurrentDomain.AssemblyLoad, AddressOf MyAssemblyLoadEventHandler
           AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyAssemblyResolveEventHandler
           AddHandler AppDomain.CurrentDomain.TypeResolve, AddressOf MyTypeResolver
           Dim fi As IO.FileInfo
     ' Relative path, so the file is looked up in the current working directory.
     fi = New IO.FileInfo("WizardSettings.xml")
           If fi.Exists Then
               If System.Windows.Forms.MessageBox.Show("Load previous session settings?", "Saved session", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                   Dim fs1 As IO.FileStream = IO.File.OpenRead("WizardSettings.xml")


                   Dim b1 As BinaryFormatter = New BinaryFormatter
                   ' With this binder, any type name in the stream other than the settings class
                   ' makes Deserialize throw SerializationException.
                   b1.Binder = New SettingsBinder

                   Try
                       ' A malformed file propagates out of Main after Finally closes the stream,
                       ' so the form is not shown.
                       Wizardsettings = DirectCast(b1.Deserialize(fs1), DataAssemblyBuildWizardSettings)
                   Finally
                       fs1.Close()
                   End Try
               End If
           End If

           Dim wiz As New Form_dbAssWiz
           wiz.TextBox_ODBCConnection.Text = Wizardsettings.ODBCConnection
           wiz.TextBox_Output.Text = Wizardsettings.OutputDirectory
     ' In VB, Nothing = "" is True, so an unset provider leaves the combo box at its default.
     If Not Wizardsettings.DataSchemaProvidor = "" Then
       wiz.ComboBox_SchemaProvidors.Text = Wizardsettings.DataSchemaProvidor
           End If

           wiz.ShowDialog()

	End Sub

	 Public Sub MyAssemblyLoadEventHandler(ByVal sender As Object, ByVal args As System.AssemblyLoadEventArgs)
     Console.WriteLine("ASSEMBLY LOADED: " + args.LoadedAssembly.FullName)

       Dim types() As Type = args.LoadedAssembly.GetTypes
       Dim typ As Type
       For Each typ In types
         Console.WriteLine("Type: " + typ.Name)
       Next
       Console.WriteLine()
     End Sub

     Function MyTypeResolver(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly
       Console.WriteLine("MyResolver fired.." + args.Name)
     End Function

     Function MyAssemblyResolveEventHandler(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly
       Console.WriteLine("Resolving.." + args.Name)

     End Function
End Module

 ''' <summary>
 ''' Only allows the settings class to be read from the saved session file.
 ''' </summary>
 Friend Class SettingsBinder
   Inherits SerializationBinder

   Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
     ' Matching uses the full type name only and ignores assemblyName, so a file written by
     ' another build of this assembly still binds.
     If typeName = GetType(DataAssemblyBuildWizardSettings).FullName Then
       Return GetType(DataAssemblyBuildWizardSettings)
     End If
     Throw New SerializationException("Unexpected type in settings file: " & typeName)
   End Function
 End Class

 <Serializable()> _
 Public Class DataAssemblyBuildWizardSettings
   ''' <summary>
   ''' These three public strings are all the session file holds, and all are Nothing on a fresh
   ''' instance.
   ''' </summary>
   Public ODBCConnection As String
   Public DataSchemaProvidor As String
   Public OutputDirectory As String
 End Class
