' Builds an XML envelope of vouchers for one ledger over a date range. The company parameters
' arrive packed in CmpName, split on Chr(254), and are used to open the interface object FI. One
' query then finds the ledger's voucher rows, and each row's voucher code is passed to
' FI.GetVchXML. The pieces are joined inside ENVELOP tags, and any error becomes a fixed message.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Web.HttpUtility
Imports System.Security.Cryptography
Imports System.Text, System.Collections.Generic
Imports agsXMPP
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml

Partial Module ObjConMod
    Public Function GetLedgerDetailBusy(ByVal CmpName As String, ByVal LedgerName As String, ByVal FrmDate As String, ByVal ToDate As String, ByRef FI As Object, Optional ByVal Format As String = "HTML") As String

        Dim RetStr As String = ""
        Try
            ' At least eight fields are needed; fewer makes the index below throw, which the Catch
            ' turns into the error message.
            Dim param() As String = CmpName.Split(Chr(254))
            ' When the eighth field does not start with COMP, the function skips to ExitProc and
            ' returns RetStr unchanged, without opening FI or querying.
            If param(7).ToUpper().StartsWith("COMP") = False Then
                GoTo ExitProc
            End If


            ' FI is ByRef and is created and opened only when Nothing, so a caller can pass the
            ' same opened object back on later calls.
            ' Only "msaccess" (any case) opens a file database; every other value takes the
            ' client-server path.
            If FI Is Nothing Then FI = OpenBusyInterface(param(1), param(0), param(2), param(3), param(4), param(5), param(6), param(7))

            ' Only the first eight characters are read, as yyyyMMdd; anything after them is
            ' ignored, and a shorter or non-matching string throws.
            Dim FrmDt As Date = Date.ParseExact(FrmDate.Substring(0, 8), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            Dim ToDt As Date = Date.ParseExact(ToDate.Substring(0, 8), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            ' Produces a two-digit day, an upper-case three-letter month and a four-digit year
            ' joined by hyphens; the month comes from MonthName, so it follows the current
            ' culture.
            Dim FrmSql As String = FrmDt.Day.ToString("00") & "-" & MonthName(FrmDt.Month).Substring(0, 3).ToUpper & "-" & FrmDt.Year.ToString("0000")
            Dim ToSql As String = ToDt.Day.ToString("00") & "-" & MonthName(ToDt.Month).Substring(0, 3).ToUpper & "-" & ToDt.Year.ToString("0000")

            Dim SqlX As String
            ' Both queries are identical except for the date literals: Access takes them between #
            ' signs, the other path between single quotes.
            If param(0).ToLower = "msaccess" Then
                ' Each subquery picks, from the same voucher and b1 group, the first other ledger
                ' by srno with a negative or positive value and looks up its name. Val turns a
                ' non-numeric LedgerName into 0.
                SqlX = "SELECT TRAN2.DATE, (Select top 1 (Select Top 1 NameAlias from Help1 as H1 where H1.NameOrAlias = 1 and H1.Code = t21.mastercode1) " & _
                    "from Tran2 as t21 where t21.vchcode = tran2.vchcode And t21.rectype = 1 And t21.value1 < 0 And t21.mastercode1 <>  " & Val(LedgerName) & _
                    " and t21.b1=tran2.b1 order by t21.srno) As DebitMast, (Select top 1 (Select Top 1 NameAlias from Help1 as H1 where H1.NameOrAlias = 1 " & _
                    "and H1.Code = t22.mastercode1) from Tran2 as t22 where t22.vchcode = tran2.vchcode and t22.rectype = 1 and t22.value1 > 0 and t22.mastercode1 <> " & Val(LedgerName) & _
                    " and t22.b1=tran2.b1 order by t22.srno) AS CreditMast, TRAN2.VCHTYPE, TRAN2.VCHNO, TRAN2.VALUE1 as AMOUNT, TRAN2.VCHCODE, " & _
                    "                Vch.Narration1, Vch.Narration2, vch.purchasebillno, vch.purchasebilldate" & _
                    " FROM TRAN2 Left Join VchOtherInfo as Vch on Vch.Vchcode = Tran2.VchCode WHERE RECTYPE = 1 AND MASTERCODE1 = " & Val(LedgerName) & " AND MASTERCODE2 = 0 AND DATE >= #" & FrmSql & "# AND DATE <= #" & ToSql & "# ORDER BY TRAN2.DATE, TRAN2.VCHTYPE, TRAN2.VCHNO, TRAN2.VCHCODE, TRAN2.SRNO"
            Else
                SqlX = "SELECT TRAN2.DATE, (Select top 1 (Select Top 1 NameAlias from Help1 as H1 where H1.NameOrAlias = 1 and H1.Code = t21.mastercode1) " & _
                    "from Tran2 as t21 where t21.vchcode = tran2.vchcode And t21.rectype = 1 And t21.value1 < 0 And t21.mastercode1 <>  " & Val(LedgerName) & _
                    " and t21.b1=tran2.b1 order by t21.srno) As DebitMast, (Select top 1 (Select Top 1 NameAlias from Help1 as H1 where H1.NameOrAlias = 1 " & _
                    "and H1.Code = t22.mastercode1) from Tran2 as t22 where t22.vchcode = tran2.vchcode and t22.rectype = 1 and t22.value1 > 0 and t22.mastercode1 <> " & Val(LedgerName) & _
                    " and t22.b1=tran2.b1 order by t22.srno) AS CreditMast, TRAN2.VCHTYPE, TRAN2.VCHNO, TRAN2.VALUE1 as AMOUNT, TRAN2.VCHCODE, " & _
                    "                Vch.Narration1, Vch.Narration2, vch.purchasebillno, vch.purchasebilldate" & _
                    " FROM TRAN2 Left Join VchOtherInfo as Vch on Vch.Vchcode = Tran2.VchCode WHERE RECTYPE = 1 AND MASTERCODE1 = " & Val(LedgerName) & " AND MASTERCODE2 = 0 AND DATE >= '" & FrmSql & "' AND DATE <= '" & ToSql & "' ORDER BY TRAN2.DATE, TRAN2.VCHTYPE, TRAN2.VCHNO, TRAN2.VCHCODE, TRAN2.SRNO"
            End If

            Dim RsX As DAO.Recordset = FI.GetRecordset(SqlX)
            Dim VchList As String = ""
            Try
                ' The count is checked first so MoveFirst is never called on an empty recordset.
                If RsX.RecordCount > 0 Then
                    RsX.MoveFirst()
                    Do While RsX.EOF = False
                        ' One fragment is appended per matching row, so a voucher with several
                        ' such rows appears that many times.
                        VchList &= FI.GetVchXML(Trim(RsX.Fields("Vchcode").Value))
                        RsX.MoveNext()
                    Loop
                End If
            Finally
                ' Closing in Finally also runs when GetVchXML throws, and that exception then
                ' reaches the outer Catch.
                RsX.Close()
            End Try
            ' With no rows the result is just the empty envelope tags.
            RetStr = "<ENVELOP>" & VchList & "</ENVELOP>"
        Catch ex As Exception
            RetStr = "Please Check Busy Again."
        End Try
ExitProc:
        GetLedgerDetailBusy = RetStr
    End Function
End Module
