/*
 * Implements a WCF service that digitally signs data sent by clients: invoice XML, customs XML
 * strings, and Office or PDF files. Most methods sign with the single certificate in Common.Cert,
 * while SignatureInvoices picks a certificate per invoice from Common.listCer by the seller tax
 * code. PDF signing is asynchronous: SignatureVELNONEXFile queues the file in the shared
 * Common.listPDF and returns a guid with code "02", and the client then polls
 * GetResultSignturePDFFile until that entry is signed. Results use code "00" for success, "01" for
 * failure and "02" for pending, with the payload or error text in XmlContent. SetCurrentClient
 * should be called first so that ShowMessage can log activity to the shared Common.objText
 * control.
 */
using System;
using System.Collections;
using System.ServiceModel;
using System.Windows.Forms;
using System.Xml;
using com.garreria.ics.schemas.v1.xmldisg;
using SignLib2003;
using EVTARO.CKSServiceInterface;
using System.Security.Cryptography.X509Certificates;
using System.IO;
using System.Text;

namespace EVTARO.CongKyService
{
    /// <summary>
    /// With IncludeExceptionDetailInFaults, exceptions that escape a method (such as those rethrown
    /// by SignatureInvoice) reach the client as faults carrying the exception details.
    /// </summary>
    [ServiceBehavior(IncludeExceptionDetailInFaults = true)]
    public class CKSService : ICKSService
    {
        /// <summary>
        /// Stays null until SetCurrentClient is called, and while it is null ShowMessage logs
        /// nothing.
        /// </summary>
        private ClientConnect currentClient;
        private string path_File = null;
        private string mssLoi = "Ký không thành công";
        SignDocument signOffice2003;
        /// <summary>
        /// Error log in the application base directory; SignatureInvoices writes both
        /// missing-certificate and exception entries here.
        /// </summary>
        string fileLog = AppDomain.CurrentDomain.BaseDirectory + "CongKyService.txt";
        Patient[] pat;
        public Boolean isDangKyPDF = true;
        /// <summary>
        /// Seeds three sample Patient records, so GetPatient and SetPatient accept indexes 0 to 2.
        /// </summary>
        public CKSService()
        {
            pat = new Patient[3];
            pat[0] = new Patient();
            pat[0].FirstName = "Bob";
            pat[0].LastName = "Chandler";

            pat[1] = new Patient();
            pat[1].FirstName = "Joe";
            pat[1].LastName = "Klink";

            pat[2] = new Patient();
            pat[2].FirstName = "Sally";
            pat[2].LastName = "Wilson";
        }

        public void SetCurrentClient(ClientConnect client)
        {
            currentClient = client;
        }

        public Patient GetPatient(int index)
        {
            // GetUpperBound(0) is 2 here, so only 0, 1 and 2 pass; for example, index 3 or -1
            // yields a new empty Patient instead of throwing.
            if ((index <= pat.GetUpperBound(0)) && (index > -1))
            {
                return pat[index];
            }
            else
            {
                return new Patient();
            }
        }

        public void SetPatient(int index, Patient patient)
        {
            // An out-of-range index is ignored silently, leaving the array unchanged.
            if ((index <= pat.GetUpperBound(0)) && (index > -1))
            {
                pat[index] = patient;
            }
        }

        public DataInvoice[] SignatureInvoices_old(DataInvoice[] datas)
        {

            foreach (DataInvoice data in datas)
            {
                ShowMessage(data.XmlContent);
                // When no certificate is loaded, the item is returned with its XmlContent and
                // Status unchanged.
                if (Common.Cert != null)
                {
                    try
                    {
                        string EInvoiceXmlData = data.XmlContent;
                        XmlDocument document = new XmlDocument();
                        document.LoadXml(EInvoiceXmlData);

                        EInvoiceXmlData = SignHelper.Sign(document, Common.Cert, "data");
                        data.XmlContent = EInvoiceXmlData;
                        data.Status = 1;
                    }
                    catch (Exception ex)
                    {
                        // On failure the XML is replaced by the exception message, so callers must
                        // check Status (1 signed, -1 failed) before using XmlContent.
                        data.XmlContent = ex.Message;
                        data.Status = -1;
                    }
                }
            }

            return datas;
        }

        public DataInvoice SignatureInvoice(DataInvoice data)
        {
            ShowMessage(data.XmlContent);

            try
            {
                string EInvoiceXmlData = data.XmlContent;
                XmlDocument document = new XmlDocument();
                document.LoadXml(EInvoiceXmlData);
                document.Save("Data.xml");
                // Without a loaded certificate, the data is returned unsigned with its Status
                // untouched, and no error is raised.
                if (Common.Cert != null)
                {

                    EInvoiceXmlData = SignHelper.Sign(document, Common.Cert, "data");
                    data.XmlContent = EInvoiceXmlData;
                    data.Status = 1;
                }

                return data;
            }
            catch (Exception)
            {
                // Rethrowing preserves the original stack trace, and WCF turns the exception into
                // a fault for the caller.
                throw;
            }

        }

