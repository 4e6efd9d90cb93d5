' Command-line tool that pins the .NET runtime used by a given executable by writing a
' supportedRuntime entry into that executable's .config file, or deletes that file when asked.
' Main parses the /F path and the optional /R option. It then either removes the config, or reads
' the installed product's folder from the registry, takes the file version of the first matching
' executable there, compares it with 9 and 15, and writes runtime 1.1, 2.0 or 4.0. Console output
' goes through the Dump helpers, which read localized text from the shared m_Res. The exit code is
' 0 on success and 1 on failure.
Imports System.Diagnostics
Imports System.Threading
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

Module ModMain

	''' <summary>
	''' Shared resource reader for every Dump call that prints localized text; Main must create it
	''' before any of them run.
	''' </summary>
	Dim m_Res As Res

	''' <summary>
	''' An option is a slash plus one letter, matched case-insensitively, with its value in the next
	''' argument.
	''' </summary>
	Private Const cOptionMarker As String = "/"
	Private Const cStringOptionApplicationPath As String = "f"
	Private Const cStringOptionUninstallConfigFile As String = "r"

	''' <summary>
	''' Order matters: SetCLRVersionForApplication uses &gt;= CLR4_0 to decide on the legacy
	''' activation attribute.
	''' </summary>
	Public Enum enmCLRVersion
		CLR1_1
		CLR2_0
		CLR4_0
	End Enum

	<STAThread()> _
	Public Function Main(ByVal Args() As String) As Integer
		Dim iReturnCode As Integer
		Dim sACTInstallFolder As String, sACTVersion As String
		Dim sStringOptionApplicationPath As String
		Dim sUninstallConfigFile As String

		Dim iCompareVersionResult As Integer

		m_Res = New Res("DotNetCheck.DotNetCheck")

		DumpTitle()
		DumpMsg(String.Empty)

		iReturnCode = 0

		' No arguments, or an empty /F value, only prints usage and waits; the return code stays
		' 0.
		Select Case Args.Length
			Case 0
				DumpInfo(Args)
				DumpEnter()
			Case Else
				Try
					sStringOptionApplicationPath = GetStringOption(Args, cStringOptionApplicationPath)
				Catch ex As Exception
					DumpError(ex.Message)
					Return 1
				End Try

				If sStringOptionApplicationPath.Length = 0 Then

					'-----------------------------------------------------------------
					' Dump help informations for user
					DumpInfo(Args)
					DumpEnter()

					'-----------------------------------------------------------------
					' Remove config file from application path
				ElseIf OptionExist(Args, cStringOptionUninstallConfigFile) Then
					' /R is acted on only with the value ALL, in any case; /R with another value
					' or none shows usage instead.
					sUninstallConfigFile = GetStringOption(Args, cStringOptionUninstallConfigFile)

					If String.Compare(sUninstallConfigFile, "all", True) = 0 Then
						iReturnCode = RemoveConfigFile(sStringOptionApplicationPath)
					Else
						'----------------------------------------------------------------
						' Dump help informations for user
						DumpInfo(Args)
						DumpEnter()
					End If

				Else

					'-----------------------------------------------------------------
					' Set CLR version for application from option on commandline
					sACTInstallFolder = getACTInstallationFolder()

					' An absent registry key or value yields an empty path, which also fails this
					' check.
					If Not Directory.Exists(sACTInstallFolder) Then
						DumpError(m_Res.GetText(Res.Text.ErrNoACTInstallationFolder))
						Return 1
					End If

					DumpMsg(m_Res.GetText(Res.Text.MsgACTInstallPath, sACTInstallFolder))

					sACTVersion = getActVersion(sACTInstallFolder)

					If sACTVersion.Length = 0 Then
						DumpError(m_Res.GetText(Res.Text.ErrNoACTApplicationVersion, sACTInstallFolder))
						Return 1
					End If

					DumpMsg(m_Res.GetText(Res.Text.MsgACTVersion, sACTVersion))
					iCompareVersionResult = compareVersion(sACTVersion, "9")

					If iCompareVersionResult = -1 Then
						Select Case compareVersion(sACTVersion, "15")
							Case -1 ' ACT version higher than 15
								iReturnCode = SetCLRVersionForApplication(sStringOptionApplicationPath, enmCLRVersion.CLR4_0)
							Case Else ' ACT version 15 (or lower)
								iReturnCode = SetCLRVersionForApplication(sStringOptionApplicationPath, enmCLRVersion.CLR2_0)
						End Select

					Else
						iReturnCode = SetCLRVersionForApplication(sStringOptionApplicationPath, enmCLRVersion.CLR1_1)
					End If

				End If

		End Select

		' Pause briefly on success so the last message can be read; failure paths have already
		' waited inside DumpError.
		If iReturnCode = 0 Then
			Thread.Sleep(1000)
		End If

		Return iReturnCode

	End Function

	''' <summary>
	''' Returns the argument after the first matching option. An option that is the last argument is
	''' passed over and scanning continues, and no match gives an empty string. Example: /f App.exe
	''' returns App.exe.
	''' </summary>
	Private Function GetStringOption(ByVal Args() As String, ByVal OptionChar As String) As String
		Dim i As Integer
		Dim s As String

		For i = 0 To Args.Length - 1
			If Args(i).IndexOf(cOptionMarker) = 0 Then
				If Args(i).Length = 2 Then
					s = Args(i).Chars(1)
					If s.ToLower = OptionChar.ToLower Then
						If i < Args.Length - 1 Then
							Return Args(i + 1)
						End If
					End If
				End If
			End If
		Next

		Return String.Empty

	End Function

	''' <summary>
	''' Same matching as GetStringOption but tests presence only, so /R without a value still
	''' counts.
	''' </summary>
	Private Function OptionExist(ByVal Args() As String, ByVal OptionChar As String) As Boolean
		Dim i As Integer
		Dim s As String

		For i = 0 To Args.Length - 1
			If Args(i).IndexOf(cOptionMarker) = 0 Then
				If Args(i).Length = 2 Then
					s = Args(i).Chars(1)
					If s.ToLower = OptionChar.ToLower Then
						Return True
					End If
				End If
			End If
		Next

		Return False

	End Function


#Region " Dump information for user... "

	Private Sub DumpMsg(ByVal MessageText As String)
		Console.WriteLine()
		Console.WriteLine(MessageText)
	End Sub

	''' <summary>
	''' Besides printing, waits about four seconds (one here, three in DumpEnter) so the error stays
	''' visible before the process exits.
	''' </summary>
	Private Sub DumpError(ByVal ErrorText As String)
		Console.WriteLine()
		Console.WriteLine(m_Res.GetText(Res.Text.WordError) & ": {0}", ErrorText)
		Console.WriteLine()
		Thread.Sleep(1000)
		DumpEnter()
	End Sub

	Private Sub DumpTitle()
		Console.WriteLine()
		Console.WriteLine("DotNetCheck © 2007-2015 by DalraRel")
		Thread.Sleep(500)
	End Sub

	Private Sub DumpInfo(ByVal Args() As String)
		Console.Write("Command: DotNetCheck ")
		' Command() echoes the raw argument string the tool was started with.
		Console.WriteLine(Command())
		Console.WriteLine(String.Empty)
		Console.WriteLine("Example: DotNetCheck /F ""ApplicationPath"" [/R ALL]")
	End Sub

	''' <summary>
	''' Reads no key: prints Wait and then six dots at half-second intervals, about three seconds in
	''' all.
	''' </summary>
	Private Sub DumpEnter()
		Dim i As Integer

		Console.WriteLine(String.Empty)
		Console.Write("Wait.")

		For i = 1 To 6
			Console.Write(".")
			Thread.Sleep(500)
		Next i
	End Sub

#End Region


#Region " Handle .config file for a application for ACT 2008 ... "

	''' <summary>Remove config file from application path</summary>
	''' <param name="sExeFile">Filename of Application</param>
	''' <returns>Return code</returns>
	''' <remarks></remarks>
	Private Function RemoveConfigFile(ByVal sExeFile As String) As Integer
		' The config path is the executable path plus .config; a missing file counts as failure
		' with code 1.
		Dim sConfigFile As String
		sConfigFile = sExeFile & ".config"

		If Not File.Exists(sConfigFile) Then
			DumpError(m_Res.GetText(Res.Text.ErrFileNotFound, sConfigFile))
			Return 1
		Else
			DumpMsg(m_Res.GetText(Res.Text.MsgFileExist, sConfigFile))
		End If

		Try
			File.Delete(sConfigFile)
		Catch ex As Exception
			DumpError(ex.Message)
			Return 1
		End Try

		DumpMsg(m_Res.GetText(Res.Text.MsgConfigFileRemoved, sConfigFile))

		Thread.Sleep(1000)

		Return 0

	End Function

	''' <summary>Set CLR version for ACT 2008 or higher application</summary>
	''' <param name="sFileApplication">Filename of Application</param>
	''' <param name="CLRVersion">CLR version selected</param>
	''' <returns>Return code</returns>
	''' <remarks></remarks>
	Private Function SetCLRVersionForApplication(ByVal sFileApplication As String, ByVal CLRVersion As enmCLRVersion) As Integer
		Dim XmlAttr As XmlAttribute
		Dim xmlDoc As XmlDocument
		Dim xmlNode As XmlNode
		Dim xmlNodeParent As XmlNode
		Dim sRuntimeVersion As String
		Dim sConfigFile As String

		' The executable itself must exist, even though only its .config is edited.
		If Not File.Exists(sFileApplication) Then
			DumpError(m_Res.GetText(Res.Text.ErrFileNotFound, sFileApplication))
			Return 1
		End If

		sConfigFile = sFileApplication & ".config"


		xmlDoc = New XmlDocument()

		' An existing config is loaded and edited in place; otherwise a new document with a
		' configuration root is built, and xmlNodeParent then holds that root.
		If File.Exists(sConfigFile) Then
			Try
				xmlDoc.Load(sConfigFile)
			Catch ex As Exception
				DumpError(m_Res.GetText(Res.Text.ErrLoadFile, sConfigFile))
				Return 1
			End Try
		Else
			xmlNodeParent = xmlDoc.CreateElement("configuration")
			xmlDoc.AppendChild(xmlNodeParent)
		End If

		' Only the first supportedRuntime is changed; when one exists, the startup element and its
		' attributes are left as they are.
		xmlNode = xmlDoc.SelectSingleNode("configuration/startup/supportedRuntime")

		If xmlNode Is Nothing Then
			xmlNode = xmlDoc.SelectSingleNode("configuration/startup")
			If xmlNode Is Nothing Then
				xmlNode = xmlDoc.CreateElement("startup")
				' Only a newly created startup element gets useLegacyV2RuntimeActivationPolicy,
				' and only for CLR 4.0.
				If CLRVersion >= enmCLRVersion.CLR4_0 Then
					XmlAttr = xmlDoc.CreateAttribute("useLegacyV2RuntimeActivationPolicy")
					XmlAttr.Value = "true"
					xmlNode.Attributes.Append(XmlAttr)
				End If
				' xmlNodeParent is still Nothing when the config was loaded from disk, so the
				' loaded root element is used.
				If xmlNodeParent Is Nothing Then xmlNodeParent = xmlDoc.DocumentElement
				xmlNodeParent.AppendChild(xmlNode)
			End If
			' From here xmlNodeParent is the startup element, found or new, and a fresh
			' supportedRuntime is added under it.
			xmlNodeParent = xmlNode
			xmlNode = xmlDoc.CreateElement("supportedRuntime")
			xmlNodeParent.AppendChild(xmlNode)
		End If

		XmlAttr = xmlNode.Attributes.ItemOf("version")
		If XmlAttr Is Nothing Then
			XmlAttr = xmlDoc.CreateAttribute("version")
			xmlNode.Attributes.Append(XmlAttr)
		End If

		Select Case CLRVersion
			Case enmCLRVersion.CLR1_1
				sRuntimeVersion = "v1.1.4322"
			Case enmCLRVersion.CLR2_0
				sRuntimeVersion = "v2.0.50727"
			Case enmCLRVersion.CLR4_0
				sRuntimeVersion = "v4.0"
		End Select

		DumpMsg(m_Res.GetText(Res.Text.MsgNETCLRVersion, sConfigFile, sRuntimeVersion))
		Thread.Sleep(1000)

		' The file is written only when the version value changes, so rerunning with the same
		' result leaves it untouched; a newly created attribute starts empty and so always
		' triggers a save.
		If XmlAttr.Value <> sRuntimeVersion Then
			XmlAttr.Value = sRuntimeVersion
			Try
				xmlDoc.Save(sConfigFile)
			Catch ex As Exception
				DumpError(m_Res.GetText(Res.Text.ErrSaveFile, sConfigFile) + vbCrLf + ex.Message)
				Return 1
			End Try
		End If

		Return 0

	End Function

