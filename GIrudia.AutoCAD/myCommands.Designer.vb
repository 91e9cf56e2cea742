Imports System.Globalization
Imports System.Resources

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class myCommands

    Private Shared resourceMan As System.Resources.ResourceManager

    Private Shared resourceCulture As System.Globalization.CultureInfo

    Friend Sub New()
        MyBase.New()
    End Sub

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As System.Resources.ResourceManager = New System.Resources.ResourceManager("AutoCAD_VB_plug_in.myCommands", GetType(myCommands).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property MyCommandLocal() As String
        Get
            Return ResourceManager.GetString("MyCommandLocal", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property MyLispFunctionLocal() As String
        Get
            Return ResourceManager.GetString("MyLispFunctionLocal", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property MyPickFirstLocal() As String
        Get
            Return ResourceManager.GetString("MyPickFirstLocal", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property MySessionCmdLocal() As String
        Get
            Return ResourceManager.GetString("MySessionCmdLocal", resourceCulture)
        End Get
    End Property
End Class
