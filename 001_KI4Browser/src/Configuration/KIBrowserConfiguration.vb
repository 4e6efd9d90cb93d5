Imports System.Xml.Serialization

Namespace Configuration

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The KIBrowserConfiguration holds the settings of the browser that are kept from one
    ''' start to the next, stored as XML in the file ModuleMain names.</summary>
    ''' <remarks></remarks>
    Public Class KIBrowserConfiguration

        Public FormMain As New Settings.FormMain

        '''--------------------------------------------------------------------------------------------------------
        ''' <summary>Reads the configuration from sFile. Without a file the defaults are used; a file that
        ''' cannot be read is reported and the defaults are used.</summary>
        ''' <remarks></remarks>
        Public Shared Function Load(ByVal sFile As String) As KIBrowserConfiguration
            If System.IO.File.Exists(sFile) Then
                Try
                    Using oStream As System.IO.Stream = System.IO.File.OpenRead(sFile)
                        Return DirectCast(New XmlSerializer(GetType(KIBrowserConfiguration)).Deserialize(oStream), KIBrowserConfiguration)
                    End Using
                Catch exp As Exception
                    MsgBox(String.Format(My.Resources.errUnableToLoadConfigurationX, sFile) + vbCrLf + exp.Message)
                End Try
            End If
            Return New KIBrowserConfiguration
        End Function

        '''--------------------------------------------------------------------------------------------------------
        ''' <summary>Writes the configuration to sFile, creating its folders; a failure is reported.</summary>
        ''' <remarks></remarks>
        Public Sub Save(ByVal sFile As String)
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(sFile))
                Using oStream As System.IO.Stream = System.IO.File.Create(sFile)
                    Call New XmlSerializer(GetType(KIBrowserConfiguration)).Serialize(oStream, Me)
                End Using
            Catch exp As Exception
                MsgBox(String.Format(My.Resources.errUnableToSaveConfigurationX, sFile) + vbCrLf + exp.Message)
            End Try
        End Sub

    End Class

End Namespace

Namespace Configuration.Settings

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The bounds of the main window; the defaults are the designer's window size.</summary>
    ''' <remarks></remarks>
    Public Class FormMain
        Public Top As Integer = 10
        Public Left As Integer = 10
        Public Width As Integer = 540
        Public Height As Integer = 420
    End Class

End Namespace
