''' <summary>
''' Wraps a ResourceManager over the assembly that contains Res and returns localized strings keyed
''' by the names of the Text enum members. GetText fetches the raw string through XStr, then fills
''' its {n} placeholders from its arguments. Lookup or formatting errors are shown in a message box
''' instead of being thrown.
''' </summary>
Public Class Res

	Private m_ResMan As System.Resources.ResourceManager

	Public Sub New(ByVal ResName As String)
		' ResName is the resource base name, as Main passes DotNetCheck.DotNetCheck.
		m_ResMan = New System.Resources.ResourceManager(ResName, Me.GetType().Assembly)
	End Sub

	Public Function GetText(ByVal ResText As Text, ByVal ParamArray arg() As String) As String
		Dim s As String
		Dim aText As String

		aText = XStr(ResText)
		Try
			' Placeholders {0}, {1} and so on take the arguments in order; Main passes paths and
			' versions this way.
			s = String.Format(aText, arg)
		Catch ex As Exception
			MsgBox("Fehler bei ResourceText '" & ResText.ToString & "'." & Environment.NewLine & Environment.NewLine & ex.ToString)
		End Try
		Return s
	End Function

	Private Function XStr(ByVal ResText As Text) As String
		Dim s, aText As String

		aText = ResText.ToString
		Try
			' Keys are the enum member names, so renaming a member requires renaming its resource
			' entry; a missing key falls back to the text ResourceText(name).
			s = m_ResMan.GetObject(aText).ToString
		Catch ex As Exception
			MsgBox("Fehler bei ResourceText '" & aText & "'." & Environment.NewLine & ex.ToString)
			s = "ResourceText(" & aText & ")"
		End Try
		Return s
	End Function

#Region "General application resources"
	''' <summary>
	''' Member names serve as resource keys; the numeric values play no part in lookup.
	''' </summary>
	Public Enum Text As Integer
		WordError

		FoldernamePlugins

		ErrFileNotFound
		ErrLoadFile
		ErrSaveFile
		ErrNoACTInstallationFolder
		ErrNoACTApplicationVersion
		ErrNoACTPluginFolder
		ErrACTApplicationIsRunning
		ErrCopyPluginFile
		ErrRemovePluginFile

		MsgFileAlreadyRemoved
		MsgPressEnter
		MsgFileInstalled
		MsgInstallingPlugin
		MsgRemovingPlugin
		MsgFileRemoved
		MsgACTInstallPath
		MsgACTVersion
		MsgNETCLRVersion
		MsgFileExist
		MsgConfigFileRemoved
	End Enum
#End Region

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#Region "General application bitmap resources"
	Public Enum enmResBitmap As Integer
		Leer
	End Enum
#End Region

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#Region "General application icon resources"
	Public Enum enmResIcon As Integer
		icoMSLogo
		icoPlugin
	End Enum
#End Region
End Class
