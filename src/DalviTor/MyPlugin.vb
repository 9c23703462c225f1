' AutoCAD calls Initialize when this extension loads, which prints usage help for the ODSelect
' command and both Lisp functions at the command line; Terminate, called on unload, does nothing.
Imports System
Imports Autodesk.AutoCAD.Runtime


Namespace DalviTor
Public Class MyPlugin
    Implements IExtensionApplication


    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

        GetEditor.WriteMessage(vbCrLf + "Object Data Selection Application Initialized. ")
        GetEditor.WriteMessage(vbCrLf + "Use ODSelect command at Autocad prompt")
        GetEditor.WriteMessage(vbCrLf + "Lisp command SelParTablelsp : (SelParTablelsp 'TABLE' ) -> (<Selection set: 74>)")
        ' The optional last argument is a Boolean for case sensitivity, or else a numeric
        ' tolerance.
        GetEditor.WriteMessage(vbCrLf + "Lisp command SelParODValLsp : (SelParODValLsp 'TABLE' 'CHAMP' myVal [precision or caseSensitive]) -> (<Selection set: 74>)")

    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub

End Class
End Namespace
