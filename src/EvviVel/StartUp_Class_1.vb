Namespace EvviVel
''' <summary>Called by the host when it loads the plug-in; makes the licence object.</summary>
Public Class StartUp_Class_1
    Implements Teigha.Runtime.IExtensionApplication
    Public Shared al As FENROTOR_World.Licensing
    Public Sub Initialize() Implements Teigha.Runtime.IExtensionApplication.Initialize
        al = New FENROTOR_World.Licensing()
    End Sub
End Class
End Namespace
