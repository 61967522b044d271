Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
''' <summary>
''' RunInstaller(True) lets installer tools discover and run this class.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class InstallCs
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer.
    'You can modify it using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        ' The base install runs first so its state is saved before COM registration.
        MyBase.Install(stateSaver)

        Dim oInstaller As New RegistrationServices
        ' SetCodeBase records the assembly's file location so COM clients can load it from the
        ' install folder.
        oInstaller.RegisterAssembly(Me.GetType.Assembly, AssemblyRegistrationFlags.SetCodeBase)
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)

        Dim oInstaller As New RegistrationServices
        ' This removes the COM registration written at install.
        oInstaller.UnregisterAssembly(Me.GetType.Assembly)
    End Sub

End Class
