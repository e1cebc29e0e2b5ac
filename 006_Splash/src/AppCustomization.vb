' Collects string settings into one shared dictionary, first from customize.xml beside the
' executable and then from the current user's Software\Splash! registry key, and answers lookups
' with caller-supplied defaults. LoadCustomisations must run before GetString, GetBoolean or
' GetBrowzableResourceFolder, since those only read Values. GetBrowzableResourceFolder uses the
' UserCannotBrowzeInstallation setting to decide whether a resource folder is used in place or
' copied once into a shared folder through CopyDirectory.
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Linq

Public Class AppCustomization
    ''' <summary>
    ''' Keyed by XML element name or registry value name with the default case-sensitive comparer;
    ''' nothing clears it, so a second load leaves the earlier entries in place.
    ''' </summary>
    Public Shared Values As New Dictionary(Of String, String)
    Public Shared Sub LoadCustomisations(ByVal strEXEFolder As String)

        Dim strCustomXMLPath As String = Path.Combine(strEXEFolder, "customize.xml")

        Try
            If File.Exists(strCustomXMLPath) Then
                Dim xml As XDocument = XDocument.Load(strCustomXMLPath)
                ' Only the direct children of the root's Values element are read, e.g.
                ' <Values><Title>Hi</Title></Values> gives Title -> Hi. A missing Values element,
                ' unreadable XML or a repeated element name throws into the empty Catch, and any
                ' entries added before the failure stay.
                For Each node As XElement In xml.Root.Element("Values").Elements()
                    Dim strKey As String = node.Name.ToString
                    Dim strValue As String = node.Value

                    Values.Add(strKey, strValue)
                Next
            End If
        Catch ex As Exception
            ' fail
        End Try

        Dim regFox As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Splash!")

        If regFox IsNot Nothing Then
            Try
                ' Registry values are added after the XML ones. A name already taken by
                ' customize.xml keeps its XML value. Non-string values are stored via ToString.
                For Each strHKey As String In regFox.GetValueNames()
                    Dim strValue As String = regFox.GetValue(strHKey).ToString
                    If Not Values.ContainsKey(strHKey) Then
                        Values.Add(strHKey, strValue)
                    End If
                Next
            Catch ex As Exception
                ' fail
            Finally
                regFox?.Dispose()
            End Try
        End If
    End Sub

    Public Shared Function GetString(ByVal strKey As String, Optional ByVal strDefault As String = "") As String
        If Not Values.ContainsKey(strKey) Then
            Return strDefault
        Else
            Return Values.Item(strKey)
        End If
    End Function

    Public Shared Function GetBoolean(ByVal strKey As String, Optional ByVal bolDefault As Boolean = False) As Boolean
        If Not Values.ContainsKey(strKey) Then
            Return bolDefault
        Else
            Dim v As String = Values.Item(strKey)
            Dim result As Boolean
            ' Boolean.TryParse accepts only True or False (any case, surrounding spaces allowed),
            ' so a stored "1" or "yes" yields bolDefault.
            If Not Boolean.TryParse(v, result) Then
                Return bolDefault
            Else
                Return result
            End If
        End If
    End Function


    Public Shared Function GetBrowzableResourceFolder(ByVal strFolder As String) As String
        ' When the flag is off or missing, the folder name is returned unchanged; otherwise a copy
        ' under Misc.AM.SharedFolder is used.
        If Not GetBoolean("UserCannotBrowzeInstallation", False) Then
            Return strFolder
        Else
            Dim strNewFolder As String = Path.Combine(Misc.AM.SharedFolder, strFolder)
            ' Only the top folder's existence is checked, so once it exists nothing from
            ' Misc.AM.ResFolder is copied again, even if files were added there later.
            If Not Directory.Exists(strNewFolder) Then
                Dim strResFolder As String = Path.Combine(Misc.AM.ResFolder, strFolder)
                CopyDirectory(strResFolder, strNewFolder)
            End If
            Return strNewFolder
        End If
    End Function

    Public Shared Sub CopyDirectory(ByVal sourceDirectory As String, ByVal targetDirectory As String)
        Dim diSource As New DirectoryInfo(sourceDirectory)
        Dim diTarget As New DirectoryInfo(targetDirectory)
        CopyAll(diSource, diTarget)
    End Sub

    ' see CopyDirectory
    Private Shared Sub CopyAll(ByVal source As DirectoryInfo, ByVal target As DirectoryInfo)
        ' CreateDirectory does nothing for an existing folder and CopyTo with True overwrites
        ' same-named files, so copying onto an existing tree merges into it.
        Directory.CreateDirectory(target.FullName)
        ' Copy each file into the new directory.
        For Each fi As FileInfo In source.GetFiles()
            fi.CopyTo(Path.Combine(target.FullName, fi.Name), True)
        Next

        ' Copy each subdirectory using recursion.
        For Each diSourceSubDir As DirectoryInfo In source.GetDirectories()
            Dim nextTargetSubDir As DirectoryInfo = target.CreateSubdirectory(diSourceSubDir.Name)
            CopyAll(diSourceSubDir, nextTargetSubDir)
        Next
    End Sub
End Class
