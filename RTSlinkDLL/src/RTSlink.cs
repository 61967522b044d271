using System;
using System.Text;
using System.Net;

namespace RTSlinkDLL
{

    /// <summary>
    /// Holds per-call request/response state in fields, so one instance must not be used by more
    /// than one thread at a time.
    /// </summary>
    public class RTSlink
    {
        // Class:		RTSlink
        // Purpose:		Allows to retrieve data from Tally.

        // declarations for client HTTP requests
        private HttpWebRequest WebReq;
        private HttpWebResponse WebResp;
        private System.IO.StreamReader loResponseStream;

        ~RTSlink()
        {
            if (WebResp != null) WebResp.Close();
            if (loResponseStream != null) loResponseStream.Close();
        }

        private string gstrKey = "YOUR_LICENSE_KEY";
        private bool bStop = true;

        // Sub:     RTSlink.Init
        // Purpose: Initializes RTSlink to enable DLL functions
        // Input:   strKey - the key that unlocks the DLL functions
        // Output:  None
        public void Init(string strKey)
        {
            // bStop stays true unless the exact key is supplied; a wrong key leaves earlier state
            // unchanged and reports nothing.
            if (strKey == gstrKey)
            {
                bStop = false;
            }
        }

        // Function:    RTSlink.SQLDelete
        // Purpose:     Deletes data from Tally for the given table and filter condition
        // Inputs:  1.  lpcszTable  : (i/p string) table name to look up the database
        //          2.  lpcszFilter : (i/p string) filter condition for deletion
        // Output:  returns (i/p long) 0 for sucessful deletion, -1 if input parameters are wrong or 1
        //          on error.
        public long SQLDelete(string lpcszTable, string lpcszFilter)
        {
            long result;
            const string strXMLPart0 = "<ENVELOPE><HEADER><TALLYREQUEST>Import Data</TALLYREQUEST></HEADER><BODY><IMPORTDATA><REQUESTDESC><REPORTNAME>All Masters</REPORTNAME></REQUESTDESC><REQUESTDATA><TALLYMESSAGE xmlns:UDF='TallyUDF'><";
            const string strXMLPart1 = " ACTION='Delete'><NAME.LIST><NAME>";
            const string strXMLPart1a = " ACTION='Delete'><NAME>";
            const string strXMLPart1b = " ACTION='Delete'>";
            const string strXMLPart2 = "</NAME></NAME.LIST>";
            const string strXMLPart2a = "</NAME>";
            const string strXMLPart3 = "</TALLYMESSAGE></REQUESTDATA></IMPORTDATA></BODY></ENVELOPE>";
            string strXMLRequest = "";
            try
            {
                // do the parameter validation and SQLRequest call
                if (lpcszTable.Length == 0)
                {
                    return -1;
                }
                if (lpcszFilter.Length == 0)
                {
                    return -1;
                }
                strXMLRequest = strXMLPart0;
                // The table and a voucher filter are inserted without XML escaping, so a quote or
                // angle bracket in either changes the request structure.
                strXMLRequest = strXMLRequest + lpcszTable;
                // Voucher deletes put the filter inside the element's opening tag as raw attribute
                // text, with no NAME attribute and no NAME element; other tables wrap it in
                // NAME='...'. For example, table "LEDGER" with filter "Cash" yields <LEDGER
                // NAME='Cash' ACTION='Delete'><NAME.LIST><NAME>Cash</NAME></NAME.LIST></LEDGER>.
                if (lpcszTable.StartsWith("VOUCHER"))
                {
                    strXMLRequest = strXMLRequest + " ";
                }
                else
                {
                    strXMLRequest = strXMLRequest + " NAME='";
                }
                strXMLRequest = strXMLRequest + (lpcszTable.StartsWith("VOUCHER") ? lpcszFilter : System.Security.SecurityElement.Escape(lpcszFilter));
                if (lpcszTable.StartsWith("VOUCHER"))
                {
                    strXMLRequest = strXMLRequest + " ";
                }
                else
                {
                    strXMLRequest = strXMLRequest + "'";
                }
                if (lpcszTable.StartsWith("VOUCHER"))
                {
                    strXMLRequest = strXMLRequest + strXMLPart1b;
                }
                else
                    if (lpcszTable.StartsWith("UNIT"))
                    {
                        strXMLRequest = strXMLRequest + strXMLPart1a;
                    }
                    else
                    {
                        strXMLRequest = strXMLRequest + strXMLPart1;
                    }
                if (!lpcszTable.StartsWith("VOUCHER"))
                {
                    strXMLRequest = strXMLRequest + System.Security.SecurityElement.Escape(lpcszFilter);
                }
                if (lpcszTable.StartsWith("VOUCHER"))
                {
                    strXMLRequest = strXMLRequest + " ";
                }
                else
                    if (lpcszTable.StartsWith("UNIT"))
                    {
                        strXMLRequest = strXMLRequest + strXMLPart2a;
                    }
                    else
                    {
                        strXMLRequest = strXMLRequest + strXMLPart2;
                    }
                strXMLRequest = strXMLRequest + "</";
                strXMLRequest = strXMLRequest + lpcszTable;
                strXMLRequest = strXMLRequest + ">";
                strXMLRequest = strXMLRequest + strXMLPart3;
                int nIdx = 0;
                result = 0;
                if (nIdx == 0)
                {
                    result = this.Send(strXMLRequest);
                }
                // Any non-zero result from Send, including -1 when Init has not unlocked the
                // instance, is reported as 1.
                if (result != 0)
                {
                    return 1;
                }
            }
            catch (Exception)
            {
                return 1;
            }
            return 0;
        }