        public X509Certificate2 GetCertFromHashTable(string mst)
        {
            // Returns the first matching entry in the hashtable's enumeration order, and returns
            // null when listCer is empty or nothing matches.
            foreach (DictionaryEntry de in Common.listCer)
            {
                // The subject must carry exactly this tax code, as "MST:" + mst ending one of its parts.
                if (Array.Exists(de.Key.ToString().Split(','), part => part.Trim().EndsWith("MST:" + mst, StringComparison.Ordinal)))
                    return (X509Certificate2)de.Value;
            }
            return null;
        }

        public DataInvoice[] SignatureInvoices(DataInvoice[] datas)
        {
            string mst = string.Empty;
            // Each invoice has its own try block, so one malformed or unsigned invoice does not
            // stop the others in the batch.
            foreach (DataInvoice data in datas)
            {
                ShowMessage(data.XmlContent);
                try
                {
                    string EInvoiceXmlData = data.XmlContent;
                    XmlDocument document = new XmlDocument();
                    document.LoadXml(EInvoiceXmlData);

                    // A missing inv:invoice, inv:invoiceData or inv:sellerTaxCode element makes an
                    // indexer return null, and the resulting NullReferenceException is caught
                    // below as a per-invoice failure.
                    mst = document["inv:invoice"]["inv:invoiceData"]["inv:sellerTaxCode"].InnerXml;
                    X509Certificate2 cerNb = GetCertFromHashTable(mst);
                    // A null result means no loaded certificate matches the seller tax code, and
                    // the invoice is marked -1 instead of being signed with Common.Cert.
                    if (cerNb !=null)
                    {
                        EInvoiceXmlData = SignHelper.Sign(document, cerNb, "data");
                        data.XmlContent = EInvoiceXmlData;
                        data.Status = 1;
                    }
                    else
                    {
                        ErrorLog.WriteToErrorLog(fileLog, data.Id + " _ Không tìm thấy chữ ký số.", "", "SignatureInvoices");
                        data.XmlContent = "Không tìm thấy chữ ký số";
                        data.Status = -1;
                    }
                }
                catch (Exception ex)
                {
                    // Both the invoice Id and the stack trace go to the log, but the caller
                    // receives only the message.
                    ErrorLog.WriteToErrorLog(fileLog, data.Id + " _ " + ex.Message, ex.StackTrace, "SignatureInvoices");
                    data.XmlContent = ex.Message;
                    data.Status = -1;
                }
            }

            return datas;
        }

        /// <summary>
        /// data is passed by ref to the signer, so on success the same variable holds the signed
        /// output that is returned in XmlContent.
        /// </summary>
        public KetQuaVelnonex SignatureVELNONEX(string data, bool onlySign = true,string boundary="")
        {
            ShowMessage(data);
            Boolean isSuccess = true;
            KetQuaVelnonex kqVELNONEX = new KetQuaVelnonex();
            try
            {
                // onlySign selects the static plain signer; otherwise an instance signer is used
                // that also takes the boundary string.
                if (onlySign)
                {
                    isSuccess = GarbeVik.clsSign.Sign(data, Common.Cert, ref data);
                }
                else
                {
                    isSuccess = new GarbeVik.clsSign().SignCongKyPhanTan(data, Common.Cert, ref data, boundary);
                }
                if (isSuccess)
                {
                    kqVELNONEX.Code = "00";
                    kqVELNONEX.XmlContent = data;
                }
                else
                {
                    kqVELNONEX.Code = "01";
                    kqVELNONEX.XmlContent = "Ký số không thành công.";
                }
                return kqVELNONEX;
            }
            catch (Exception ex)
            {
                kqVELNONEX.Code = "01";
                // The error payload joins the message and stack trace with a "-----" separator
                // line.
                kqVELNONEX.XmlContent = ex.Message + "\r\n-----" + ex.StackTrace;
                return kqVELNONEX;
            }
        }
        public KetQuaVelnonex SignatureECUSV4(string data)
        {
            ShowMessage(data);
            KetQuaVelnonex kqVELNONEX = new KetQuaVelnonex();
            string strCert = "";
            try
            {
                // strCert is filled by ref from the signer and returned in StrCert whether the
                // signing succeeds, fails or throws.
                if (GarbeVik.clsSign.SignV4(data, Common.Cert, ref data, ref strCert))
                {
                    kqVELNONEX.Code = "00";
                    kqVELNONEX.XmlContent = data;
                    kqVELNONEX.StrCert = strCert;
                }
                else
                {
                    kqVELNONEX.Code = "01";
                    kqVELNONEX.XmlContent = "Ký số không thành công.";
                    kqVELNONEX.StrCert = strCert;
                }
                return kqVELNONEX;
            }
            catch (Exception ex)
            {
                kqVELNONEX.Code = "01";
                kqVELNONEX.XmlContent = ex.Message + "\r\n-----" + ex.StackTrace;
                kqVELNONEX.StrCert = strCert;
                return kqVELNONEX;
            }

        }
        /// <summary>
        /// The argument is ignored; each call appends a line with the day/month/year timestamp,
        /// 24-hour time and the current client name to the shared text control.
        /// </summary>
        private void ShowMessage(object data)
        {
            if (currentClient != null)
                Common.objText.Text += Environment.NewLine + string.Format("{0:d/M/yyyy HH:mm:ss}", DateTime.Now) + " Xử lý dữ liệu [" + currentClient.NameClient + "] ";
        }


