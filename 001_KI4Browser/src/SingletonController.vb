Imports System.Runtime.Remoting
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Windows.Forms

<Serializable()> Public Class SingletonController
    Inherits MarshalByRefObject

    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Private Declare Auto Function IsIconic Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean
    'Benoetigt, da das Window nach IsIconic... nicht nach oben kommt.
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer
    Private Enum ShowWindowConstants As Integer
        SW_HIDE = &H0
        SW_SHOWNORMAL = &H1
        SW_NORMAL = &H1
        SW_SHOWMINIMIZED = &H2
        SW_SHOWMAXIMIZED = &H3
        SW_MAXIMIZE = &H3
        SW_SHOWNOACTIVATE = &H4
        SW_SHOW = &H5
        SW_MINIMIZE = &H6
        SW_SHOWMINNOACTIVE = &H7
        SW_SHOWNA = &H8
        SW_RESTORE = &H9
        SW_SHOWDEFAULT = &HA
        SW_FORCEMINIMIZE = &HB
        SW_MAX = &HB
    End Enum

    Private Shared m_TCPChannel As TcpChannel = Nothing
    Private Shared m_Mutex As Mutex = Nothing

    Private Delegate Sub StringDelegate(ByVal Value As String)
    Private Delegate Sub StringArrayDelegate(ByVal Value() As String)
    Private Delegate Sub VoidDelegate()

    ''' <summary>
    ''' Wird ausgeloest, wenn ein Client eine Nachricht hierhin sendet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub ReceiveDelegate(ByVal args() As String)

    Private Shared m_delReceive As ReceiveDelegate = Nothing

    Public Shared Property Receiver() As ReceiveDelegate
        Get
            Return m_delReceive
        End Get
        Set(ByVal value As ReceiveDelegate)
            m_delReceive = value
        End Set
    End Property

    ''' <summary>
    ''' Prueft, ob die Applikation aktuell nur einmal laeuft. Falls dem so ist, werden
    ''' gestartete Sekondaerapplikationen, welche der Hauptapplikation eine Arbeit
    ''' mitgeben wollen, empfangen.
    ''' </summary>
    ''' <param name="r"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IamFirst(ByVal r As ReceiveDelegate) As Boolean
        If IamFirst() Then
            Receiver = DirectCast([Delegate].Combine(Receiver, r), ReceiveDelegate)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Prueft,ob die Applikation aktuell nur einmal laeuft.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IamFirst() As Boolean
        'Determine whether or not an instance of this class is already running.  

        'Name Mutex
        Dim sMutexName As String = Assembly.GetExecutingAssembly().GetName(False).CodeBase
        sMutexName = sMutexName.Replace("\", "_") + "_" + GetFilteredUsername()

        m_Mutex = New Mutex(False, sMutexName)
        If m_Mutex.WaitOne(1, True) = True Then
            CreateInstanceChannel()
            Return True
        Else
            m_Mutex.Close()
            m_Mutex = Nothing
            Return False
        End If
    End Function

    ''' <summary>
    ''' Zeigt die erste Instanz der vorliegenden Applikation in den Vordergrund.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ShowFirstInstance()

        If Application.OpenForms.Count > 0 Then
            If Application.OpenForms.Item(0).InvokeRequired Then
                Application.OpenForms(0).BeginInvoke(New VoidDelegate(AddressOf ShowFirstInstance))
            Else
                Dim ptr As IntPtr = Application.OpenForms(Application.OpenForms.Count - 1).Handle

                'Prueft, ob das Window "Minimized" ist
                If IsIconic(ptr) Then
                    'Stellt das Window WIEDER her (falls es "Minimized" war)
                    ShowWindow(ptr, ShowWindowConstants.SW_RESTORE)
                Else
                    'Zeigt das Window im aktuellen Zustand.
                    ShowWindow(ptr, ShowWindowConstants.SW_SHOW)
                    Application.OpenForms.Item(Application.OpenForms.Count - 1).TopMost = True
                End If

                'Aktiviert das Hauptwindow und fuehrt es nach vorne.
                System.Threading.Thread.Sleep(500)
                Application.OpenForms.Item(Application.OpenForms.Count - 1).TopMost = False
                SetForegroundWindow(ptr)
                Application.OpenForms.Item(Application.OpenForms.Count - 1).Activate()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Will eine Datei in der ersten Applikation editiert sehen.
    ''' </summary>
    ''' <param name="aValue"></param>
    ''' <remarks></remarks>
    Public Shared Sub BrowseFirstInstance(ByVal aValue() As String)
        If Application.OpenForms.Count > 0 Then
            If Application.OpenForms.Item(0).InvokeRequired Then
                Application.OpenForms(0).BeginInvoke(New StringArrayDelegate(AddressOf BrowseFirstInstance), New Object() {aValue})
            Else
                ModuleMain.frmMain.RunCommand(getArrayAsList(aValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the given values as list.
    ''' </summary>
    ''' <param name="aValue">The values to add to the list.</param>
    ''' <returns>The populated list.</returns>
    ''' <remarks></remarks>
    Private Shared Function getArrayAsList(ByVal aValue() As String) As List(Of String)
        Dim Result As List(Of String) = New List(Of String)()

        If Not aValue Is Nothing AndAlso Not aValue.Length = 0 Then
            For i As Integer = 0 To aValue.Length - 1
                Result.Add(aValue(i))
            Next
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Liefert den User-Filtered-Namen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetFilteredUsername() As String
        Dim sb As New System.Text.StringBuilder

        Dim UserName As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"

        For i As Integer = 0 To System.Environment.UserName.Length - 1
            If UserName.IndexOf(System.Environment.UserName(i)) >= 0 Then
                sb.Append(System.Environment.UserName(i))
            End If
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Mit dieser Funktion wird der/die Server-Channel erstellt. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub CreateInstanceChannel()
        'Create instance channel

        Try
            'Create Channel Name
            Dim sChannelName As String = "SingletonController_" + GetFilteredUsername()

            'Initialize TCPChannel 
            Dim oProps As New Hashtable()
            oProps("port") = 0
            oProps("bindTo") = "127.0.0.1"
            m_TCPChannel = New TcpChannel(oProps, Nothing, Nothing)
            ChannelServices.RegisterChannel(m_TCPChannel, True)
            RemotingConfiguration.RegisterWellKnownServiceType(Type.GetType("KI4Browser.SingletonController"), sChannelName, WellKnownObjectMode.SingleCall)

            Dim sURL As String = m_TCPChannel.GetUrlsForUri(sChannelName)(0)
            SaveURLToRegistry(sURL)

        Catch exp As Exception
            MsgBox(My.Resources.errAnErrorOccurredWhileCreatingRemotingServerChannelForSingletonController + vbCrLf + exp.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Speichert die gegebene URL im Registry.
    ''' </summary>
    ''' <param name="sURL"></param>
    ''' <remarks></remarks>
    Private Shared Sub SaveURLToRegistry(ByVal sURL As String)
        Dim sPath As String = String.Format("SOFTWARE\Jalnelia-Solsanor\Remoting\{0}", "KI4Browser")
        Dim sKey As String = "RemotingURL"

        Try
            Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(sPath)
                oKey.SetValue(sKey, sURL)
            End Using

        Catch exp As Exception
            MsgBox(String.Format("Es konnte nicht der Wert '{0}' in der Registry unter 'HKCU\{1}\{2}' gesetzt werden.", sURL, sPath, sKey) + vbCrLf + exp.Message, MsgBoxStyle.Information)

        End Try

    End Sub

    Private Shared Function LoadURLFromRegistry() As String
        Dim sPath As String = String.Format("SOFTWARE\Jalnelia-Solsanor\Remoting\{0}", "KI4Browser")
        Dim sKey As String = "RemotingURL"

        Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sPath)
            If Not oKey Is Nothing Then
                Return CStr(oKey.GetValue(sKey, String.Empty))
            End If
        End Using
        Return String.Empty
    End Function

    Public Shared Sub Cleanup()

        'The application is terminating.  Release the Mutex.
        If Not m_Mutex Is Nothing Then
            m_Mutex.Close()
        End If

        If Not m_TCPChannel Is Nothing Then
            m_TCPChannel.StopListening(Nothing)
        End If

        m_Mutex = Nothing
        m_TCPChannel = Nothing

    End Sub

    Public Shared Sub Send(ByVal s() As String)
        Dim oSC As SingletonController = Nothing
        Dim oTCPChannel As TcpChannel = New TcpChannel()

        Dim sURL As String = LoadURLFromRegistry()

        ChannelServices.RegisterChannel(oTCPChannel, True)

        Try
            'Get the remote object
            oSC = CType(Activator.GetObject(GetType(SingletonController), sURL), SingletonController)
        Catch exp As Exception
            MsgBox("Es ist  ein Fehler beim Erstellen des Remoting-Client-Channels aufgetreten." + vbCrLf + exp.Message)

        End Try

        'Now you can call any of the methods of the server object

        If Not oSC Is Nothing Then oSC.Receive(s) 'Neue Applikationsinstanz sendet eine Arbeit
    End Sub


    Public Sub Receive(ByVal s() As String)
        m_delReceive.Invoke(s)
    End Sub

End Class
