using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

namespace EVTARO.CongKyService
{
    /// <summary>
    /// The program's shared state, set by the main window and read by CKSService.
    /// </summary>
    public static class Common
    {
        /// <summary>The certificate chosen at the start.</summary>
        public static X509Certificate2 Cert;
        /// <summary>The certificates of CurrentUser\My keyed by their subject.</summary>
        public static Hashtable listCer = new Hashtable();
        /// <summary>The log text box.</summary>
        public static TextBox objText;
        /// <summary>The PDF files waiting to be signed, and the signed ones not yet fetched.</summary>
        public static List<clsPDFSign> listPDF = new List<clsPDFSign>();
    }

    /// <summary>
    /// A PDF file queued by SignatureVELNONEXFile; the main window's timer signs it.
    /// </summary>
    public class clsPDFSign
    {
        public byte[] data;
        public string guid;
        public bool isSigned;
        public bool isSuccess;
        public string commentFail;

        public clsPDFSign(byte[] data, string guid)
        {
            this.data = data;
            this.guid = guid;
        }
    }

    public static class ErrorLog
    {
        /// <summary>
        /// Appends an entry to fileName, as GarbeVik's mdErrorLog writes it.
        /// </summary>
        public static void WriteToErrorLog(string fileName, string strMSG, string strTrace, string strTitleFunction)
        {
            try
            {
                File.AppendAllText(fileName, "#Title: " + strTitleFunction + "\r\n" +
                    "#Message: " + strMSG + "\r\n" +
                    "#StackTrace: " + strTrace + "\r\n" +
                    "#Date/Time: " + DateTime.Now.ToString() + "\r\n" +
                    "================================================\r\n");
            }
            catch (Exception)
            {
            }
        }
    }
}
