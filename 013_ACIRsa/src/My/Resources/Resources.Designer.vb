Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ACIRsa.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        '<summary>
        '  Looks up a localized string similar to The task was abnormally exited. Please consult the error file for more information.
        '</summary>
        Friend ReadOnly Property AbnormalExit() As String
            Get
                Return ResourceManager.GetString("AbnormalExit", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent.
        '</summary>
        Friend ReadOnly Property ApplicationName() As String
            Get
                Return ResourceManager.GetString("ApplicationName", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to at.
        '</summary>
        Friend ReadOnly Property At() As String
            Get
                Return ResourceManager.GetString("At", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Batch Processing.
        '</summary>
        Friend ReadOnly Property BatchProcessing() As String
            Get
                Return ResourceManager.GetString("BatchProcessing", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent cannot be closed.
        '</summary>
        Friend ReadOnly Property CannotClose() As String
            Get
                Return ResourceManager.GetString("CannotClose", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent is checking status.
        '</summary>
        Friend ReadOnly Property CheckingStatus() As String
            Get
                Return ResourceManager.GetString("CheckingStatus", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Transfer is in progress. Are you sure you want to exit the ACIS Remote Synchronization Agent?.
        '</summary>
        Friend ReadOnly Property CheckOnClose() As String
            Get
                Return ResourceManager.GetString("CheckOnClose", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized System.Drawing.Icon similar to (Icon).
        '</summary>
        Friend ReadOnly Property DCTray2() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("DCTray2", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to done.
        '</summary>
        Friend ReadOnly Property Done() As String
            Get
                Return ResourceManager.GetString("Done", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Download.
        '</summary>
        Friend ReadOnly Property Download() As String
            Get
                Return ResourceManager.GetString("Download", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Downloading batches...
        '</summary>
        Friend ReadOnly Property DownloadingBatches() As String
            Get
                Return ResourceManager.GetString("DownloadingBatches", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized resource of type System.Byte[].
        '</summary>
        Friend ReadOnly Property fmt11_1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("fmt11_1", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to getting classes....
        '</summary>
        Friend ReadOnly Property GettingClasses() As String
            Get
                Return ResourceManager.GetString("GettingClasses", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent will continue to run in secure mode without password protection, do you want to continue?
        '
        'ACIS requires all secure RSA traffic to be encrypted with Triple DES. All clients must have RSA 2.0 or higher installed. All information is encoded and protected from eavesdropping. All passwords and xml are sent encrypted.
        '</summary>
        Friend ReadOnly Property HideRSADialogMessage() As String
            Get
                Return ResourceManager.GetString("HideRSADialogMessage", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Insecure mode enabled.
        '</summary>
        Friend ReadOnly Property HideRSADialogTitle() As String
            Get
                Return ResourceManager.GetString("HideRSADialogTitle", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to The task is in progress. Please wait until it is finished..
        '</summary>
        Friend ReadOnly Property InProcess() As String
            Get
                Return ResourceManager.GetString("InProcess", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to In.
        '</summary>
        Friend ReadOnly Property InString() As String
            Get
                Return ResourceManager.GetString("InString", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Main.
        '</summary>
        Friend ReadOnly Property Main() As String
            Get
                Return ResourceManager.GetString("Main", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to mins.
        '</summary>
        Friend ReadOnly Property Mins() As String
            Get
                Return ResourceManager.GetString("Mins", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Only a user with Administrator rights can close the ACIS Remote Synchronization Agent.
        '</summary>
        Friend ReadOnly Property MustBeAdministrator() As String
            Get
                Return ResourceManager.GetString("MustBeAdministrator", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Next Poll.
        '</summary>
        Friend ReadOnly Property NextPoll() As String
            Get
                Return ResourceManager.GetString("NextPoll", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to None.
        '</summary>
        Friend ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to no poll.
        '</summary>
        Friend ReadOnly Property NoPoll() As String
            Get
                Return ResourceManager.GetString("NoPoll", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent.
        '</summary>
        Friend ReadOnly Property Rsa() As String
            Get
                Return ResourceManager.GetString("Rsa", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Sending batches....
        '</summary>
        Friend ReadOnly Property SendingBatches() As String
            Get
                Return ResourceManager.GetString("SendingBatches", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Every: {0}.
        '</summary>
        Friend ReadOnly Property StatCheckInSeconds() As String
            Get
                Return ResourceManager.GetString("StatCheckInSeconds", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to An unexpected error occurred in {0}.
        '</summary>
        Friend ReadOnly Property UnexpectedErrorIn() As String
            Get
                Return ResourceManager.GetString("UnexpectedErrorIn", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Upload.
        '</summary>
        Friend ReadOnly Property Upload() As String
            Get
                Return ResourceManager.GetString("Upload", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to Version.
        '</summary>
        Friend ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to The do you want to exit the ACIS Remote Synchronization Agent?.
        '</summary>
        Friend ReadOnly Property WarningDialogText() As String
            Get
                Return ResourceManager.GetString("WarningDialogText", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent Exit.
        '</summary>
        Friend ReadOnly Property WarningDialogTitle() As String
            Get
                Return ResourceManager.GetString("WarningDialogTitle", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  Looks up a localized string similar to ACIS Remote Synchronization Agent cannot be closed..
        '</summary>
        Friend ReadOnly Property WarningLogMessage() As String
            Get
                Return ResourceManager.GetString("WarningLogMessage", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
