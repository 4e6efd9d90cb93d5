Public Class KundenInfoURLManager

#Region "Member variables"

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The URL used by the KI browser.</summary>
    ''' <remarks></remarks>
    Private m_sURL As String

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The command to open a config.</summary>
    ''' <remarks></remarks>
    Private m_sConfig As String

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The command to open a module.</summary>
    ''' <remarks></remarks>
    Private m_sRubrik As String

#End Region

#Region "ctor"

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The constructor used to create a new instance of this class using
    ''' default values as initalizied within this constructor.</summary>
    ''' <remarks></remarks>
    Public Sub New()

        'Get the url used to open the web.
        m_sURL = String.Format("{0}://{1}/{2}", My.Resources.constProtocolName, My.Resources.constProtocolCmdRubrik, My.Resources.constProductName)

        'The first argument after the - should be the command to start.
        'E.g. KundenInfo -r Kontakt or KundenInfo -r Kunden
        m_sConfig = My.Resources.constProtocolCmdConfig
        m_sRubrik = My.Resources.constProductName

    End Sub

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The constructor creates a new instance of this class based on the URL
    ''' parameter.</summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal URL As String)
        Me.New()
        m_sURL = URL.Trim()
        ParseURL()
    End Sub

#End Region

#Region "Command line parsing"

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The parseURL function parses the URL string and returnes the result
    ''' in a more understandable form for this application.</summary>
    ''' <remarks></remarks>
    Private Sub ParseURL()

        Dim sHeader As String = String.Format("{0}://", My.Resources.constProtocolName)

        If m_sURL = String.Empty Then

        ElseIf m_sURL.ToLower().IndexOf(sHeader.ToLower()) = 0 Then

            Dim sCmd As String = m_sURL.Substring(sHeader.Length)
            If sCmd.Trim() <> String.Empty Then
                'Start with the command line arguments
                Dim aArgs As String() = sCmd.Split("/ ".ToCharArray(), 10, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To aArgs.Length - 1
                    If String.Compare(aArgs(i), My.Resources.constProtocolCmdRubrik, True) = 0 AndAlso i < aArgs.Length - 1 Then
                        'aArgs(i + 1) contains the modul
                        m_sRubrik = aArgs(i + 1)
                        i += 1
                    End If
                    If String.Compare(aArgs(i), My.Resources.constProtocolCmdConfig, True) = 0 AndAlso i < aArgs.Length - 1 Then
                        'aArgs(i + 1) contains the config
                        m_sConfig = aArgs(i + 1)
                        i += 1
                    End If
                Next
            End If

            If m_sConfig = String.Empty Then m_sConfig = My.Resources.constProtocolCmdConfig
            If m_sRubrik = String.Empty Then m_sRubrik = My.Resources.constProductName

        End If

    End Sub

#End Region

#Region "Public properties"

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The Config property contains the name of the configuration.</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Config() As String
        Get
            Return m_sConfig
        End Get
    End Property

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The Rubrik property contains the name of the rubrik or module to
    ''' work with within this browser.</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Rubrik() As String
        Get
            Return m_sRubrik
        End Get
    End Property

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The URL property contains the string representation of this object.</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property URL() As String
        Get
            Return m_sURL
        End Get
    End Property


#End Region

End Class
