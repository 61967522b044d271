Imports System.Web
Imports Newtonsoft.Json
Imports Microsoft.Office.Interop

Partial Module ObjConMod


    ''' <summary>
    ''' Builds "Select &lt;SelectPrefix&gt; &lt;SelectFields&gt; from &lt;TbName&gt;
    ''' &lt;Conditions&gt;". For example, prefix "Top 5", fields "Name", table "Master1" and
    ''' conditions " where Code=1" give "Select Top 5 Name from Master1  where Code=1". Every value
    ''' is then copied into dt as text.
    ''' </summary>
    Public Function PullDataFromBusy(ByVal CmpName As String, ByVal TbName As String, ByVal ServerIp As String, ByVal SelectFields As String, ByVal Conditions As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal BusyVersion As Integer, ByVal Datatype As String, Optional ByVal SelectPrefix As String = "", Optional ByRef FI As Object = Nothing) As Boolean
        Dim rs As DAO.Recordset
        Dim returnrecord As Boolean = False

        Try
            Dim GetCmpDetails() As String
            GetCmpDetails = CmpName.Split("þ"c)

            Dim qry As String = "Select " & SelectPrefix & " " & SelectFields & " from " & TbName & " " & Conditions
            Dim irec As Integer = 0
            Dim dr As DataRow
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim qrt As Long = 0
            ' FI is ByRef and is created only when it is Nothing, so one open interface can be
            ' passed through several calls. CmpName items 2 to 7 supply the folder, the Access
            ' file, the server, the user, the password and the company.
            If FI Is Nothing Then FI = OpenBusyInterface(BusyVersion, Datatype, GetCmpDetails(2).Replace("\\", "\") & "\", GetCmpDetails(3).Replace("\\", "\"), GetCmpDetails(4), GetCmpDetails(5), GetCmpDetails(6), GetCmpDetails(7))

            ' Any kind other than "msaccess" gets ucase( rewritten to upper(, so callers can write
            ' one query text for both back ends.
            If Datatype.ToLower <> "msaccess" Then
                qry = Replace(qry, "ucase(", "upper(")
            End If

            ' The company table is read through GetRecordsetFromCompanyDB only for the msaccess
            ' and sqlserver kinds. Every other case goes through GetRecordset.
            If TbName.ToLower = "company" And (Datatype.ToLower = "msaccess" Or Datatype.ToLower = "sqlserver") Then
                rs = FI.GetRecordsetFromCompanyDB(qry)
            ElseIf Datatype.ToLower = "msaccess" Then
                rs = FI.GetRecordset(qry)
            Else
                rs = FI.GetRecordset(qry)

            End If

            ' A recordset with no fields jumps past the success assignment. The function then
            ' returns False and leaves strout unchanged.
            If rs.Fields.Count > 0 Then
                ' Columns are added only while dt has no rows. Rows appended on a later call
                ' therefore reuse the existing columns by position.
                If dt.Rows.Count = 0 Then
                    For i = 0 To rs.Fields.Count - 1
                        dt.Columns.Add(Trim(rs.Fields.Item(i).Name), GetType(String))

                    Next i
                End If
            Else
                GoTo Nextline
            End If
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                While rs.EOF = False
                    dr = dt.NewRow
                    For i = 0 To rs.Fields.Count - 1
                        Dim v As Object = rs.Fields(i).Value
                        ' Values are stored by index, so dt's columns must line up with the
                        ' recordset's field order. A DBNull becomes "", and anything else is
                        ' trimmed text.
                        dr(i) = If(IsDBNull(v), "", Trim(v))
                    Next i
                    dt.Rows.Add(dr)
                    rs.MoveNext()
                End While

            End If

            ' A query that returns no rows still counts as success.
            returnrecord = True

            strout = ""
        Catch ex As Exception
            Try
            Catch ex1 As Exception

            End Try
            returnrecord = False
            ' Any failure, including a failure to open the interface, returns False with this
            ' message.
            strout = "Please check Busy."
        End Try
Nextline:
        ' rs stays Nothing when the query never ran, so the close is guarded.
        If rs IsNot Nothing Then rs.Close()
        Return returnrecord

    End Function
    Public Function ExecuteQueryInBusy(ByVal CmpName As String, ByVal TbName As String, ByVal ServerIp As String, ByVal SelectFields As String, ByVal Conditions As String, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal BusyVersion As Integer, ByVal Datatype As String, Optional ByVal SelectPrefix As String = "", Optional ByRef FI As Object = Nothing) As Boolean
        Dim rs As DAO.Recordset
        Dim returnrecord As Boolean = False
        Try
            Dim GetCmpDetails() As String
            GetCmpDetails = CmpName.Split("þ"c)

            Dim qry As String

            Dim irec As Integer = 0
            Dim dr As DataRow
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim qrt As Long = 0
            If FI Is Nothing Then FI = OpenBusyInterface(BusyVersion, Datatype, GetCmpDetails(2).Replace("\\", "\") & "\", GetCmpDetails(3).Replace("\\", "\"), GetCmpDetails(4), GetCmpDetails(5), GetCmpDetails(6), GetCmpDetails(7))
            ' No space or SET is inserted here, so Conditions must start with a space and carry
            ' the whole SET and WHERE text. For example, " Set Notes1='x' where Name='A'" gives
            ' "Update Master1 Set Notes1='x' where Name='A'".
            qry = "Update " & TbName & Conditions

            Dim result As String = ""
            FI.ExecuteQuery(qry)

            ' On success strout is not assigned, so it keeps whatever the caller passed in.
            returnrecord = True


        Catch ex As Exception
            Try
            Catch ex1 As Exception

            End Try
            returnrecord = False
            strout = "Please Check Busy."
        End Try
        Return returnrecord

    End Function
    Public Function GetBalaceFromBusy(ByVal CmpName As String, ByVal PartyCode As String, ByVal ServerIp As String, ByVal vDate As String, ByRef strout As String, ByVal BusyVersion As Integer, ByVal Datatype As String, Optional ByRef FI As Object = Nothing) As Boolean
        Dim rs As DAO.Recordset
        Dim returnrecord As Boolean = False
        Try
            Dim GetCmpDetails() As String
            GetCmpDetails = CmpName.Split("þ"c)

            Dim qry As String

            Dim irec As Integer = 0
            Dim dr As DataRow
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim qrt As Long = 0
            If FI Is Nothing Then FI = OpenBusyInterface(BusyVersion, Datatype, GetCmpDetails(2).Replace("\\", "\") & "\", GetCmpDetails(3).Replace("\\", "\"), GetCmpDetails(4), GetCmpDetails(5), GetCmpDetails(6), GetCmpDetails(7))

            Dim result As String = ""
            ' A failure in the balance call alone gives strout "" and still returns True. Only
            ' failures while opening the interface return False.
            Try
                strout = FI.GetAccClosingBal(PartyCode, vDate)
            Catch ex As Exception
                strout = ""
            End Try

            returnrecord = True

        Catch ex As Exception
            returnrecord = False
            strout = "There is some problem with busy. Please Check Again."

        End Try
        Return returnrecord

    End Function

    ''' <summary>Creates Busy's CFixedInterface and opens the company; throws on failure, so nothing half-open is returned.</summary>
    Friend Function OpenBusyInterface(ByVal Version As String, ByVal Kind As String, ByVal Folder As String, ByVal AccessFile As String,
                                      ByVal Server As String, ByVal User As String, ByVal Pwd As String, ByVal Comp As String) As Object
        ' The ProgID is built from the version. For example, Version "21" gives
        ' "Busy2L21.CFixedInterface".
        Dim NewFI As Object = CreateObject("Busy2L" & Version & ".CFixedInterface")
        ' The kind is compared case-insensitively. "msaccess" opens a file database from the
        ' folder and the file. Any other kind opens a client-server database with the server
        ' credentials.
        If Kind.ToLower = "msaccess" Then
            NewFI.OpenDB(Folder, AccessFile, Comp)
        Else
            NewFI.OpenCSDB(Folder, Server, User, Pwd, Comp)
        End If
        Return NewFI
    End Function

    Public Sub LoadBusyObj(ByRef Obj As Object, ByVal ServerIp As String)
        Dim MySettings() As String

        Try

            ' ServerIp uses the same "þ"-separated layout as the XML functions. Item 1 here is the
            ' version.
            MySettings = ServerIp.Split("þ"c)
            Obj = CreateObject("Busy2L" & MySettings(1) & ".CFixedInterface")

            If MySettings(0).ToLower = "msaccess" Then
                Obj.OpenDB(MySettings(2).Replace("\\", "\") & "\", MySettings(3).Replace("\\", "\"), MySettings(7))
            Else
                Obj.OpenCSDB(MySettings(2).Replace("\\", "\") & "\", MySettings(4), MySettings(5), MySettings(6), MySettings(7))
            End If


        Catch ex As Exception
            ' Unlike OpenBusyInterface, a failure to create or open the interface does not throw.
            ' It leaves Obj as Nothing, so callers must check it.
            Obj = Nothing

        End Try


    End Sub

End Module