        /// <summary>
        /// Returns the DER-encoded raw certificate bytes, or null when no certificate is loaded.
        /// </summary>
        public byte[] GetSubjectCommonCert()
        {
            if (Common.Cert != null)
                return Common.Cert.GetRawCertData();
            return null;
        }
        /// <summary>
        /// Output format: a 4-byte uncompressed length from BitConverter (machine byte order)
        /// followed by the GZip data, all Base64-encoded; for example, a 1000-byte input gives a
        /// prefix holding 1000 and then the compressed bytes.
        /// </summary>
        private string LHCCompress(byte[] buffer)
        {
            try
            {
                MemoryStream stream = new MemoryStream();
                // leaveOpen is true so the MemoryStream can still be read after disposing the
                // GZipStream flushes the final compressed block.
                using (System.IO.Compression.GZipStream gzip =
                new System.IO.Compression.GZipStream(stream,
                System.IO.Compression.CompressionMode.Compress, true))
                {
                    gzip.Write(buffer, 0, buffer.Length);
                }
                // The stream must be rewound before reading because writing left its position at
                // the end.
                stream.Position = 0;
                byte[] compressedData = new byte[stream.Length];
                stream.Read(compressedData, 0, compressedData.Length);
                byte[] includeLengthData = new byte[compressedData.Length + 4];
                Buffer.BlockCopy(compressedData, 0, includeLengthData, 4,
                compressedData.Length);
                Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0,
                includeLengthData, 0, 4);
                return Convert.ToBase64String(includeLengthData);
            }
            catch (Exception ex)
            {
                // Errors come back as text in place of Base64, so the caller cannot tell them
                // apart by type.
                return ex.Message + "\r\n" + ex.StackTrace;
            }

        }
        /// <summary>
        /// Polling counterpart to the PDF branch of SignatureVELNONEXFile; the guid is the one that
        /// method returned in XmlContent.
        /// </summary>
        public KetQuaVelnonex GetResultSignturePDFFile(string guid)
        {
            KetQuaVelnonex kqVELNONEX = new KetQuaVelnonex();

            string strCert = "";
            try
            {
                foreach (clsPDFSign pdfSign in Common.listPDF)
                {
                    if (pdfSign.guid == guid)
                    {
                        // Code "02" tells the caller to poll again later; the entry stays in the
                        // list.
                        if (!pdfSign.isSigned)
                        {
                            kqVELNONEX.Code = "02";
                            kqVELNONEX.XmlContent ="Đang chờ xử lí ký tập tin PDF";
                            kqVELNONEX.StrCert = strCert;
                            return kqVELNONEX;
                        }
                        // A failed entry is not removed, so later polls for this guid keep
                        // returning the same failure.
                        if (!pdfSign.isSuccess)
                        {
                            kqVELNONEX.Code = "01";
                            kqVELNONEX.XmlContent = "Ký tập tin PDF không thành công.\r\n" + pdfSign.commentFail;
                            kqVELNONEX.StrCert = strCert;
                            return kqVELNONEX;
                        }
                        else
                        {
                            kqVELNONEX.Code = "00";
                            kqVELNONEX.XmlContent = Convert.ToBase64String(pdfSign.data);
                            kqVELNONEX.StrCert = strCert;
                            // Only a successful result removes the entry, so a second poll with
                            // the same guid reports it as not found; removing inside the foreach
                            // is harmless because the method returns at once.
                            Common.listPDF.Remove(pdfSign);
                            return kqVELNONEX;
                        }
                    }
                }
                // Reached when no queued PDF has this guid, whether it never existed or was
                // already collected.
                kqVELNONEX.Code = "01";
                kqVELNONEX.XmlContent = "Không tìm thấy file PDF có mã số " + guid + ".";
                return kqVELNONEX;
            }
            catch (Exception ex)
            {
                kqVELNONEX.Code = "01";
                kqVELNONEX.XmlContent = ex.Message + "\r\n" + ex.StackTrace;
                kqVELNONEX.StrCert = strCert;
                return kqVELNONEX;
            }
        }
        public KetQuaVelnonex SignatureVELNONEXFile(byte[] data, string typeFile)
        {
            ShowMessage(null);
            KetQuaVelnonex kqVELNONEX = new KetQuaVelnonex();

            string strCert = "";
            bool isSuccess = true;
            // Names the temporary copy of the upload; this guid is separate from the one returned
            // to the client for PDF polling.
            string strGuid = Guid.NewGuid().ToString().ToUpper();
            string path = Application.StartupPath;
            try
            {
                // Rejecting file-name characters keeps the extension from changing the temporary
                // path.
                if (typeFile != null && typeFile.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                {
                    kqVELNONEX.Code = "01";
                    kqVELNONEX.XmlContent = "Loại tập tin không đúng định dạng.";
                    kqVELNONEX.StrCert = strCert;
                    return kqVELNONEX;
                }
                if (!Directory.Exists(path + "\\\\Tempts")) Directory.CreateDirectory(path + "\\\\Tempts");
                File.WriteAllBytes(path + "\\\\Tempts\\\\" + strGuid + "." + typeFile, data);
                // PDFs are not signed here: they are queued in Common.listPDF for later
                // processing, and the caller gets a new guid with code "02" to poll.
                if (typeFile.ToUpper() == "PDF")
                {
                    string guidPDF = Guid.NewGuid().ToString().ToUpper();
                    clsPDFSign pdfSign = new clsPDFSign(data, guidPDF);
                    Common.listPDF.Add(pdfSign);
                    kqVELNONEX.Code = "02";
                    kqVELNONEX.XmlContent = guidPDF;
                    kqVELNONEX.StrCert = strCert;
                    return kqVELNONEX;
                }
                // Only XLSX and DOCX are signed in place; any other extension returns code "01"
                // without signing.
                if (typeFile.ToUpper() == "XLSX" || typeFile.ToUpper() == "DOCX")
                    isSuccess = ESignLibrary.ESign.SignOfficeDocument(path + "\\\\Tempts\\\\" + strGuid + "." + typeFile, Common.Cert);
                else
                {
                    kqVELNONEX.Code = "01";
                    kqVELNONEX.XmlContent = "Loại tập tin không đúng định dạng.";
                    kqVELNONEX.StrCert = strCert;
                    return kqVELNONEX;
                }
                // Office documents are signed in place, so the signed bytes are read back from the
                // same temporary path.
                if (isSuccess)
                {
                    kqVELNONEX.Code = "00";
                    if (typeFile.ToUpper() == "PDF")
                        kqVELNONEX.XmlContent = Convert.ToBase64String(File.ReadAllBytes(path + "\\\\Tempts\\\\" + strGuid + "_SIGNED." + typeFile));
                    else
                        kqVELNONEX.XmlContent = Convert.ToBase64String(File.ReadAllBytes(path + "\\\\Tempts\\\\" + strGuid + "." + typeFile));
                    kqVELNONEX.StrCert = strCert;
                }
                else
                {
                    kqVELNONEX.Code = "01";
                    kqVELNONEX.XmlContent = "Không ký được tập tin.";
                    kqVELNONEX.StrCert = strCert;
                }
                return kqVELNONEX;
            }
            catch (Exception ex)
            {
                kqVELNONEX.Code = "01";
                kqVELNONEX.XmlContent = ex.Message + "\r\n" + ex.StackTrace;
                kqVELNONEX.StrCert = strCert;
                return kqVELNONEX;
            }
            finally
            {
                // The finally block runs on every return path, including the early ones, and
                // deletes the temporary input and any _SIGNED output, so no uploaded file stays in
                // Tempts.
                if (File.Exists(path + "\\\\Tempts\\\\" + strGuid + "." + typeFile)) File.Delete(path + "\\\\Tempts\\\\" + strGuid + "." + typeFile);
                if (File.Exists(path + "\\\\Tempts\\\\" + strGuid + "_SIGNED." + typeFile)) File.Delete(path + "\\\\Tempts\\\\" + strGuid + "_SIGNED." + typeFile);
            }
        }
    }
}
