' Gives strongly typed access to the string resources embedded in this assembly under the base
' name BraviRia.BraviRia. A single shared ResourceManager is created on first use and reused by
' every property. Each string property looks up the entry whose key matches the property name and
' passes the shared Culture value, so setting Culture once changes the language of every later
' lookup. When Culture is Nothing, ResourceManager falls back to the thread's current UI culture.
' A key missing from the resources yields Nothing rather than an error.
Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class BraviRia
        
        ''' <summary>
        ''' Cached manager; it is Nothing until ResourceManager is first read and is never reset
        ''' afterwards.
        ''' </summary>
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        ''' <summary>
        ''' Culture override shared by every lookup; Nothing means the current UI culture is used.
        ''' </summary>
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        ''' <summary>
        ''' The class has only Shared members, so no instance is needed to read any resource.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' Creation is lazy and takes no lock. Two threads reading at once can each build a
                ' manager, and the later assignment is kept; both read the same resources, so
                ' lookups return the same strings.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name must match the embedded resource's manifest name, which is the
                    ' root namespace plus the file name. If the .resx is renamed or moved, every
                    ' lookup throws MissingManifestResourceException.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BraviRia.BraviRia", GetType(BraviRia).Assembly)
                    resourceMan = temp
                End If
                ' Every property below goes through this getter, so the first string lookup pays
                ' the creation cost.
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' Returns whatever was last set, or Nothing if it was never set.
                Return resourceCulture
            End Get
            Set
                ' Affects only lookups made after the assignment; strings already fetched keep
                ' their earlier language. Because the field is shared, the change applies on all
                ' threads.
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property andIncomingVersion() As String
            Get
                ' The key string must match the resource entry name exactly, including case, since
                ' ResourceManager compares case-sensitively by default. A renamed entry returns
                ' Nothing here instead of failing at build time.
                Return ResourceManager.GetString("andIncomingVersion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CheckFTPNetwork() As String
            Get
                ' The text is resolved again on every read; only the manager is cached, not the
                ' individual strings.
                Return ResourceManager.GetString("CheckFTPNetwork", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CheckNetworkConnection() As String
            Get
                Return ResourceManager.GetString("CheckNetworkConnection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ConnectIMServer() As String
            Get
                ' Returns the text for the current Culture, or the neutral resource text if no
                ' culture-specific entry exists.
                Return ResourceManager.GetString("ConnectIMServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ConnectionNotavailable() As String
            Get
                Return ResourceManager.GetString("ConnectionNotavailable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DBMLVersion() As String
            Get
                ' The result is Nothing when the entry is absent. Concatenating Nothing in Visual
                ' Basic adds nothing to the string, while calling a method on it throws.
                Return ResourceManager.GetString("DBMLVersion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeletingDuplicateXML() As String
            Get
                Return ResourceManager.GetString("DeletingDuplicateXML", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorAutoProbPresense() As String
            Get
                Return ResourceManager.GetString("ErrorAutoProbPresense", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorConnectingPOPServer() As String
            Get
                Return ResourceManager.GetString("ErrorConnectingPOPServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorDownLoadingData() As String
            Get
                ' The properties are read-only, so resource text cannot be changed at run time
                ' through this class.
                Return ResourceManager.GetString("ErrorDownLoadingData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorExportingData() As String
            Get
                Return ResourceManager.GetString("ErrorExportingData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorImportData() As String
            Get
                ' ErrorImportData and ErrorinImport are distinct keys, so using one in place of
                ' the other changes the text shown without any compile error.
                Return ResourceManager.GetString("ErrorImportData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorIMServerAuthentication() As String
            Get
                Return ResourceManager.GetString("ErrorIMServerAuthentication", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorinConnectingFTPServer() As String
            Get
                Return ResourceManager.GetString("ErrorinConnectingFTPServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorinCreatingZipFile() As String
            Get
                ' If a non-string entry is stored under this key, GetString throws
                ' InvalidOperationException.
                Return ResourceManager.GetString("ErrorinCreatingZipFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorinExporting() As String
            Get
                Return ResourceManager.GetString("ErrorinExporting", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorinImport() As String
            Get
                Return ResourceManager.GetString("ErrorinImport", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorinServer() As String
            Get
                Return ResourceManager.GetString("ErrorinServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorinUpdatingBuddyList() As String
            Get
                Return ResourceManager.GetString("ErrorinUpdatingBuddyList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorLogfile() As String
            Get
                ' Friend scope limits these properties to this assembly, matching the Friend
                ' class.
                Return ResourceManager.GetString("ErrorLogfile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorMimeDecoding() As String
            Get
                Return ResourceManager.GetString("ErrorMimeDecoding", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorReceiveData() As String
            Get
                Return ResourceManager.GetString("ErrorReceiveData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorReceivedMessage() As String
            Get
                ' Each property is an independent lookup. Once a culture's resource set is loaded,
                ' each further read is only a search in that cached set.
                Return ResourceManager.GetString("ErrorReceivedMessage", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorReceivedPresence() As String
            Get
                Return ResourceManager.GetString("ErrorReceivedPresence", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorRetrievingEmailAttachments() As String
            Get
                Return ResourceManager.GetString("ErrorRetrievingEmailAttachments", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorSendingEmails() As String
            Get
                Return ResourceManager.GetString("ErrorSendingEmails", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorSendingMessage() As String
            Get
                Return ResourceManager.GetString("ErrorSendingMessage", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorServerDisconnection() As String
            Get
                ' Culture is read at each call, so changing Culture between two reads of this
                ' property gives different text.
                Return ResourceManager.GetString("ErrorServerDisconnection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ErrorUploadingData() As String
            Get
                Return ResourceManager.GetString("ErrorUploadingData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FileNotAccessable() As String
            Get
                Return ResourceManager.GetString("FileNotAccessable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FilesDownloaded() As String
            Get
                Return ResourceManager.GetString("FilesDownloaded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FilesUploaded() As String
            Get
                Return ResourceManager.GetString("FilesUploaded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property GUIDMismatch1() As String
            Get
                ' GUIDMismatch1 and GUIDMismatch2 are separate entries with separate keys, and
                ' each is looked up on its own.
                Return ResourceManager.GetString("GUIDMismatch1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property GUIDMismatch2() As String
            Get
                Return ResourceManager.GetString("GUIDMismatch2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IMServerConnected() As String
            Get
                Return ResourceManager.GetString("IMServerConnected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property IMServerDisconnected() As String
            Get
                Return ResourceManager.GetString("IMServerDisconnected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidServerDomainName() As String
            Get
                Return ResourceManager.GetString("InvalidServerDomainName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidUserNamePassword() As String
            Get
                Return ResourceManager.GetString("InvalidUserNamePassword", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MLByMultilocation() As String
            Get
                ' The key and the property name are the same text, so renaming the property
                ' without renaming the entry, or the reverse, breaks the lookup.
                Return ResourceManager.GetString("MLByMultilocation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MLCannotStart() As String
            Get
                Return ResourceManager.GetString("MLCannotStart", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NetworkError() As String
            Get
                Return ResourceManager.GetString("NetworkError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NumberofdatareceivedIP() As String
            Get
                Return ResourceManager.GetString("NumberofdatareceivedIP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BraviRiaClose() As String
            Get
                ' The key here carries the same prefix as the class name, but it is an ordinary
                ' entry like the others.
                Return ResourceManager.GetString("BraviRiaClose", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RetryingAfter5min() As String
            Get
                ' The returned text is exactly what the resource file holds; no part of the key
                ' name is applied by code.
                Return ResourceManager.GetString("RetryingAfter5min", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SendingError() As String
            Get
                Return ResourceManager.GetString("SendingError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TotalDataSend() As String
            Get
                ' Follows the same lookup path as the others: the shared manager, the shared
                ' Culture, and a key equal to the property name.
                Return ResourceManager.GetString("TotalDataSend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToConnectLocalService() As String
            Get
                Return ResourceManager.GetString("UnableToConnectLocalService", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableToConnectRemoteService() As String
            Get
                ' Paired with UnableToConnectLocalService; the two properties differ only in their
                ' key.
                Return ResourceManager.GetString("UnableToConnectRemoteService", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property VersionMismatch() As String
            Get
                ' A new entry added to the .resx needs a matching property of this form before it
                ' can be read by name through this class.
                Return ResourceManager.GetString("VersionMismatch", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
