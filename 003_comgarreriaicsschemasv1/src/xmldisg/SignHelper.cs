namespace com.garreria.ics.schemas.v1.xmldisg {
    using System.Security.Cryptography.X509Certificates;
    using System.Security.Cryptography.Xml;
    using System.Xml;


	public static class SignHelper {
		// Enveloped XML-DSig of the element whose id attribute is id; the Signature is appended to
		// the document element. Returns the signed document's XML.
		public static string Sign(XmlDocument document, X509Certificate2 certificate, string id) {
			SignedXml signedXml = new SignedXml(document);
			signedXml.SigningKey = certificate.PrivateKey;

			Reference reference = new Reference("#" + id);
			reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
			signedXml.AddReference(reference);

			KeyInfoX509Data x509Data = new KeyInfoX509Data();
			x509Data.AddSubjectName(certificate.SubjectName.Name);
			x509Data.AddCertificate(certificate);
			KeyInfo keyInfo = new KeyInfo();
			keyInfo.AddClause(x509Data);
			signedXml.KeyInfo = keyInfo;

			signedXml.ComputeSignature();
			document.DocumentElement.AppendChild(document.ImportNode(signedXml.GetXml(), true));
			return document.OuterXml;
		}
	}
}