        private bool bUnicode;

        // Function:	RTSlink.Send
        // Purpose:		Sends a client request to the server at the specified URI via an HTTP POST
        // Inputs:		pstrRequest - the full XML client request (POST data)
        //				pstrURI - the external URI to use
        // Output:		returns 0 for success, and an error value on failure
        public long Send(string pstrRequest, string pstrURI)
        {
            long result = 0;

            // clear the response
            gstrResponse = "";

            //
            // If stop indication is true, do nothing
            //
            if (bStop)
            {
                // Returns before any network activity, but the previous response has already been
                // cleared.
                return -1;
            }

            // create a byte array based on the request string;
            // it will be used to set the request Content-Length property
            byte[] lyRequest;
            // The same flag must drive the body bytes, Content-Type, the UNICODE header and the
            // response decoding; with UTF-16 each character takes two bytes, so "AB" gives a
            // ContentLength of 4.
            if (bUnicode)
            {
                lyRequest = UnicodeEncoding.Unicode.GetBytes(pstrRequest);
            }
            else
            {
                lyRequest = UTF8Encoding.UTF8.GetBytes(pstrRequest);
            }

            try
            {
                // create the WebRequest object and set the needed properties
                string strCompleteURI = this.CompleteURI(pstrURI);
                WebReq = (HttpWebRequest)WebRequest.Create(strCompleteURI);
                WebReq.Method = "POST";
                if (bUnicode == true)
                {
                    WebReq.ContentType = "text/xml;char-set=unicode";
                }
                else
                {
                    WebReq.ContentType = "text/xml;char-set=utf-8";
                }
                // Set from the encoded byte count, not the string length, because they differ for
                // UTF-16 and for non-ASCII UTF-8.
                WebReq.ContentLength = lyRequest.Length;
                // -1 means no timeout, so a server that accepts the connection but never answers
                // blocks this call indefinitely.
                WebReq.ReadWriteTimeout = -1;
                WebReq.Timeout = -1;
                WebReq.KeepAlive = false;
                if (bUnicode == true)
                {
                    WebHeaderCollection Headers = WebReq.Headers;
                    Headers.Add("UNICODE", "Yes");
                }

                // write the POST data to the webserver
                System.IO.Stream objRequestStream = WebReq.GetRequestStream();
                objRequestStream.Write(lyRequest, 0, lyRequest.Length);
                objRequestStream.Flush();
                objRequestStream.Close();

                // get the response
                WebResp = (HttpWebResponse)WebReq.GetResponse();

                // check if the response is valid
                if (WebResp.StatusCode != HttpStatusCode.OK)
                {
                    // A non-OK status still returns 0, leaving an empty response as the only sign.
                    gstrResponse = "";
                }
                else
                {
                    // get the reponse string
                    Encoding RespEnc;
                    if (bUnicode == true)
                    {
                        RespEnc = Encoding.Unicode;
                    }
                    else
                    {
                        RespEnc = Encoding.UTF8;
                    }
                    loResponseStream = new System.IO.StreamReader(WebResp.GetResponseStream(), RespEnc);
                    gstrResponse = loResponseStream.ReadToEnd();
                }
            }
            catch (Exception)
            {
                // Every failure, whether connection, DNS, timeout or HTTP error status thrown by
                // GetResponse, maps to this single code.
                result = 10061;
            }
            finally
            {
                // These fields keep pointing at the closed objects after the call; the finalizer
                // closes them again.
                if (WebResp != null)
                {
                    WebResp.Close();
                }
                if (loResponseStream != null)
                {
                    loResponseStream.Close();
                }
            }
            return result;
        }

