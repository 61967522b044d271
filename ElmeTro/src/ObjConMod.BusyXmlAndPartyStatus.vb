' Pushes master and voucher XML into Busy through a late-bound interface object, and rewrites one
' comma-separated field of a party's narration in either Busy's Master1 table or a Tally ledger.
' ServerIp is a 'þ'-delimited string: its parts supply the Busy connection arguments, and parts 1
' and 0 are also passed to the pull and query helpers. FI is passed ByRef, so an interface opened
' on the first call is handed back for later calls to reuse. Both status updaters read the
' narration, replace the element at Position and write the whole list back.
Imports System.Text
Partial Module ObjConMod

#Region " RTS Community"
    ''' <summary>
    ''' Returns True only when SaveMasterFromXML reports success. If the save call itself fails, it
    ''' returns False and leaves StrOut as the interface set it. If something fails before that,
    ''' such as too few 'þ' parts or the interface not opening, it returns False and puts a fixed
    ''' hint in StrOut.
    ''' </summary>
    Public Function ExecuteMasterXMLInBusy(ByVal ServerIp As String, ByVal xmlStr As String, ByRef StrOut As String, ByVal MasterType As Integer, ByRef FI As Object) As Boolean
        ExecuteMasterXMLInBusy = False
        Try
            Dim Flag As Integer = 0
            Dim Count As Integer = 0
            Dim Cnt As Integer = 0
            Dim Delta As Long = 0
            Dim ServerDet As String() = ServerIp.Split("þ")
            ' Opens an interface only when the caller has none, and parts 0 to 7 must all exist or
            ' the outer handler runs. Doubled backslashes in parts 2 and 3 are collapsed, and part
            ' 2 gets a trailing backslash.
            If FI Is Nothing Then FI = OpenBusyInterface(ServerDet(1), ServerDet(0), ServerDet(2).Replace("\\", "\") & "\", ServerDet(3).Replace("\\", "\"), ServerDet(4), ServerDet(5), ServerDet(6), ServerDet(7))

            Dim strResult As String
            strResult = ""

            Try
                ' The call is resolved at run time on FI, and the XML is trimmed of surrounding
                ' whitespace first.
                ExecuteMasterXMLInBusy = CBool(FI.SaveMasterFromXML(MasterType, xmlStr.Trim(), StrOut))
            Catch ex As Exception
                ExecuteMasterXMLInBusy = False
                Exit Function
            End Try
            Exit Function
        Catch ex As Exception
            Try
            Catch ex1 As Exception
            End Try
            ExecuteMasterXMLInBusy = False
            StrOut = "Please check Busy."
            Exit Function
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Follows the same flow as the master version but calls SaveVchFromXML and passes the XML
    ''' untrimmed.
    ''' </summary>
    Public Function ExecuteVoucherXMLInBusy(ByVal ServerIp As String, ByVal xmlStr As String, ByRef StrOut As String, ByVal VoucherType As Integer, ByRef FI As Object) As Boolean
        ExecuteVoucherXMLInBusy = False
        Try
            Dim Flag As Integer = 0
            Dim Count As Integer = 0
            Dim Cnt As Integer = 0
            Dim Delta As Long = 0
            Dim ServerDet As String() = ServerIp.Split("þ")
            If FI Is Nothing Then FI = OpenBusyInterface(ServerDet(1), ServerDet(0), ServerDet(2).Replace("\\", "\") & "\", ServerDet(3).Replace("\\", "\"), ServerDet(4), ServerDet(5), ServerDet(6), ServerDet(7))

            Dim strResult As String
            strResult = ""

            Try
                ExecuteVoucherXMLInBusy = CBool(FI.SaveVchFromXML(VoucherType, xmlStr, StrOut))
            Catch ex As Exception
                ExecuteVoucherXMLInBusy = False
                Exit Function
            End Try
            Exit Function
        Catch ex As Exception
            Try
            Catch ex1 As Exception
            End Try
            ExecuteVoucherXMLInBusy = False
            StrOut = "Please check Busy."
            Exit Function
        End Try
        Exit Function
    End Function
#End Region


#Region "Update party narration update party status in grid in tally while exchanging data"
    ''' <summary>
    ''' Returns True only when both the read and the write succeed. Any exception, including a read
    ''' that returns no matching row, yields False. CmpName and TallyPort are not read.
    ''' </summary>
    Public Function UpdatePartyStatusBusy(ByVal CmpName As String, ByVal PartyName As String, ByVal Status As String, ByVal ServerIp As String, ByVal Position As Integer, ByRef TallyPort As Integer, ByRef FI As Object) As Boolean
        Dim intCount As Integer
        Dim strErr As String
        Dim strStatus As String
        Dim myTable As DataTable
        Try
            UpdatePartyStatusBusy = False
            intCount = 0
            strErr = ""
            strStatus = ""
            myTable = New DataTable
            ' Single quotes in the name are doubled so the literal survives the where clause. The
            ' narration comes back as column 1.
            If PullDataFromBusy(ServerIp, "Master1", ServerIp, "Name as [$Name],Notes1 as [$Narration]", " where Name='" & Replace(PartyName, "'", "''") & "'", myTable, strErr, "", "", ServerIp.Split("þ")(1), ServerIp.Split("þ")(0), "", FI) = False Then
                Exit Function
            End If
            Dim str As String()
            ' A blank narration, or one with fewer than 11 fields, is replaced by eleven empty
            ' fields, since ",,,,,,,,,," splits into 11 elements. Longer lists keep all their
            ' fields.
            If myTable.Rows(0).Item(1).ToString = "" Or myTable.Rows(0).Item(1).ToString.Split(",").Length < 11 Then
                str = ",,,,,,,,,,".Split(",")
            Else
                str = myTable.Rows(0).Item(1).ToString.Split(",")
            End If
            If str.Length > 0 Then
                ' Rebuilds the list with the element at Position swapped for Status. For example,
                ' "a,b,c,d,e,f,g,h,i,j,k" with Position 2 and Status "X" gives
                ' "a,b,X,d,e,f,g,h,i,j,k". A Position outside the list leaves it unchanged.
                For intCount = 0 To str.Length - 1
                    If intCount = 0 Then
                        If intCount = Position Then
                            strStatus = Status
                        Else
                            strStatus = str(intCount)
                        End If
                    ElseIf intCount > 0 And intCount <= str.Length - 1 Then
                        If intCount = Position Then
                            strStatus = strStatus & "," & Status
                        Else
                            strStatus = strStatus & "," & str(intCount)
                        End If
                    End If
                Next
            End If
            ' Writes the rebuilt list back to Notes1 for the same name, and the result of this
            ' update becomes the return value.
            UpdatePartyStatusBusy = ExecuteQueryInBusy(ServerIp, "Master1", ServerIp, "", " Set Notes1='" & Replace(strStatus, "'", "''") & "' where Name='" & Replace(PartyName, "'", "''") & "'", strErr, "", "", ServerIp.Split("þ")(1), ServerIp.Split("þ")(0), "", FI)


        Catch ex As Exception
            UpdatePartyStatusBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Round-trips the string through UTF-8 bytes. GetBytes does not emit the byte-order mark, so
    ''' the text comes back as given except that unpaired surrogates become replacement characters.
    ''' </summary>
    Public Function Utfencode(ByVal str As String) As String
        Dim utf8 As New UTF8Encoding(True)
        Dim encodedBytes() As Byte = utf8.GetBytes(str)
        Return (utf8.GetString(encodedBytes))
    End Function
    ''' <summary>
    ''' Does the same round trip without the byte-order-mark option.
    ''' </summary>
    Public Function Utfdecode(ByVal str As String) As String
        Dim utf8 As New UTF8Encoding()
        Dim encodedString() As Byte = utf8.GetBytes(str)
        Return (utf8.GetString(encodedString))
    End Function
    ''' <summary>
    ''' Tally counterpart of UpdatePartyStatusBusy: it reads the ledger narration, rewrites the
    ''' field at Position the same way, and alters the ledger through an XML import. Returns False
    ''' on any exception or an empty reply.
    ''' </summary>
    Public Function UpdatePartyStatus(ByVal CmpName As String, ByVal PartyName As String, ByVal Status As String, ByVal ServerIp As String, ByVal Position As Integer, ByRef TallyPort As Integer) As Boolean
        UpdatePartyStatus = False
        Dim intCount As Integer
        Dim strErr As String
        Dim strStatus As String
        Dim myTable As DataTable
        Try
            intCount = 0
            strStatus = ""
            strErr = ""
            myTable = New DataTable
            ' The party name is encoded before being placed in the quoted filter.
            If PullData(CmpName, "Ledger", ServerIp, "$Name,$Narration", "$Name=""" & ConverToEncode(PartyName) & """", myTable, strErr, "", "", TallyPort, "") = False Then
                Exit Function
            End If
            Dim str As String()
            If myTable.Rows(0).Item(1).ToString = "" Or myTable.Rows(0).Item(1).ToString.Split(",").Length < 11 Then
                str = ",,,,,,,,,,".Split(",")
            Else
                str = myTable.Rows(0).Item(1).ToString.Split(",")
            End If
            If str.Length > 0 Then
                For intCount = 0 To str.Length - 1
                    If intCount = 0 Then
                        If intCount = Position Then
                            strStatus = Status
                        Else
                            strStatus = str(intCount)
                        End If
                    ElseIf intCount > 0 And intCount <= str.Length - 1 Then
                        If intCount = Position Then
                            strStatus = strStatus & "," & Status
                        Else
                            strStatus = strStatus & "," & str(intCount)
                        End If
                    End If
                Next
            End If
            Dim res As String
            Dim xmlHttp As RTSlinkDLL.RTSlink = New RTSlinkDLL.RTSlink()
            xmlHttp.Init("YOUR-RTSLINK-KEY")
            Dim importFromTally As String
            ' The envelope alters only the NARRATION of the named ledger in the given company. The
            ' company and ledger names pass through TallyXmlValue.
            importFromTally = "<ENVELOPE><HEADER><TALLYREQUEST>Import Data</TALLYREQUEST></HEADER><BODY>" & _
            "    <IMPORTDATA>" & _
            "    <REQUESTDESC>" & _
            "    <REPORTNAME>All Masters</REPORTNAME>" & _
            "    <STATICVARIABLES>" & _
             "    <SVCURRENTCOMPANY>" & TallyXmlValue(CmpName) & "</SVCURRENTCOMPANY>" & _
            vbTab & "</STATICVARIABLES>" & _
            "    </REQUESTDESC>" & _
            "    <REQUESTDATA>" & _
            "    <TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & _
            "    <LEDGER NAME=""" & TallyXmlValue(PartyName) & """ ACTION=""Alter"">" & _
            "    <NARRATION>" & strStatus & "</NARRATION>" & _
            "    </LEDGER>" & _
            "    </TALLYMESSAGE>" & _
            "    </REQUESTDATA>" & _
            "</IMPORTDATA>" & _
            "</BODY></ENVELOPE>"
            ' XML entity names are case-sensitive, so uppercase &AMP; and &APOS; are lowered
            ' before sending.
            res = xmlHttp.Send(importFromTally.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' An empty reply means Tally gave no answer. The message goes into strErr, which stays
            ' local, so the caller sees only False.
            If xmlHttp.GetResponse() = "" Then
                strErr = "Tally and Selected Company should be open. Please Check Again."
            Else
                ' The reply text decides success through TallyReplyAltered.
                UpdatePartyStatus = TallyReplyAltered(xmlHttp.GetResponse())
            End If
        Catch ex As Exception
        End Try
    End Function
#End Region

End Module
