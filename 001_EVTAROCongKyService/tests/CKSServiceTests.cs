/*
 * Calls every operation of the contract through a real HTTP channel to the service hosted by
 * ServiceFixture, checking each result independently rather than trusting the reply. XML
 * signatures are checked with SignedXml, VELNONEX signatures with clsSign.Verify_Sign, the ECUSV4
 * signature with the certificate's RSA key, Office packages with AssertSigned and PDFs with the
 * pdfsig tool. All tests share one host and its state: the patient list, the PDF queue, the log
 * file and the log text box.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using EVTARO.CKSServiceInterface;
using EVTARO.CongKyService;
using Xunit;

public class CKSServiceTests : IClassFixture<ServiceFixture>
{
    /// <summary>
    /// Vietnamese text, so the UTF-8 round trip through the service and the signature is exercised.
    /// </summary>
    const string Text = "Tờ khai hải quan số 100123 - Công ty Cổ phần Thương mại";
    readonly ServiceFixture fx;
    readonly ICKSService client;

    public CKSServiceTests(ServiceFixture fx)
    {
        this.fx = fx;
        client = fx.Client;
    }

    static DataInvoice Invoice(string id, string sellerTaxCode)
    {
        // The invoiceData element carries the id "data", and the seller tax code is the value J3
        // varies to find or miss a certificate.
        return new DataInvoice { Id = id, XmlContent = "<inv:invoice xmlns:inv=\"http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1\">"
            + "<inv:invoiceData id=\"data\"><inv:sellerTaxCode>" + sellerTaxCode + "</inv:sellerTaxCode>"
            + "<inv:totalAmountWithVAT>110000</inv:totalAmountWithVAT></inv:invoiceData></inv:invoice>" };
    }

    /// <summary>
    /// CheckSignature without arguments uses the key from the signature's own KeyInfo, so this
    /// proves integrity but not which certificate signed.
    /// </summary>
    static bool Verifies(string xml)
    {
        XmlDocument doc = new XmlDocument { PreserveWhitespace = true };
        doc.LoadXml(xml);
        SignedXml signedXml = new SignedXml(doc);
        signedXml.LoadXml((XmlElement)doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)[0]);
        return signedXml.CheckSignature();
    }

    [Fact]
    public void J1_PatientSetIsReadBack_OutOfRangeGivesEmpty()
    {
        // Patient 1 starts with LastName "Klink"; indexes 3 and -1 lie outside the list and give a
        // Patient with null fields instead of a fault.
        Assert.Equal("Klink", client.GetPatient(1).LastName);
        client.SetPatient(1, new Patient { FirstName = "Lan", LastName = "Nguyễn" });
        Assert.Equal("Nguyễn", client.GetPatient(1).LastName);
        Assert.Null(client.GetPatient(3).FirstName);
        Assert.Null(client.GetPatient(-1).LastName);
    }

    [Fact]
    public void J2_SignatureInvoice_AndOld_ReturnVerifiedXml()
    {
        DataInvoice one = client.SignatureInvoice(Invoice("HD1", "0101234567"));
        Assert.Equal(1, one.Status);
        Assert.True(Verifies(one.XmlContent));
        DataInvoice[] old = client.SignatureInvoices_old(new[] { Invoice("HD2", "0101234567") });
        Assert.Equal(1, old[0].Status);
        Assert.True(Verifies(old[0].XmlContent));
    }

    [Fact]
    public void J3_SignatureInvoices_SellerWithoutCertificate_FailsAndIsLogged()
    {
        // A fresh id makes the log assertion match this run's entry, since the log file only ever
        // grows.
        string id = "HD-" + Guid.NewGuid();
        // One batch mixes a known tax code, an unknown one, a shorter code and an empty one; the
        // failures do not stop the batch, and results keep the input order.
        DataInvoice[] result = client.SignatureInvoices(new[] { Invoice("HD3", "0101234567"), Invoice(id, "0108888888"),
            Invoice("HD4", "01234567"), Invoice("HD5", "") });
        Assert.Equal(1, result[0].Status);
        Assert.True(Verifies(result[0].XmlContent));
        Assert.Equal(-1, result[1].Status);
        // a tax code that is only part of the certificate's, or none, finds no certificate
        Assert.Equal(-1, result[2].Status);
        Assert.Equal(-1, result[3].Status);
        Assert.Equal("Không tìm thấy chữ ký số", result[1].XmlContent);
        // The entry follows the ErrorLog layout, written to CongKyService.txt in the base
        // directory.
        Assert.Contains("#Message: " + id + " _ Không tìm thấy chữ ký số.",
            File.ReadAllText(AppDomain.CurrentDomain.BaseDirectory + "CongKyService.txt"));
    }

    [Fact]
    public void J4_SignatureVELNONEX_OnlySign_GivesPkcs7OfText()
    {
        KetQuaVelnonex kq = client.SignatureVELNONEX(Text, true, "");
        Assert.Equal("00", kq.Code);
        Assert.True(GarbeVik.clsSign.Verify_Sign(Text, kq.XmlContent));
    }

    [Fact]
    public void J5_SignatureVELNONEX_Envelope_UsesBoundary()
    {
        const string boundary = "----3f2504e04f8911d39a0c0305e82c3301";
        KetQuaVelnonex kq = client.SignatureVELNONEX(Text, false, boundary);
        Assert.Equal("00", kq.Code);
        // Line ends arrive as "\n": the XML of the reply carries "\r\n" as "\n".
        string[] lines = kq.XmlContent.Split('\n');
        // The signature is taken from line index 7 of the envelope and must verify on its own
        // before the whole envelope is compared.
        string signature = lines[7];
        Assert.True(GarbeVik.clsSign.Verify_Sign(Text, signature));
        // The expected envelope is rebuilt locally with the same signature and boundary, with its
        // CRLF line ends turned into LF.
        Assert.Equal(new GarbeVik.clsSign().EDI_Envelop_Sign(Text, signature, boundary).Replace("\r\n", "\n"), kq.XmlContent);
        Assert.StartsWith("--" + boundary + "\n" + Text + "\n", kq.XmlContent);
    }

    [Fact]
    public void J6_SignatureECUSV4_VerifiesWithReturnedCertificate()
    {
        KetQuaVelnonex kq = client.SignatureECUSV4(Text);
        Assert.Equal("00", kq.Code);
        // StrCert is the base64 DER of the certificate in use, the one the fixture installed.
        Assert.Equal(fx.Cert.RawData, Convert.FromBase64String(kq.StrCert));
        RSACryptoServiceProvider rsa = (RSACryptoServiceProvider)new X509Certificate2(Convert.FromBase64String(kq.StrCert)).PublicKey.Key;
        byte[] hash = new SHA1Managed().ComputeHash(Encoding.UTF8.GetBytes(Text));
        // XmlContent is a PKCS#1 SHA-1 signature over the UTF-8 bytes of the text, checked against
        // the certificate's public key.
        Assert.True(rsa.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA1"), Convert.FromBase64String(kq.XmlContent)));
    }

    [Fact]
    public void J7_GetSubjectCommonCert_GivesChosenCertificate()
    {
        Assert.Equal(fx.Cert.RawData, client.GetSubjectCommonCert());
    }

    /// <summary>
    /// Builds a minimal package with one part and a package relationship to it; ToArray is taken
    /// after the using block so the package has been flushed.
    /// </summary>
    static byte[] OfficeFile(string partName, string contentType)
    {
        MemoryStream ms = new MemoryStream();
        using (Package package = Package.Open(ms, FileMode.Create))
        {
            PackagePart part = package.CreatePart(new Uri(partName, UriKind.Relative), contentType);
            using (StreamWriter w = new StreamWriter(part.GetStream()))
                w.Write("<doc xmlns=\"urn:test\">Hợp đồng</doc>");
            package.CreateRelationship(part.Uri, TargetMode.Internal,
                "http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument");
        }
        return ms.ToArray();
    }

    // The package signature verifies and its Manifest holds every other part with its digest.
    void AssertSigned(byte[] file)
    {
        using (Package package = Package.Open(new MemoryStream(file), FileMode.Open, FileAccess.Read))
        {
            // Single means exactly one origin and one signature relationship, so a file signed
            // twice would fail here.
            PackagePart origin = package.GetPart(package.GetRelationshipsByType(
                "http://schemas.openxmlformats.org/package/2006/relationships/digital-signature/origin").Single().TargetUri);
            // The signature target is relative to the origin part and has to be resolved against
            // its URI.
            PackagePart sigPart = package.GetPart(PackUriHelper.ResolvePartUri(origin.Uri, origin.GetRelationshipsByType(
                "http://schemas.openxmlformats.org/package/2006/relationships/digital-signature/signature").Single().TargetUri));
            XmlDocument doc = new XmlDocument { PreserveWhitespace = true };
            doc.Load(sigPart.GetStream());
            SignedXml signedXml = new SignedXml(doc);
            signedXml.LoadXml(doc.DocumentElement);
            // With verifySignatureOnly true the certificate's chain is not checked, only that its
            // key made the signature.
            Assert.True(signedXml.CheckSignature(fx.Cert, true));
            XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
            ns.AddNamespace("d", SignedXml.XmlDsigNamespaceUrl);
            List<string> signed = new List<string>();
            foreach (XmlElement r in doc.SelectNodes("//d:Manifest/d:Reference", ns))
            {
                string uri = r.GetAttribute("URI").Split('?')[0];
                signed.Add(uri);
                // Relationship parts are digested after their transform, so their raw bytes cannot
                // be compared here.
                if (uri.EndsWith(".rels")) continue;
                using (Stream s = package.GetPart(new Uri(uri, UriKind.Relative)).GetStream())
                    Assert.Equal(r.SelectSingleNode("d:DigestValue", ns).InnerText, Convert.ToBase64String(new SHA1Managed().ComputeHash(s)));
            }
            // The expected names are those of the three that exist, for a docx "/_rels/.rels" and
            // "/word/document.xml", and they must equal the manifest's names exactly, with no part
            // missing or extra.
            Assert.Equal(new[] { "/_rels/.rels", "/word/document.xml", "/xl/workbook.xml" }.Where(u => package.PartExists(new Uri(u, UriKind.Relative))),
                signed.OrderBy(u => u, StringComparer.Ordinal));
        }
    }

    [Fact]
    public void J8_SignatureVELNONEXFile_SignsDocxAndXlsx_RefusesOtherTypes()
    {
        KetQuaVelnonex docx = client.SignatureVELNONEXFile(OfficeFile("/word/document.xml",
            "application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml"), "docx");
        Assert.Equal("00", docx.Code);
        AssertSigned(Convert.FromBase64String(docx.XmlContent));
        KetQuaVelnonex xlsx = client.SignatureVELNONEXFile(OfficeFile("/xl/workbook.xml",
            "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml"), "xlsx");
        Assert.Equal("00", xlsx.Code);
        AssertSigned(Convert.FromBase64String(xlsx.XmlContent));
        Assert.Equal("01", client.SignatureVELNONEXFile(Encoding.UTF8.GetBytes(Text), "txt").Code);
        // A path-like type such as "../docx" is refused like any unknown type.
        Assert.Equal("01", client.SignatureVELNONEXFile(Encoding.UTF8.GetBytes(Text), "../docx").Code);
    }

    [Fact]
    public void J9_SignatureVELNONEXFile_Pdf_IsSignedByTheProgram()
    {
        PdfSharp.Pdf.PdfDocument pdf = new PdfSharp.Pdf.PdfDocument();
        pdf.AddPage();
        MemoryStream ms = new MemoryStream();
        pdf.Save(ms);
        // The program's timer may sign the file before the first poll: queue it again then.
        KetQuaVelnonex queued = null, result = null;
        // If the timer signs the file before the first poll, that poll already shows "00"; the
        // file is then queued again, up to three times, until a poll sees it pending.
        for (int i = 0; i < 3 && (result == null || result.Code != "02"); i++)
        {
            queued = client.SignatureVELNONEXFile(ms.ToArray(), "pdf");
            Assert.Equal("02", queued.Code);
            result = client.GetResultSignturePDFFile(queued.XmlContent);
        }
        Assert.Equal("02", result.Code);
        // Polls every 500 ms, up to 60 times or about 30 seconds, until the file is no longer
        // pending.
        for (int i = 0; i < 60 && result.Code == "02"; i++)
        {
            Thread.Sleep(500);
            result = client.GetResultSignturePDFFile(queued.XmlContent);
        }
        Assert.Equal("00", result.Code);
        string file = Path.GetTempFileName();
        File.WriteAllBytes(file, Convert.FromBase64String(result.XmlContent));
        Process pdfsig = Process.Start(new ProcessStartInfo("pdfsig", file) { UseShellExecute = false, RedirectStandardOutput = true });
        string report = pdfsig.StandardOutput.ReadToEnd();
        pdfsig.WaitForExit();
        File.Delete(file);
        Assert.Contains("Signature is Valid", report);
        // The pdfsig report names the signer, which has to be the test certificate.
        Assert.Contains("GarbeVik Test", report);
        // Once fetched, the same guid gives "01", so a signed file is handed out only once.
        Assert.Equal("01", client.GetResultSignturePDFFile(queued.XmlContent).Code);
    }

    [Fact]
    public void J10_Call_IsLoggedOnTheUiThread()
    {
        Thread writer = null;
        // The handler is added on the UI thread and records which thread changes the log text.
        fx.OnUi(() => { Common.objText.TextChanged += (s, e) => writer = Thread.CurrentThread; return 0; });
        client.SignatureECUSV4(Text);
        Assert.EndsWith(" Xử lý dữ liệu [" + ServiceFixture.NameClient + "] ", fx.OnUi(() => Common.objText.Text));
        // The log was written on the UI thread, which shows the call went through UiThreadInvoker.
        Assert.Same(fx.UiThread, writer);
    }
}
