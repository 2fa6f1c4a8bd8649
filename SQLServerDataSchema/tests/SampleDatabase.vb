''' <summary>
''' Makes the SQL Server stand-in's Sample database, with stubs/SQLServer/make-sample.sh, in a
''' folder of its own, and points the stand-in at that folder.
''' </summary>
Public Module SampleDatabase

    Public Const Connect As String = "Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=Sample;Integrated Security=SSPI"
    Private _Folder As String

    Public Sub Make()
        SyncLock GetType(SampleDatabase)
            If _Folder IsNot Nothing Then Return
            Dim top As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not IO.File.Exists(IO.Path.Combine(top.FullName, "stubs/SQLServer/make-sample.sh"))
                top = top.Parent
            End While
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "sample-" & Guid.NewGuid().ToString("N"))
            Dim make As Process = Process.Start(New ProcessStartInfo("sh", "stubs/SQLServer/make-sample.sh " & folder) With {.WorkingDirectory = top.FullName, .UseShellExecute = False})
            make.WaitForExit()
            Assert.Equal(0, make.ExitCode)
            Environment.SetEnvironmentVariable("SQLSERVER_STANDIN_DATA", folder)
            _Folder = folder
        End SyncLock
    End Sub

    ''' <summary>The Sample database through the provider, reached as the tool reaches it.</summary>
    Public Function Provider() As IDataSourceBase
        Make()
        Dim ds As IDataSourceBase = New SQLServerDataSchema.SQLServerDatasource()
        ds.ConnectionString = Connect
        Return ds
    End Function

    ''' <summary>The keys of a schema collection, sorted.</summary>
    Public Function Keys(ByVal collection As IDictionary) As String()
        Return collection.Keys.Cast(Of String)().OrderBy(Function(k) k, StringComparer.Ordinal).ToArray()
    End Function

End Module
