' Shared helpers for the vendor web services: they build signed auto-login redirect URLs, fetch
' and cache the list of worksheet packages the licences allow, and download package files in
' chunks with progress and retries. AvailablePackages keeps the first server answer in a shared
' field, and FindAvailablePackage searches that cached list. FetchPackageSync runs DoFetchPackage
' on a background task while keeping the UI responsive. DoFetchPackage passes each file to
' FetchFileInChunks with a lambda over a service client that it owns until both files are done.
Imports System.Linq
Imports System.Xml.Serialization
Imports System.Web
Imports Splash.ResourceService

Public Class Server
	' Replaces ServerData for integrated server processing
	' Static methods only
	' Manages server communications

	Public Const Software As String = "am"
	Friend Const PRODUCT As String = "Splash2"

	''' <summary>
	''' Stays Nothing until AvailablePackages first succeeds, and nothing shown ever clears it.
	''' </summary>
	Private Shared g_colPackages As List(Of WorksheetList)

	''' <summary>
	''' Caps each chunk request: a 120000-byte file is fetched as 50000, 50000 and 20000 bytes.
	''' </summary>
	Public Const MAXSYNCHRONOUSCHUNK As Integer = 50000						' The bigbest block of data that can go to the server in one operation

	Friend Shared Language2 As String = System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName


	Friend Shared ReadOnly Property TechURL As String
		Get
			' customize.xml or the registry can point the program at another server
			Return AppCustomization.GetString("TechURL", "http://www.vendor.example/tech/")
		End Get
	End Property

	Friend Shared Function GetIntegratedRedirect(strDestination As String) As String

		' Facilitates automagic login to ITP
		' Send D to integrated website to login to the ITP controlpanel 
		' Send B to integrated website to login to continuing professional development section
		' Send C to integrated website to download worksheet packages and updates

		Dim lngTime As Long = Now.ToFileTimeUtc
		Dim objKey As System.Security.Cryptography.DSACryptoServiceProvider
		Dim aBytes() As Byte
		Dim strBase64 As String

		Try
			objKey = Licence.GetPrivateKey("C"c)

		Catch ex As Exception
			' Any failure to load the key becomes a user-facing error rather than a raw exception.
			Throw New UserException("Private key required for login not available", False)

		End Try

		' The 8-byte UTC file time is padded with zeros to 20 bytes, the size of a SHA-1 hash. The
		' time also travels in clear in the URL, so the server can rebuild the same bytes and
		' check the signature.
		aBytes = BitConverter.GetBytes(lngTime)
		ReDim Preserve aBytes(19)	 ' ready for SHA-1
		' Base64 can contain +, / and =, so it is URL-encoded before going into the query string.
		strBase64 = Convert.ToBase64String(objKey.CreateSignature(aBytes))
		Return TechURL & "/redirect.aspx?to=" & strDestination & "&time=" & lngTime.ToString & "&key=C&signature=" & HttpUtility.UrlEncode(strBase64)

	End Function

	Friend Shared Function AvailablePackages() As List(Of WorksheetList)
		' The universally available packages for which we have a compatible licence
		Dim strData As String
		Dim objSerialiser As XmlSerializer
		' If the service call or deserialisation throws, the field stays Nothing and the next call
		' tries again.
		If g_colPackages Is Nothing Then
			Using svc = ResourceService()
				strData = svc.GetAvailablePackages(Language2, Licence.Encryption.Encrypt(Licence.SerialiseList(Config.SystemConfig.Licences)), CSng(SoftwareVersion.Version.ToString))
				objSerialiser = New XmlSerializer(GetType(List(Of WorksheetList)))
				Misc.AM.Log.WriteLine("AvailablePackages returns: " + strData)
				Using objStream As New IO.StringReader(strData)
					g_colPackages = objSerialiser.Deserialize(objStream)
				End Using
			End Using
		End If
		Return g_colPackages
	End Function
	Friend Shared Function FindAvailablePackage(ID As Guid) As WorksheetList
		Return AvailablePackages.FirstOrDefault(Function(X) X.ID.Equals(ID))
	End Function

	Friend Shared Function FetchPackageSync(objPackage As WorksheetList) As Boolean
		' The progress form gets two steps, one per file, and the combined byte count of both
		' files.
		Using objProgress As New frmDownloadProgress(2, objPackage.IndexSize + objPackage.PackageSize)
			objProgress.Show()
			Dim t As Threading.Tasks.Task(Of Boolean) = Threading.Tasks.Task.Factory.StartNew(Function() DoFetchPackage(objPackage, objProgress))
			' Created, WaitingForActivation, WaitingToRun and Running all compare at or below
			' Running, so the loop ends once the task completes, faults or is cancelled. Pumping
			' messages lets the form repaint and register Cancel.
			While t.Status <= Threading.Tasks.TaskStatus.Running
				Threading.Thread.Sleep(200)
				Application.DoEvents()
			End While
			Return t.Result

		End Using

	End Function

	Private Shared Function DoFetchPackage(objPackage As WorksheetList, frmProgress As frmDownloadProgress) As Boolean
		Using svc = ResourceService()

			Dim strPath As String = Misc.AM.SharedFolder & FixDirSlash("\packages\")
			Try
				FetchFileInChunks(strPath & IO.Path.ChangeExtension(objPackage.Filename, "splpack"), objPackage.PackageSize, frmProgress, Function(s, l) svc.GetPackageChunk(IO.Path.GetFileNameWithoutExtension(objPackage.Filename), "splpack", objPackage.ID, objPackage.Version, s, l))
				FetchFileInChunks(strPath & IO.Path.ChangeExtension(objPackage.Filename, "splix"), objPackage.IndexSize, frmProgress, Function(s, l) svc.GetPackageChunk(IO.Path.GetFileNameWithoutExtension(objPackage.Filename), "splix", objPackage.ID, objPackage.Version, s, l))
				Return True
			Catch ex As Exception When Not Misc.AM.IsDebug
				LogSubError(ex, False, False, False)
				' Removes partial files so no half-written package and index pair is left behind.
				' Errors during deletion are ignored.
				Try
					IO.File.Delete(strPath & IO.Path.ChangeExtension(objPackage.Filename, "splpack"))
					IO.File.Delete(strPath & IO.Path.ChangeExtension(objPackage.Filename, "splix"))
				Catch
				End Try
				Return False
			End Try
		End Using

	End Function

	Public Delegate Function ChunkFunction(intStart As Integer, intLength As Integer) As Byte()

	Public Shared Function LicenceService() As Splash.SplashServices.LicenceServiceSoapClient
		Return New SplashServices.LicenceServiceSoapClient("LicenceServiceSoap", Server.TechURL.Replace("tech/", "integrated/licenceservice.asmx"))
	End Function

	Public Shared Function ResourceService() As Splash.ResourceService.ResourcesSoapClient
		Return New Splash.ResourceService.ResourcesSoapClient("ResourcesSoap", Server.TechURL & "Resources.asmx")
	End Function

	Public Shared Sub FetchFileInChunks(strSaveAs As String, intSize As Integer, frm As frmDownloadProgress, fnFetchChunk As ChunkFunction)
		Dim intNext As Integer = 0
		Dim intLoop As Integer = 0
		Dim intLength As Integer
		Dim aChunk() As Byte
		' FileMode.Create truncates any existing file.
		Using objStream As New IO.FileStream(strSaveAs, IO.FileMode.Create, IO.FileAccess.Write)
			Do
				Try
					' intNext survives a retry, so the loop resumes at the first chunk not yet
					' written.
					While intNext < intSize
						intLength = Math.Min(MAXSYNCHRONOUSCHUNK, intSize - intNext)
						aChunk = fnFetchChunk(intNext, intLength)
						' A chunk of the wrong length counts as a failure and goes through the
						' retry path.
						If aChunk.Length <> intLength Then Throw New Exception("Server returned incorrect data")
						objStream.Write(aChunk, 0, aChunk.Length)
						intNext += intLength
						frm.Increment(0, intLength)
						If frm.Cancel Then Throw New UserException("Cancelled", False)
					End While
					frm.Increment(1, 0)
					Return

				Catch ex As Exception
					' Retries happen while intLoop is 0 to 9, giving 11 attempts in all. A cancel
					' is also caught here, but frm.Cancel is set, so it is rethrown.
					If intLoop >= 10 OrElse frm.Cancel Then Throw
					frm.RetryPause(intLoop)
					intLoop += 1

				End Try

			Loop
		End Using
	End Sub

End Class
