<System.ComponentModel.RunInstaller(True)> _
Public Class InstallCs
    Inherits System.Configuration.Install.Installer
    Private components As System.ComponentModel.IContainer


    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (Not components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '''' <summary>
    '''' Required method for Designer support - do not modify
    '''' the contents of this method with the code editor.
    '''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Overloads Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        Dim regsrv As System.Runtime.InteropServices.RegistrationServices
        regsrv = New System.Runtime.InteropServices.RegistrationServices
        regsrv.RegisterAssembly(Me.GetType().Assembly, System.Runtime.InteropServices.AssemblyRegistrationFlags.SetCodeBase)
    End Sub

    Public Overloads Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)
        Dim regsrv As System.Runtime.InteropServices.RegistrationServices
        regsrv = New System.Runtime.InteropServices.RegistrationServices
        regsrv.UnregisterAssembly(Me.GetType().Assembly)
    End Sub

End Class
