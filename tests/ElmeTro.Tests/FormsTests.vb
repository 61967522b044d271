Imports System.Windows.Forms
Imports Xunit

''' <summary>Each built form reads its images and icons from its own .resx and My.Resources when it is made.</summary>
Public Class FormsTests
    ''' <summary>
    ''' Builds each listed form once; no exception is caught, so any constructor that throws fails
    ''' the test.
    ''' </summary>
    <Fact>
    Public Sub EveryFormIsMadeFromItsResources()
        ' The program's registry key is created under the current user before any form is built;
        ' CreateSubKey opens the key if it already exists, and Close releases the handle at once.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(ElmeTro.MainModule._RegPath).Close()
        ' Each entry is a factory, so the forms are built one at a time inside the loop rather
        ' than all here.
        Dim forms As Func(Of Form)() = {
            Function() New ElmeTro.autoupdate2, Function() New ElmeTro.Splash, Function() New ElmeTro.Register,
            Function() New ElmeTro.RsCompany("", ""), Function() New ElmeTro.frmSetting, Function() New ElmeTro.frmChangePassword,
            Function() New ElmeTro.frmMainForm, Function() New ElmeTro.frmHTMLReport, Function() New ElmeTro.frmProcess,
            Function() New ElmeTro.frmTallyShrink, Function() New ElmeTro.FrmTally, Function() New ElmeTro.FrmBusy,
            Function() New ElmeTro.FrmODBC, Function() New ElmeTro.FrmURL, Function() New ElmeTro.FrmNewInvoice,
            Function() New ElmeTro.FrmMain, Function() New ElmeTro.FrmTallyVoucher, Function() New ElmeTro.Wizard,
            Function() New ElmeTro.TempForm, Function() New ElmeTro.MainMDIForm}
        For Each make As Func(Of Form) In forms
            ' No form is shown; each is disposed right after construction.
            make().Dispose()
        Next
        ' The generated accessors are checked directly: FormBG must load, and the partyvch text
        ' must contain its own name, ignoring case.
        Assert.NotNull(ElmeTro.My.Resources.Resources.FormBG)
        Assert.Contains("partyvch", ElmeTro.My.Resources.Resources.partyvch, StringComparison.OrdinalIgnoreCase)
    End Sub
End Class
