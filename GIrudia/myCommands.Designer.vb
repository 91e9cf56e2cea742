<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class myCommands
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New()
    End Sub
    
    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("AutoCAD_VB_plug_in.myCommands", GetType(myCommands).Assembly)
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
    
    '<summary>
    '  Looks up a localized string similar to MyCommandLocal.
    '</summary>
    Friend Shared ReadOnly Property MyCommandLocal() As String
        Get
            Return ResourceManager.GetString("MyCommandLocal", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to MyLISPFunctionLocal.
    '</summary>
    Friend Shared ReadOnly Property MyLispFunctionLocal() As String
        Get
            Return ResourceManager.GetString("MyLispFunctionLocal", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to MyPickFirstLocal.
    '</summary>
    Friend Shared ReadOnly Property MyPickFirstLocal() As String
        Get
            Return ResourceManager.GetString("MyPickFirstLocal", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Looks up a localized string similar to MySessionCmdLocal.
    '</summary>
    Friend Shared ReadOnly Property MySessionCmdLocal() As String
        Get
            Return ResourceManager.GetString("MySessionCmdLocal", resourceCulture)
        End Get
    End Property
End Class
