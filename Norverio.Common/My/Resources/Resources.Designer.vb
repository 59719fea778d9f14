Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Norverio.Common.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property error_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("error_32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to License File (*.lic)|*.lic.
        '''</summary>
        Friend ReadOnly Property LicenseFileFilter() As String
            Get
                Return ResourceManager.GetString("LicenseFileFilter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Congratulations, a new trial license has been generated. You must restart the program to activate this license.
        '''</summary>
        Friend ReadOnly Property Msg_Restart() As String
            Get
                Return ResourceManager.GetString("Msg_Restart", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to An invalid license is found on the license server&apos;s {SERVERANDPORTNAME} or the license server cannot be reached within the given time out.{\n}Error message from server: {ERROR}.{\n}Error message from client: {ERRORTRIAL}.{\n}{\n}If the licence file does not exist on the license server, please contact your system administrator in order to install a valid license file.{\n}{\n}The program is closing..
        '''</summary>
        Friend ReadOnly Property MsgErrorInvalidLicence() As String
            Get
                Return ResourceManager.GetString("MsgErrorInvalidLicence", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to An invalid license is found on the license server&apos;s {SERVERANDPORTNAME} or the license server cannot be reached within the given time out.{\n}Error message from server: {ERROR}.{\n}{\n}If the licence file does not exist on the license server, please contact your system administrator in order to install a valid license file.{\n}{\n}The program is closing..
        '''</summary>
        Friend ReadOnly Property MsgErrorInvalidLicence2() As String
            Get
                Return ResourceManager.GetString("MsgErrorInvalidLicence2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The license server&apos;s {SERVERANDPORTNAME} cannot be reached within the given time out.{\n}{\n}If the licence file does not exist on the license server, please contact your system administrator in order to install a valid license file.{\n}{\n}The program is closing..
        '''</summary>
        Friend ReadOnly Property MsgErrorLicenseServer() As String
            Get
                Return ResourceManager.GetString("MsgErrorLicenseServer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to An invalid license is found or the license file cannot be be found.{\n}Error message: {ERROR}. Please try again. The program is closing..
        '''</summary>
        Friend ReadOnly Property MsgErrorLocalInvalidLicence() As String
            Get
                Return ResourceManager.GetString("MsgErrorLocalInvalidLicence", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to An invalid license is found or the license file cannot be be found.{\n}Error message: {ERROR}. Please try again. The program is closing..
        '''</summary>
        Friend ReadOnly Property MsgErrorLocalInvalidLicence2() As String
            Get
                Return ResourceManager.GetString("MsgErrorLocalInvalidLicence2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to License file cannot be created. Possible causes: no disk space or no disk rights.{\n}Please try again. The program is closing..
        '''</summary>
        Friend ReadOnly Property MsgErrorLocalLicenseServer() As String
            Get
                Return ResourceManager.GetString("MsgErrorLocalLicenseServer", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
