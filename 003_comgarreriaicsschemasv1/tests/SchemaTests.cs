/*
 * Checks that the schema classes turn into XML in the invoice namespace and back, and that an
 * invoice signed by SignHelper verifies with its certificate. The helpers build an invoiceData
 * with one payment, serialize it with the inv prefix, put it under an inv:invoice root and take a
 * certificate from the current user's personal store. The signing test needs a certificate whose
 * subject name contains "GarbeVik Test", with its private key, in that store. Test parallelization
 * is turned off for the whole assembly.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using System.Xml.Serialization;
using com.garreria.ics.schemas.v1.invoice.message;
using com.garreria.ics.schemas.v1.xmldisg;
using KeyInfo = com.garreria.ics.schemas.v1.invoice.message.KeyInfo;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class SchemaTests
{
    const string Inv = "http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1";

    /// <summary>
    /// The id "data" is the element ID that the signing test refers to as "#data".
    /// </summary>
    static invoiceData NewInvoiceData()
    {
        var data = new invoiceData { id = "data", invoiceType = invoiceDataInvoiceType.Item01GTKT, invoiceSeries = "AA/17E",
            sellerTaxCode = "0101234567", buyerLegalName = "Công ty Cổ phần Thương mại", totalAmountWithVAT = 110000m };
        data.payments.Add(new paymentInfo { paymentMethodName = "TM/CK", paymentAmount = 110000m });
        return data;
    }

    /// <summary>
    /// Registering the inv prefix makes every element come out as inv:name, so the XPath queries
    /// and the signing test can match on that prefix.
    /// </summary>
    static string Write(object value)
    {
        var ns = new XmlSerializerNamespaces();
        ns.Add("inv", Inv);
        var sw = new StringWriter();
        new XmlSerializer(value.GetType(), Inv).Serialize(sw, value, ns);
        return sw.ToString();
    }

    /// <summary>
    /// Callers pass another namespace when the XML is not in the invoice namespace: the DSig
    /// namespace for KeyInfo, or null for the icc response.
    /// </summary>
    static T Read<T>(string xml, string ns = Inv)
    {
        return (T)new XmlSerializer(typeof(T), ns).Deserialize(new StringReader(xml));
    }

    // The invoice as a client sends it to CKSService: invoiceData under an inv:invoice root.
    static XmlDocument InvoiceDocument()
    {
        var doc = new XmlDocument();
        doc.LoadXml("<inv:invoice xmlns:inv=\"" + Inv + "\"/>");
        var data = new XmlDocument();
        data.LoadXml(Write(NewInvoiceData()));
        // ImportNode copies the serialized element into doc, because a node that belongs to
        // another XmlDocument cannot be appended directly.
        doc.DocumentElement.AppendChild(doc.ImportNode(data.DocumentElement, true));
        return doc;
    }

    static X509Certificate2 TestCert()
    {
        var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
        store.Open(OpenFlags.ReadOnly);
        var found = store.Certificates.Find(X509FindType.FindBySubjectName, "GarbeVik Test", false);
        store.Close();
        // If no certificate matches the name, indexing the empty collection throws, and the
        // signing test fails before it signs anything.
        return found[0];
    }

    [Fact]
    public void SchemaClasses_ToAndFromXml()
    {
        string xml = Write(NewInvoiceData());
        var el = new XmlDocument();
        el.LoadXml(xml);
        var ns = new XmlNamespaceManager(el.NameTable);
        ns.AddNamespace("inv", Inv);
        Assert.Equal("data", el.DocumentElement.GetAttribute("id"));
        Assert.Equal("01GTKT", el.SelectSingleNode("/inv:invoiceData/inv:invoiceType", ns).InnerText);
        Assert.Equal("TM/CK", el.SelectSingleNode("/inv:invoiceData/inv:payments/inv:payment/inv:paymentMethodName", ns).InnerText);
        // Members that were never set must not be written. Because id is serialized as an
        // attribute (checked above), no inv:id element may appear either.
        Assert.Null(el.SelectSingleNode("//inv:signedDate | //inv:exchangeRate | //inv:items | //inv:id", ns));

        var back = Read<invoiceData>(xml);
        Assert.Equal(invoiceDataInvoiceType.Item01GTKT, back.invoiceType);
        Assert.Equal("data", back.id);
        Assert.Equal("Công ty Cổ phần Thương mại", back.buyerLegalName);
        Assert.Equal(110000m, back.payments[0].paymentAmount);
        // The serializer sets exchangeRateSpecified only when an exchangeRate element is present,
        // so it stays false here.
        Assert.False(back.exchangeRateSpecified);
        // The XmlEnum text "02GTTT" must map to Item02GTTT, not to the member name.
        Assert.Equal(invoiceDataInvoiceType.Item02GTTT,
            Read<invoiceData>("<invoiceData xmlns='" + Inv + "'><invoiceType>02GTTT</invoiceType></invoiceData>").invoiceType);

        var cd = Read<certifiedData>("<certifiedData xmlns='" + Inv + "'><sellerTaxCode>0101234567</sellerTaxCode>"
            + "<issuedDate>2017-03-01T00:00:00</issuedDate><totalAmount>110000</totalAmount><certifiedId>C1</certifiedId></certifiedData>");
        Assert.Equal("0101234567", cd.sellerTaxCode);
        Assert.Equal(new DateTime(2017, 3, 1), cd.issuedDate);
        Assert.Equal(110000m, cd.totalAmount);
        Assert.Equal("C1", cd.certifiedId);

        var err = Read<error>("<error xmlns='" + Inv + "'><code>E01</code><description>Sai mã số thuế</description></error>");
        Assert.Equal("E01", err.code);
        Assert.Equal("Sai mã số thuế", err.description);

        // This XML is in the icc.selveto.com namespace, so no invoice default namespace is passed.
        var icc = Read<com.garreria.ics.schemas.v1.icc.response.invoice>("<invoice xmlns='http://icc.selveto.com'>"
            + "<number>0000123</number><sellerTaxCode>0101234567</sellerTaxCode><totalAmount>110000</totalAmount>"
            + "<isTotalAmountPositive>true</isTotalAmountPositive><certifiedId>C1</certifiedId></invoice>", null);
        Assert.Equal("0000123", icc.number);
        Assert.Equal(110000m, icc.totalAmount);
        // Reading isTotalAmountPositive must also set its Specified flag.
        Assert.True(icc.isTotalAmountPositive && icc.isTotalAmountPositiveSpecified);
        Assert.False(icc.exchangeRateSpecified);
        Assert.Equal("C1", icc.certifiedId);
    }

    [Fact]
    public void Sign_VerifiesWithCertificate_AlteredValueFails_UnknownIdThrows()
    {
        var cert = TestCert();
        var signed = new XmlDocument();
        signed.LoadXml(SignHelper.Sign(InvoiceDocument(), cert, "data"));
        // Sign appends the Signature as the last child of the document element, so it is found
        // there.
        var sig = (XmlElement)signed.DocumentElement.LastChild;
        Assert.Equal("Signature", sig.LocalName);
        var sx = new SignedXml(signed);
        sx.LoadXml(sig);
        Assert.Equal("#data", ((Reference)sx.SignedInfo.References[0]).Uri);
        // true verifies the signature value only and skips validating the certificate chain.
        Assert.True(sx.CheckSignature(cert, true));

        // The KeyInfo in the shape of the schema classes: subject name and the certificate.
        var keyInfo = Read<KeyInfo>(sig["KeyInfo"].OuterXml, SignedXml.XmlDsigNamespaceUrl);
        // SignHelper writes certificate.SubjectName.Name, which holds the CN part, and the
        // certificate as base64.
        Assert.Contains("CN=GarbeVik Test", keyInfo.X509Data.X509SubjectName);
        Assert.Equal(cert.RawData, Convert.FromBase64String(keyInfo.X509Data.X509Certificate));

        // The element changed here lies inside the referenced invoiceData, so its digest no longer
        // matches. A new SignedXml is loaded to check the altered document again.
        signed["inv:invoice"]["inv:invoiceData"]["inv:sellerTaxCode"].InnerText = "0109999999";
        sx = new SignedXml(signed);
        sx.LoadXml(sig);
        Assert.False(sx.CheckSignature(cert, true));

        // No element has the id "nodata", so the reference cannot be resolved when the signature
        // is computed.
        Assert.Throws<CryptographicException>(() => SignHelper.Sign(InvoiceDocument(), cert, "nodata"));
    }
}
