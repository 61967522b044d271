' Installs four TDL files into a folder the user picks: Button1 fills TextBox1 through a folder
' browser, and BtnSubmit, once tally.ini is found there, rewrites that ini so its User TDL line
' carries TDL entries for the files, then writes each file from the project's resources.
' BlankEntriesAlreadyInFile must run before the rewrite so entries already present verbatim are
' not added twice.
Imports System.IO
Public Class Wizard

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim fld As New FolderBrowserDialog

        If fld.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = fld.SelectedPath
        End If
    End Sub

    Private Sub BtnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubmit.Click
        If TextBox1.Text <> "" Then
            Dim tally As New DirectoryInfo(TextBox1.Text)
            Dim iniFile As String = TextBox1.Text & "\tally.ini"
            If System.IO.File.Exists(iniFile) Then
                ' Six slots, indices 0 to 5; slot 5 stays Nothing, which VB string comparison
                ' treats as equal to "", so it is never written.
                Dim TDL(5) As String
                TDL(0) = "User TDL=Yes"
                TDL(1) = "TDL=" & TextBox1.Text & "\filtered-vouchers.txt"
                TDL(2) = "TDL=" & TextBox1.Text & "\partyvch.txt"
                TDL(3) = "TDL=" & TextBox1.Text & "\VchHavingSpecificGuid.txt"
                TDL(4) = "TDL=" & TextBox1.Text & "\VchOfSpecificLedgerAll.txt"
                ' Blanking starts at index 1, so the User TDL=Yes entry always survives for the
                ' rewrite.
                BlankEntriesAlreadyInFile(TDL, iniFile)

                Dim reader As StreamReader = New StreamReader(iniFile)
                Dim tmp As String = ""
                Do While reader.Peek <> -1

                    Dim CurrReadLine = reader.ReadLine
                    Dim ArrayLine() As String = CurrReadLine.Split("=")
                    ' The key before the first '=' is compared case-insensitively; each matching
                    ' line is replaced by the non-blank entries, and other lines are copied
                    ' unchanged, so without a User TDL line nothing is added. With folder C:\T and
                    ' an ini already holding TDL=C:\T\partyvch.txt, the User TDL line becomes User
                    ' TDL=Yes plus the three other entries, and the existing partyvch line stays.
                    If ArrayLine(0).ToUpper = "USER TDL" Then
                        For i = 0 To TDL.Length - 1
                            If i <> (TDL.Length - 1) Then
                                If TDL(i) <> "" Then
                                    tmp = tmp & TDL(i) & vbNewLine
                                End If
                            Else
                                If TDL(i) <> "" Then
                                    tmp = tmp & TDL(i)
                                End If
                            End If
                        Next
                    Else
                        tmp = tmp & CurrReadLine & vbNewLine
                    End If
                Loop
                reader.Close()
                If System.IO.File.Exists(iniFile) Then
                    System.IO.File.Delete(iniFile)
                End If
                ' The ini was just deleted, so append mode here yields a fresh file holding only
                ' the rebuilt text.
                Dim sw As StreamWriter = New StreamWriter(iniFile, True)
                sw.Write(tmp)
                sw.Close()
                ' Each of these writers overwrites any existing copy with the resource text.
                sw = New StreamWriter(TextBox1.Text & "\filtered-vouchers.txt")
                sw.Write(My.Resources.filtered_vouchers)
                sw.Close()
                sw = New StreamWriter(TextBox1.Text & "\partyvch.txt")
                sw.Write(My.Resources.partyvch)
                sw.Close()
                sw = New StreamWriter(TextBox1.Text & "\VchHavingSpecificGuid.txt")
                sw.Write(My.Resources.VchHavingSpecificGuid)
                sw.Close()
                sw = New StreamWriter(TextBox1.Text & "\VchOfSpecificLedgerAll.txt")
                sw.Write(My.Resources.VchOfSpecificLedgerAll)
                sw.Close()
                MsgBox("Done!")
            Else
                MsgBox("Invalid Path!")
            End If
        Else
            MsgBox("Choose Path!")
        End If
    End Sub

    Private Sub BlankEntriesAlreadyInFile(ByRef List() As String, ByVal FileName As String)
        Dim reader As StreamReader = New StreamReader(FileName)
        Dim i As Integer = 0
        Do While reader.Peek <> -1
            Dim tempLine = reader.ReadLine

            ' Matching is exact and case-sensitive on whole lines, so an entry differing only in
            ' case or spacing stays in the list.
            For i = 1 To List.Length - 1
                If List(i) = tempLine Then
                    List(i) = ""
                End If
            Next
        Loop
        reader.Close()
    End Sub

    Private Sub Wizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
