' Builds tab-separated diagnostic text about the running assembly, its security evidence and
' zones, the thread's identity and the registered .NET Remoting channels, and replaces any
' registered "tcp" channel with a fresh one. The public methods gather data and pass each name and
' value through GetNameValueInfo, so every report line has the form "Name<TAB>Value". Lines are
' joined in a StringBuilder and returned as one string. Errors are caught inside each method and
' either shown in a message box or added to the report as an "Error in …" line instead of being
' thrown. All members are Shared, and no state is kept between calls.
Imports System.Text
Imports System.Security
Imports System.Security.Policy
Imports System.Security.Principal
Imports System.Runtime.Remoting.Channels
Imports System.Threading

Public Class AssemblyAnalyse


#Region " PUBLISHed "

    ''' <summary>
    ''' Swaps any channel named "tcp" for a new TcpChannel. Remoting refuses to register a second
    ''' channel under a name already in use, so the old one must be gone first. Each failure is
    ''' shown with MsgBox and ends the method without throwing.
    ''' </summary>
    Public Shared Sub CreateMyTCPChannel()
        ' Eine vorhandenen TCP Channel deregistrieren
        Dim chan As IChannel = ChannelServices.GetChannel("tcp")
        If chan IsNot Nothing Then
            Try
                ' Deregistrieren des Custom Remote Call TCP Channels
                ChannelServices.UnregisterChannel(chan)
            Catch ex As Exception
                MsgBox("Beim Deregistrien des Remoting TCP-Channels ist ein Fehler aufgetreten." & vbCrLf & ex.Message)
                Exit Sub
            End Try

            ' Checks again after unregistering, because registering while a "tcp" channel still
            ' exists would fail.
            If ChannelServices.GetChannel("tcp") IsNot Nothing Then
                MsgBox("Der bereits vorhanden Remoting TCP-Channels ließ sich nicht deregistrieren.")
                Exit Sub
            End If
        End If

        ' Create client channel.
        Dim oTcpCh As New System.Runtime.Remoting.Channels.Tcp.TcpChannel()

        ' The parameterless TcpChannel opens no listening port and is named "tcp" by default, so
        ' it replaces the channel removed above. The False argument registers it without requiring
        ' security.
        Try
            ' Register the channel 
            ChannelServices.RegisterChannel(oTcpCh, False)

        Catch ex As Exception
            MsgBox("Beim Registrien des Remoting TCP-Channels ist ein Fehler aufgetreten." & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the full report: the calling and executing assemblies, the thread context, the
    ''' evidence lines from the private GetSecurityZoneInfo overload, the identity lines and one
    ''' block per registered channel. An exception stops the report at that point, but the lines
    ''' written so far are kept and the error line is added after them.
    ''' </summary>
    Public Shared Function GetAssemblyInfo() As String
        Dim sbInfo As New StringBuilder
        Dim aArrayValues() As String

        Try
            ' GetCallingAssembly names the assembly of the code that called GetAssemblyInfo, not
            ' this class.
            sbInfo.AppendLine(GetNameValueInfo("Assembly Calling", System.Reflection.Assembly.GetCallingAssembly.FullName))
            sbInfo.AppendLine(GetNameValueInfo("Assembly Executing", System.Reflection.Assembly.GetExecutingAssembly.FullName))
            sbInfo.AppendLine(GetNameValueInfo("Assembly Executing Location", System.Reflection.Assembly.GetExecutingAssembly.Location))
            ' Erfasse Context Informationen
            sbInfo.AppendLine(GetNameValueInfo("ThreadContext", System.Threading.Thread.CurrentContext))

            sbInfo.AppendLine(GetSecurityZoneInfo(System.Reflection.Assembly.GetExecutingAssembly))
            ' Identity 
            sbInfo.AppendLine(GetNameValueInfo("ThreadPrincipalIdentity", System.Threading.Thread.CurrentPrincipal.Identity.GetType.FullName))
            sbInfo.AppendLine(GetIdentityInfo(System.Threading.Thread.CurrentPrincipal.Identity))

            ' Gives the channel count first, so the per-channel blocks below can be matched
            ' against it.
            sbInfo.AppendLine(GetNameValueInfo("ChannelServices", ChannelServices.RegisteredChannels.Length))

            Dim oChan As IChannel
            For Each oChan In ChannelServices.RegisteredChannels
                sbInfo.AppendLine(GetNameValueInfo("RegisteredChannel", oChan.GetType.FullName))
                sbInfo.AppendLine(GetNameValueInfo("- Name", oChan.ChannelName))
                sbInfo.AppendLine(GetNameValueInfo("- Priority", oChan.ChannelPriority))

                ' Cases match the exact runtime type name. Channel types other than the two
                ' listed, including subclasses, get only the three general lines above.
                Select Case oChan.GetType.FullName
                    Case "System.Runtime.Remoting.Channels.Tcp.TcpChannel"
                        ' Late-bound through CObj, so IsSecured is resolved at run time.
                        sbInfo.AppendLine(GetNameValueInfo("- IsSecured", CObj(oChan).IsSecured))

                        ' ChannelData is Nothing when the channel is not listening, for example a
                        ' client-only TcpChannel, so no URI lines are written then.
                        If CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpChannel).ChannelData Is Nothing = False Then
                            Select Case CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpChannel).ChannelData.GetType.ToString
                                Case "System.Runtime.Remoting.Channels.ChannelDataStore"
                                    ' The String array of URIs is passed to GetArrayInfo's
                                    ' Object() parameter through array covariance.
                                    aArrayValues = CType(CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpChannel).ChannelData, System.Runtime.Remoting.Channels.ChannelDataStore).ChannelUris
                                    sbInfo.AppendLine(GetArrayInfo("- URI", aArrayValues))
                                Case Else
                                    sbInfo.AppendLine(GetNameValueInfo("- Data", CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpChannel).ChannelData))
                            End Select
                        End If

                    ' Same handling as the TcpChannel case, for a channel that only acts as a
                    ' server.
                    Case "System.Runtime.Remoting.Channels.Tcp.TcpServerChannel"
                        sbInfo.AppendLine(GetNameValueInfo("- IsSecured", CObj(oChan).IsSecured))
                        If CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpServerChannel).ChannelData Is Nothing = False Then
                            Select Case CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpServerChannel).ChannelData.GetType.ToString
                                Case "System.Runtime.Remoting.Channels.ChannelDataStore"
                                    aArrayValues = CType(CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpServerChannel).ChannelData, System.Runtime.Remoting.Channels.ChannelDataStore).ChannelUris
                                    sbInfo.AppendLine(GetArrayInfo("- URI", aArrayValues))
                                Case Else
                                    sbInfo.AppendLine(GetNameValueInfo("- Data", CType(oChan, System.Runtime.Remoting.Channels.Tcp.TcpServerChannel).ChannelData))
                            End Select
                        End If

                End Select
            Next

        Catch ex As Exception
            sbInfo.AppendLine(GetNameValueInfo("Error in GetAssemblyInfo", ex.Message))
        End Try

        Return sbInfo.ToString
    End Function

    ''' <summary>
    ''' Joins the SecurityZone names of every Zone object in the assembly's evidence, with no
    ''' separator between them. The result is an empty string when there is no Zone evidence. If
    ''' enumeration fails, the exception message is returned instead.
    ''' </summary>
    Public Shared Function GetCurrentSecurityZone(ByVal oAssembly As System.Reflection.Assembly) As String
        Dim obj As Object
        Dim sbInfo As New StringBuilder
        Dim oZone As Zone

        Try
            For Each obj In oAssembly.Evidence
                Select Case obj.GetType.ToString
                    Case "System.Security.Policy.Zone"
                        oZone = CType(obj, Security.Policy.Zone)
                        sbInfo.Append(oZone.SecurityZone.ToString)
                End Select
            Next
        Catch ex As Exception
            sbInfo.Append(ex.Message)
        End Try

        Return sbInfo.ToString
    End Function

    ''' <summary>
    ''' Asks the security manager for the zones and origins on the current call stack and writes two
    ''' report lines: "SecurityZones" and "URLIdentityPermissions".
    ''' </summary>
    Public Shared Function GetSecurityZoneInfo() As String

        Dim sbInfo As New StringBuilder

        Dim oPermission As Object
        Dim SecurityZones As ArrayList = Nothing
        Dim IdentityPermissions As ArrayList = Nothing
        Dim SecurityZone As System.Security.SecurityZone

        Try
            System.Security.SecurityManager.GetZoneAndOrigin(SecurityZones, IdentityPermissions)

            ' If a list comes back Nothing, the value stays empty and GetNameValueInfo writes
            ' "Empty".
            Dim sZones As String = String.Empty
            If Not SecurityZones Is Nothing Then
                Dim iLength As Integer = SecurityZones.Count
                ' The count comes first and each name follows with a trailing space. One
                ' MyComputer zone gives "1MyComputer " and, after Trim, "1MyComputer".
                sZones = iLength.ToString
                For Each SecurityZone In SecurityZones
                    sZones &= SecurityZone.ToString & " "
                Next
            End If
            sbInfo.AppendLine(GetNameValueInfo("SecurityZones", sZones.Trim))

            Dim sIDP As String = String.Empty
            If Not IdentityPermissions Is Nothing Then
                Dim iLength As Integer = IdentityPermissions.Count
                sIDP = iLength.ToString
                For Each oPermission In IdentityPermissions
                    sIDP &= oPermission.ToString & " "
                Next
            End If
            sbInfo.AppendLine(GetNameValueInfo("URLIdentityPermissions", sIDP.Trim))

        Catch ex As Exception
            sbInfo.AppendLine(GetNameValueInfo("Error in GetSecurityZoneInfo", ex.Message))
        End Try

        Return sbInfo.ToString
    End Function