#End Region

#Region " Routines for ACT version and location... "

	Private Function getACTInstallationFolder() As String

		Dim ACTSubkey As String = "SOFTWARE\ACT\Install"
		Dim ACTValue As String = "InstallPath"
		Dim InstallKey As RegistryKey

		' Reads InstallPath under HKLM; a missing key or value yields an empty string, and Using
		' disposes the key when it was opened.
		InstallKey = Registry.LocalMachine.OpenSubKey(ACTSubkey)
		Using InstallKey
			If Not InstallKey Is Nothing Then
				Return CType(InstallKey.GetValue(ACTValue, ""), String)
			Else
				Return ""
			End If
		End Using

	End Function

	Private Function getActVersion(ByVal sActPath As String) As String
		'returns the file version of the ACT application in the installation folder
		Dim sFile As String

		' Probes three executable names in order and returns the file version of the first that
		' exists, or an empty string when none does.
		If Not sActPath.EndsWith("\") Then sActPath &= "\"

		sFile = sActPath & "Act7.exe"
		If File.Exists(sFile) Then
			Return FileVersionInfo.GetVersionInfo(sFile).FileVersion
		End If

		sFile = sActPath & "Act8.exe"
		If File.Exists(sFile) Then
			Return FileVersionInfo.GetVersionInfo(sFile).FileVersion
		End If

		sFile = sActPath & "ActSage.exe"
		If File.Exists(sFile) Then
			Return FileVersionInfo.GetVersionInfo(sFile).FileVersion
		End If

		Return ""

	End Function

	''' <summary>
	''' Compares dotted versions part by part over the shorter length: -1 when the first is greater,
	''' 1 when smaller, 0 when equal, and -127 as soon as a part is not numeric. If all shared parts
	''' match, the one with more parts counts as greater, so 9.0 against 9 gives -1.
	''' </summary>
	Private Function compareVersion(ByVal sVersion1 As String, ByVal sVersion2 As String) As Integer
		Dim a1() As String = sVersion1.Split("."c)
		Dim a2() As String = sVersion2.Split("."c)
		Dim i, j, k As Integer

		If a1.GetLength(0) < a2.GetLength(0) Then
			k = a1.GetLength(0) - 1
		Else
			k = a2.GetLength(0) - 1
		End If

		For j = 0 To k
			If IsNumeric(a1(j)) And IsNumeric(a2(j)) Then
				i = CType(a2(j), Integer) - CType(a1(j), Integer)
				'-1 when version 1 > version 2  and
				' 0 when version 1 = version 2 and
				'+1 when version 1 < version 2
				If i < 0 Then Return (-1)
				If i > 0 Then Return (1)
			Else
				Return (-127)
			End If
		Next

		i = a2.GetLength(0) - a1.GetLength(0)

		If i < 0 Then Return -1
		If i > 0 Then Return 1
		If i = 0 Then Return 0

	End Function

#End Region

End Module
