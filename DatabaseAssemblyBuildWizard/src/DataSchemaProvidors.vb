' Reads data schema provider entries from the dataSchemaProvidors configuration section and
' creates IDataSourceBase objects from them on demand. The configuration system passes the section
' XML to Create, which builds a VB Collection of DataSchemaProvidor keyed by each entry's Key.
' GetDataSchemaProvidors returns that collection, and InstalledSchemaProvidors copies it into a
' dictionary with the same keys. A DataSchemaProvidor stores only an assembly path and type name
' until Instance is first read. Only then does it load the assembly, create the object and cache
' it.
Imports System.Configuration
Imports Microsoft.VisualBasic
Imports System.Xml
Imports DataSchemaBase

''' <summary>
''' Our configuration handler class - it has just one function Create which
''' will give it the DOM which represents the config section.
''' </summary>
Public Class DataSchemaProvidors
	Implements IConfigurationSectionHandler

	Const SECTION_NAME As String = "dataSchemaProvidors"
	Const ELEMENT_NAME As String = "dataSchemaProvidor"

	''' <summary>
	''' Reading the section when the class is first used makes the configuration system run Create
	''' early; later GetConfig calls get the stored result.
	''' </summary>
	Shared Sub New()
		ConfigurationSettings.GetConfig(SECTION_NAME)
	End Sub


	Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
		Dim mySchemaProvidorColl As Collection = New Collection

		' An empty section yields an empty collection rather than Nothing.
		If section.HasChildNodes Then
			Dim currentnode As XmlNode
			Dim DataSchemaProvidor As DataSchemaProvidor

			For Each currentnode In section.ChildNodes
				' Other child nodes, such as comments or differently named elements, are skipped.
				If currentnode.Name = ELEMENT_NAME Then
					' If the Key, ImplementingAssembly or ImplementingClassType attribute is
					' missing, the indexer returns Nothing and reading Value throws
					' NullReferenceException.
					DataSchemaProvidor = New DataSchemaProvidor(currentnode.Attributes("Key").Value, currentnode.Attributes("ImplementingAssembly").Value, currentnode.Attributes("ImplementingClassType").Value)
					' Collection.Add throws when two entries share a Key, which fails the whole
					' section.
					mySchemaProvidorColl.Add(DataSchemaProvidor, DataSchemaProvidor.Key)
				End If
			Next
		End If
		Return mySchemaProvidorColl

	End Function

	Public Shared Function GetDataSchemaProvidors() As Collection
		' Yields Nothing when the section is absent from the configuration file.
		Return DirectCast(ConfigurationSettings.GetConfig(SECTION_NAME), Collection)
	End Function
End Class


 Public Class DataSchemaProvidor
       Dim _Key As String
       Dim _ImplementingAssembly As String
       Dim _ImplementingClassType As String
       Dim _Instance As IDataSourceBase

       Public ReadOnly Property Key() As String
           Get
               Return _Key
           End Get
       End Property

       Public ReadOnly Property ImplementingClassType() As Type
           Get
               ' Resolved on each read, throwing if not found and ignoring case; an unqualified
               ' name is searched only in the calling assembly and mscorlib.
               Return Type.GetType(_ImplementingClassType, True, True)
           End Get
       End Property

       Public ReadOnly Property Instance() As IDataSourceBase
           Get
               ' Only a successful creation is cached; a failure leaves _Instance as Nothing, so
               ' the next read tries again.
               If _Instance Is Nothing Then
                   Try
                       Dim x As System.Runtime.Remoting.ObjectHandle
                       ' Loads the assembly by path and runs the type's public parameterless
                       ' constructor; if the object does not implement IDataSourceBase, DirectCast
                       ' throws InvalidCastException, which is not caught here.
                       x = Activator.CreateInstanceFrom(_ImplementingAssembly, _ImplementingClassType)

                       _Instance = DirectCast(x.Unwrap, IDataSourceBase)
                   Catch ex As TypeLoadException

                       ' Only TypeLoadException reaches this fallback, which loads the assembly
                       ' and prints its type names without assigning _Instance, so this read
                       ' returns Nothing.
                       Console.Write(ex.GetBaseException.ToString)
                       ' try again
                       Dim fi As IO.FileInfo
                       fi = New IO.FileInfo(_ImplementingAssembly)
                       Dim [as] As System.Reflection.Assembly
                       If fi.Exists Then
                           Try
                               [as] = System.Reflection.Assembly.LoadFrom(_ImplementingAssembly)
                           Catch ex2 As IO.FileNotFoundException
                               Console.WriteLine("Could not find " + ex2.FileName)
                               Console.WriteLine(ex2.FusionLog)
                               ' Exit Property returns the getter's default value, Nothing.
                               Exit Property
                           End Try
                       Else
                           Exit Property
                       End If

                       Try
                           Dim t As Type
                           For Each t In [as].GetTypes
                               Console.WriteLine(t.Name)
                               ' Looks the interface up by name, ignoring case.
                               If Not t.GetInterface("IDataSource", True) Is Nothing Then
                                   Console.WriteLine("Gotcha")
                               End If
                           Next
                       Catch ex3 As System.Reflection.ReflectionTypeLoadException
                           System.Diagnostics.Debug.WriteLine(ex3.ToString)
                       End Try

                   End Try
               End If

               Return _Instance
           End Get
       End Property

       ''' <summary>
       ''' Only stores the strings; nothing is loaded or checked until Instance or
       ''' ImplementingClassType is read.
       ''' </summary>
       Public Sub New(ByVal Key As String, ByVal ImplementingAssembly As String, ByVal ImplementingClassType As String)
           _Key = Key
           _ImplementingAssembly = ImplementingAssembly
           _ImplementingClassType = ImplementingClassType
       End Sub
   End Class

 Public Class InstalledSchemaProvidors
   Inherits Collections.DictionaryBase

   Default Overloads Property Item(ByVal key As String) As DataSchemaProvidor
     Get
       ' For an absent key the underlying Hashtable returns Nothing, so this also returns Nothing
       ' instead of throwing.
       Return DirectCast(Dictionary.Item(key), DataSchemaProvidor)
     End Get

     Set(ByVal Value As DataSchemaProvidor)
       Dictionary.Item(key) = Value
     End Set
   End Property

   Public Overloads Sub Add(ByVal value As DataSchemaProvidor)
     ' Keys entries by the provider's own Key so Item lookups match the configuration keys; a
     ' duplicate key throws ArgumentException.
     Dictionary.Add(value.Key, value)
   End Sub

   Public ReadOnly Property Values() As ICollection
     Get
       ' Comes back in hash order, not configuration order.
       Return (Dictionary.Values)
     End Get
   End Property

   Public Sub New()
     ' If the configuration section is missing, this is Nothing and the For Each throws
     ' NullReferenceException.
     Dim ProvidorList As Collection = DataSchemaProvidors.GetDataSchemaProvidors
     Dim Providor As DataSchemaProvidor
     For Each Providor In ProvidorList
       Add(Providor)
     Next
   End Sub
 End Class
