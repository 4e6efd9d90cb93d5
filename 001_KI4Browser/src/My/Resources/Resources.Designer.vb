Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("KI4Browser.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property constAboutBlankUrl() As String
            Get
                Return ResourceManager.GetString("constAboutBlankUrl", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constACTRemoteClassACTApp() As String
            Get
                Return ResourceManager.GetString("constACTRemoteClassACTApp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constACTRemoteIEComAssembly() As String
            Get
                Return ResourceManager.GetString("constACTRemoteIEComAssembly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constFileExtensionDll() As String
            Get
                Return ResourceManager.GetString("constFileExtensionDll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constPrefFile() As String
            Get
                Return ResourceManager.GetString("constPrefFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constPrefSubFolderProducer() As String
            Get
                Return ResourceManager.GetString("constPrefSubFolderProducer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constPrefSubFolderProduct() As String
            Get
                Return ResourceManager.GetString("constPrefSubFolderProduct", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constProductDisplayName() As String
            Get
                Return ResourceManager.GetString("constProductDisplayName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constProductName() As String
            Get
                Return ResourceManager.GetString("constProductName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constProtocolCmdConfig() As String
            Get
                Return ResourceManager.GetString("constProtocolCmdConfig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constProtocolCmdRubrik() As String
            Get
                Return ResourceManager.GetString("constProtocolCmdRubrik", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constProtocolName() As String
            Get
                Return ResourceManager.GetString("constProtocolName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errAnErrorOccurredWhileCreatingRemotingServerChannelForSingletonController() As String
            Get
                Return ResourceManager.GetString("errAnErrorOccurredWhileCreatingRemotingServerChannelForSingletonController", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errInApplication() As String
            Get
                Return ResourceManager.GetString("errInApplication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errMissingUrlForCommandLineArgumentX() As String
            Get
                Return ResourceManager.GetString("errMissingUrlForCommandLineArgumentX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errUnableToCreateObjectXFromAssemblyY() As String
            Get
                Return ResourceManager.GetString("errUnableToCreateObjectXFromAssemblyY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errUnableToGetTabPageForUrlX() As String
            Get
                Return ResourceManager.GetString("errUnableToGetTabPageForUrlX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errUnableToLoadConfigurationX() As String
            Get
                Return ResourceManager.GetString("errUnableToLoadConfigurationX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errUnableToSaveConfigurationX() As String
            Get
                Return ResourceManager.GetString("errUnableToSaveConfigurationX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errUnkwonCommandLineArgumentsX() As String
            Get
                Return ResourceManager.GetString("errUnkwonCommandLineArgumentsX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property imgArrowRightBlue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("imgArrowRightBlue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property imgBrowserTabRefresh() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("imgBrowserTabRefresh", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property imgBrowserTabStop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("imgBrowserTabStop", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property msgBrowserIsBusy() As String
            Get
                Return ResourceManager.GetString("msgBrowserIsBusy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgBrowserXStoppedRespondingAndWasThereForClosed() As String
            Get
                Return ResourceManager.GetString("msgBrowserXStoppedRespondingAndWasThereForClosed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgRefreshWithF5() As String
            Get
                Return ResourceManager.GetString("msgRefreshWithF5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property msgSwitchToX() As String
            Get
                Return ResourceManager.GetString("msgSwitchToX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property txtSource() As String
            Get
                Return ResourceManager.GetString("txtSource", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
