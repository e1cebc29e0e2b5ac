Imports System.Xml.Serialization

''' <summary>
''' Resource packages downloaded from the resource service, and speech.
''' </summary>
Public Class FormsServerTests

    ''' <summary>
    ''' Each byte is (position × 7 + intSeed) mod 256, so seed 1 gives 1, 8, 15, … and files made
    ''' with different seeds differ, which lets the final asserts catch a package and index that
    ''' were swapped or mixed up.
    ''' </summary>
    Private Shared Function Bytes(ByVal intLength As Integer, ByVal intSeed As Integer) As Byte()
        Return Enumerable.Range(0, intLength).Select(Function(X) CByte((X * 7 + intSeed) Mod 256)).ToArray
    End Function

    ''' <summary>
    ''' The service lists a package; fetching it brings its package and index files, larger than one
    ''' chunk, into the shared packages folder unchanged.
    ''' </summary>
    <Fact>
    Public Sub Package_ListedAndDownloadedInChunks()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strServed As String = Path.Combine(objApp.SharedFolder, "served")
        Directory.CreateDirectory(strServed)
        Directory.CreateDirectory(Path.Combine(objApp.SharedFolder, "packages"))
        Dim aPackage() As Byte = Bytes(120000, 1), aIndex() As Byte = Bytes(30000, 2)
        File.WriteAllBytes(Path.Combine(strServed, "maths.splpack"), aPackage)
        File.WriteAllBytes(Path.Combine(strServed, "maths.splix"), aIndex)
        ' The sizes match the files written above, and the ID given here is what the client later
        ' looks the package up by.
        Dim objOffered As New WorksheetList With {.Name = "Maths", .Filename = "maths.splix", .PackageSize = aPackage.Length, .IndexSize = aIndex.Length}
        Using objStream As New FileStream(Path.Combine(strServed, "packages.xml"), FileMode.Create)
            ' packages.xml in the served folder is the listing: a serialized List(Of
            ' WorksheetList) holding just this package.
            Call New XmlSerializer(GetType(List(Of WorksheetList))).Serialize(objStream, New List(Of WorksheetList) From {objOffered})
        End Using

        Dim intPort As Integer
        ' Binding to port 0 makes the system pick a free port; it is read back and released so the
        ' server can listen on it.
        Dim objPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objPort.Start()
        intPort = CType(objPort.LocalEndpoint, Net.IPEndPoint).Port
        objPort.Stop()
        Using objServer As New SplashServer.SplashServer(strServed, "http://127.0.0.1:" & intPort & "/")
            objServer.Start()
            ' Points the client at the local server; the Finally block removes the value again so
            ' it does not leak into other tests.
            AppCustomization.Values("TechURL") = "http://127.0.0.1:" & intPort & "/tech/"
            Try
                Dim objPackage As WorksheetList = Server.FindAvailablePackage(objOffered.ID)
                Assert.Equal("Maths", objPackage.Name)
                Assert.True(Server.FetchPackageSync(objPackage))
            Finally
                AppCustomization.Values.Remove("TechURL")
            End Try
        End Using
        ' Compared only after the server is disposed, byte for byte against the served files.
        Assert.Equal(aPackage, File.ReadAllBytes(Path.Combine(objApp.SharedFolder, "packages", "maths.splpack")))
        Assert.Equal(aIndex, File.ReadAllBytes(Path.Combine(objApp.SharedFolder, "packages", "maths.splix")))
    End Sub

    ''' <summary>
    ''' A chunk that fails, or comes back short, is fetched again from the same place; a cancel is not
    ''' retried.
    ''' </summary>
    <Fact>
    Public Sub Chunk_FailedOrShort_IsFetchedAgain()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        ' The expected offsets below show 50000-byte chunks, so this is 100100 bytes: two full
        ' chunks and a last one of 100.
        Dim aData() As Byte = Bytes(Server.MAXSYNCHRONOUSCHUNK * 2 + 100, 3)
        Dim colCalls As New List(Of Integer)
        Dim strFile As String = Path.Combine(objApp.SharedFolder, "fetched.bin")
        Using frm As New frmDownloadProgress(1, aData.Length)
            ' The delegate is given a start and length and returns that range; every start is
            ' recorded.
            Server.FetchFileInChunks(strFile, aData.Length, frm,
                Function(intStart, intLength)
                    colCalls.Add(intStart)
                    ' The second request fails as a dropped connection would.
                    If colCalls.Count = 2 Then Throw New Net.WebException("Connection lost")
                    ' The third request returns one byte too few.
                    If colCalls.Count = 3 Then intLength -= 1
                    Return aData.Skip(intStart).Take(intLength).ToArray
                End Function)
        End Using
        ' Trace: 0 succeeds, 50000 throws, 50000 comes back short, 50000 succeeds, then 100000
        ' fetches the last 100 bytes.
        Assert.Equal({0, 50000, 50000, 50000, 100000}, colCalls.ToArray)
        ' The file matches the data, so the short chunk was not written into it.
        Assert.Equal(aData, File.ReadAllBytes(strFile))

        ' A cancel stops the download at once: no retry, and no success.
        colCalls.Clear()
        Using frm As New frmDownloadProgress(1, aData.Length)
            Assert.Throws(Of UserException)(Sub() Server.FetchFileInChunks(strFile, aData.Length, frm,
                Function(intStart, intLength)
                    colCalls.Add(intStart)
                    ' Setting Cancel inside the first request means it is seen before any second
                    ' one.
                    frm.Cancel = True
                    Return aData.Skip(intStart).Take(intLength).ToArray
                End Function))
        End Using
        Assert.Equal({0}, colCalls.ToArray)
    End Sub

    ''' <summary>
    ''' The program's speech goes to the speech component, which speaks the text (here into a sound
    ''' file).
    ''' </summary>
    <Fact>
    Public Sub Speech_SpokenByTheSpeechComponent()
        Dim objApp As AMApplication = TestApplication.Create("Ann")
        Dim strFolder As String = Path.Combine(objApp.SharedFolder, "speech")
        Environment.SetEnvironmentVariable("SPLASH_SPEECH_FOLDER", strFolder)
        Try
            Call New Speech2().Speak("seven")
            ' Speaking finishes after Speak returns, so the folder is polled every 100 ms for up
            ' to 30 seconds. AndAlso binds tighter than OrElse, so the loop ends on a .wav over
            ' 1000 bytes or on the deadline.
            Dim dtEnd As Date = Now.AddSeconds(30)
            Do Until Directory.Exists(strFolder) AndAlso Directory.GetFiles(strFolder, "*.wav").Any(Function(X) New FileInfo(X).Length > 1000) OrElse Now > dtEnd
                Threading.Thread.Sleep(100)
            Loop
        Finally
            Environment.SetEnvironmentVariable("SPLASH_SPEECH_FOLDER", Nothing)
        End Try
        ' If the deadline passed first, this fails.
        Assert.True(Directory.GetFiles(strFolder, "*.wav").Any(Function(X) New FileInfo(X).Length > 1000))
    End Sub

End Class