        // Function:	RTSlink.GetResponse
        // Purpose:		Returns the body of the last response
        // Inputs:		none
        // Output:		body of the last response
        public string GetResponse()
        {
            // Holds the body of the most recent Send only; it is empty after a failure, a non-OK
            // status, or a call made before Init.
            return gstrResponse;
        }

        // Function:	RTSlink.Send
        // Purpose:		Sends a client request to an assumed server on the local machine.
        // Inputs:		pstrXMLRequest - the full XML client request (POST data)
        // Output:		returns 0 for success, and an error value on failure
        public long Send(string pstrXMLRequest)
        {
            return this.Send(pstrXMLRequest, "http://127.0.0.1:9000");
        }

        // Function:    RTSlink.CompleteURI
        // Purpose:     Build a Tally-acceptable URI from input URI
        // Inputs:      pstrURI - the input URI (string)
        // Output:      a fully qualified Tally-acceptable URL
        private string CompleteURI(string pstrURI)
        {
            string strURI;
            strURI = pstrURI;

            // if passed datasource property is not a complete URI, build one
            if (strURI.StartsWith("HTTP:", StringComparison.OrdinalIgnoreCase) == false)
            {
                if (strURI.Contains(":") == false)
                {
                    strURI = "http://" + strURI + ":9000";
                }
                else
                {
                    strURI = "http://" + strURI;
                }
            }
            return strURI;
        }

        // Function:    RTSlink.SQLRequest
        // Purpose:     Build a Tally SQlRequest using the supplied parameters and send it via HTTP POST
        // Inputs:      pstrSQLRequest - the SQL query
        //				pstrURI - the URI to send the POST to
        //              pstrFormat - the format to request the query result be returned in
        // Output:      returns 0 for success, and an error value on failure
        private string strXMLPart1 = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><REPORTNAME>ODBC Report</REPORTNAME><SQLREQUEST Type='General' Method='SQLExecute'>";
        private string gstrResponse;

        public long SQLRequest(string pstrSQLRequest, string pstrURI, string pstrFormat)
        {
            // Build a Tally SQlRequest using the supplied parameters and send it via HTTP POST

            // build request envelope
            string strXMLPart2 = "</SQLREQUEST><STATICVARIABLES><SVEXPORTFORMAT>$$SysName:";
            const string strXMLPart3 = "</SVEXPORTFORMAT></STATICVARIABLES></REQUESTDESC><REQUESTDATA/></EXPORTDATA></BODY></ENVELOPE>";
            string strXMLRequest = strXMLPart1;
            // The query text is inserted without XML escaping, so characters such as < or & in the
            // SQL alter the envelope.
            strXMLRequest = strXMLRequest + pstrSQLRequest;
            strXMLRequest = strXMLRequest + strXMLPart2;
            strXMLRequest = strXMLRequest + pstrFormat;
            strXMLRequest = strXMLRequest + strXMLPart3;

            // do the POST
            string strCompleteURI = this.CompleteURI(pstrURI);
            return this.Send(strXMLRequest, strCompleteURI);
        }

        // Function:	RTSlink.SQLRequest
        // Purpose:		Wrapper for SQLRequest(pstrSQLRequest,pstrURI,pstrFormat) to support defaulting
        //				the format parameter to XML
        // Inputs:		se above
        // Output:		above
        public long SQLRequest(string pstrSQLRequest, string pstrURI)
        {
            return this.SQLRequest(pstrSQLRequest, pstrURI, "XML");
        }

        // Function:	RTSlink.SQLRequest
        // Purpose:		Wrapper for SQLRequest(pstrSQLRequest,pstrURI,pstrFormat) to support defaulting
        //				the URI and format parameters to localhost and XML, respectively
        // Inputs:		se above
        // Output:		above
        public long SQLRequest(string pstrSQLRequest)
        {
            return this.SQLRequest(pstrSQLRequest, "http://127.0.0.1:9000", "XML");
        }
    }

}