#End Region
#Region " NOT PUBLISHed"

    ''' <summary>
    ''' Overload of the public parameterless version that reads one assembly's evidence instead of
    ''' the call stack. It writes the evidence count, then one "Evidence" line per object with its
    ''' type name. Zone, Url and StrongName get an extra detail line.
    ''' </summary>
    Private Shared Function GetSecurityZoneInfo(ByVal oAssembly As System.Reflection.Assembly) As String

        Dim sbInfo As New StringBuilder

        Dim obj As Object

        Dim oHash As Security.Policy.Hash
        Dim oStrongName As Security.Policy.StrongName
        Dim oUrl As Security.Policy.Url
        Dim oZone As Zone

        Try
            sbInfo.AppendLine(GetNameValueInfo("EvidenceCount", oAssembly.Evidence.Count))

            For Each obj In oAssembly.Evidence
                sbInfo.AppendLine(GetNameValueInfo("Evidence", obj.GetType.ToString))

                Select Case obj.GetType.ToString
                    Case "System.Security.Policy.Zone"
                        oZone = CType(obj, Security.Policy.Zone)
                        sbInfo.AppendLine(GetNameValueInfo("- Zone", oZone.SecurityZone.ToString))

                    Case "System.Security.Policy.Url"
                        oUrl = CType(obj, Security.Policy.Url)
                        sbInfo.AppendLine(GetNameValueInfo("- URL", oUrl.Value))

                    Case "System.Security.Policy.StrongName"
                        oStrongName = CType(obj, Security.Policy.StrongName)
                        sbInfo.AppendLine(GetNameValueInfo("- StrongName", oStrongName.Name.Trim))

                    Case "System.Security.Policy.Hash"
                        oHash = CType(obj, Security.Policy.Hash)

                End Select
            Next
        Catch ex As Exception
            sbInfo.AppendLine(GetNameValueInfo("Error in GetSecurityZoneInfo(of Assembly)", ex.Message))
        End Try

        Return sbInfo.ToString

    End Function

    ''' <summary>
    ''' Writes detail lines only when the identity's type name is exactly WindowsIdentity or
    ''' GenericIdentity. Any other type, including subclasses, adds nothing. A Nothing identity
    ''' raises an exception, which becomes an error line.
    ''' </summary>
    Private Shared Function GetIdentityInfo(ByVal oIdentity As System.Security.Principal.IIdentity) As String
        Dim sbInfo As New StringBuilder
        Dim oWindowsIdentity As WindowsIdentity
        Dim oGenericIdentity As GenericIdentity

        Try
            Select Case oIdentity.GetType.ToString
                Case "System.Security.Principal.WindowsIdentity"
                    oWindowsIdentity = CType(oIdentity, Security.Principal.WindowsIdentity)
                    sbInfo.AppendLine(GetNameValueInfo("- AuthenticationType", oWindowsIdentity.AuthenticationType))
                    sbInfo.AppendLine(GetNameValueInfo("- IsAuthenticated", oWindowsIdentity.IsAuthenticated))
                    sbInfo.AppendLine(GetNameValueInfo("- Name", oWindowsIdentity.Name))
                    sbInfo.AppendLine(GetNameValueInfo("- ImpersonationLevel", oWindowsIdentity.ImpersonationLevel))
                    sbInfo.AppendLine(GetNameValueInfo("- IsAnonymous", oWindowsIdentity.IsAnonymous))
                    ' Owner and User are SecurityIdentifier values, so their ToString gives the
                    ' SID text, or "Nothing" when absent.
                    sbInfo.AppendLine(GetNameValueInfo("- Owner SID", oWindowsIdentity.Owner))
                    sbInfo.AppendLine(GetNameValueInfo("- User SID", oWindowsIdentity.User))
                    Dim oGroup As System.Security.Principal.IdentityReference
                    ' Writes one "- Group" line per group SID in the Windows token.
                    For Each oGroup In oWindowsIdentity.Groups
                        sbInfo.AppendLine(GetNameValueInfo("- Group", oGroup.Value))
                    Next

                Case "System.Security.Principal.GenericIdentity"
                    oGenericIdentity = CType(oIdentity, Security.Principal.GenericIdentity)
                    sbInfo.AppendLine(GetNameValueInfo("- AuthenticationType", oGenericIdentity.AuthenticationType))
                    sbInfo.AppendLine(GetNameValueInfo("- IsAuthenticated", oGenericIdentity.IsAuthenticated))
                    sbInfo.AppendLine(GetNameValueInfo("- Name", oGenericIdentity.Name))

            End Select
        Catch ex As Exception
            sbInfo.AppendLine(GetNameValueInfo("Error in GetIdentityInfo", ex.Message))
        End Try

        Return sbInfo.ToString
    End Function

    ''' <summary>
    ''' Writes one line per element, with the index added to the name. For "- URI" and two values,
    ''' this gives "- URI(0)&lt;TAB&gt;first" and "- URI(1)&lt;TAB&gt;second". A Nothing array gives
    ''' an empty string.
    ''' </summary>
    Private Shared Function GetArrayInfo(ByVal Name As String, ByVal aValues() As Object) As String
        Dim iIdx As Integer
        Dim sbInfo As New StringBuilder
        If Not aValues Is Nothing Then
            For iIdx = 0 To aValues.Length - 1
                sbInfo.AppendLine(GetNameValueInfo(Name & "(" & iIdx & ")", aValues(iIdx)))
            Next
        End If
        Return sbInfo.ToString
    End Function

    ''' <summary>
    ''' Formats one report line. Nothing and values whose ToString is empty are written as the words
    ''' "Nothing" and "Empty", so they stay visible in the output. For example, ("- Priority", 1)
    ''' gives "- Priority&lt;TAB&gt;1".
    ''' </summary>
    Private Shared Function GetNameValueInfo(ByVal Name As String, ByVal Value As Object) As String
        If Value Is Nothing Then
            Return Name & vbTab & "Nothing"
        ElseIf Value.ToString = String.Empty Then
            Return Name & vbTab & "Empty"
        Else
            Return Name & vbTab & Value.ToString
        End If
    End Function

    ''' <summary>
    ''' Same indexed-line layout as GetArrayInfo, but for an array of collections. Each element is
    ''' passed to GetNameValueInfo as a whole, so its line shows the collection's ToString, not its
    ''' items.
    ''' </summary>
    Private Shared Function GetCollectionInfo(ByVal Name As String, ByVal oCollection() As System.Collections.ICollection) As String
        Dim iIdx As Integer
        Dim sbInfo As New StringBuilder
        If Not oCollection Is Nothing Then
            For iIdx = 0 To oCollection.Length - 1
                sbInfo.AppendLine(GetNameValueInfo(Name & "(" & iIdx & ")", oCollection.GetValue(iIdx)))
            Next
        End If
        Return sbInfo.ToString
    End Function

#End Region

End Class
