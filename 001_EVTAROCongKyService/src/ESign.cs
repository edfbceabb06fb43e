/*
 * Signs an Office Open XML package in place by building one XML-DSig signature whose Object holds
 * a Manifest of per-part SHA-1 digests and a signing-time property, then storing it as a new part
 * under /_xmlsignatures reached from the origin part. SignOfficeDocument walks the parts and hands
 * each relationship part to RelationshipDigest, which returns both the digest and the Transforms
 * element that Reference must carry. The signature covers the Object and so covers the parts only
 * through their digests. Any exception along the way makes the result false.
 */
using System;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Xml;

namespace ESignLibrary
{
    /// <summary>
    /// OPC package signature (ECMA-376 Part 2) of Office Open XML files, written with Package and
    /// SignedXml because PackageDigitalSignatureManager is not implemented under Mono.
    /// </summary>
    public static class ESign
    {
        /// <summary>
        /// Relationship types and namespaces of the package signature format: the origin part hangs
        /// off the package by RtOrigin, and each signature part hangs off the origin by
        /// RtSignature.
        /// </summary>
        const string RtOrigin = "http://schemas.openxmlformats.org/package/2006/relationships/digital-signature/origin";
        const string RtSignature = "http://schemas.openxmlformats.org/package/2006/relationships/digital-signature/signature";
        const string RelsNs = "http://schemas.openxmlformats.org/package/2006/relationships";
        const string SigNs = "http://schemas.openxmlformats.org/package/2006/digital-signature";

        /// <summary>
        /// Signs every part of the package at path in place: a Manifest of the parts' SHA-1 digests
        /// (relationship parts through the RelationshipTransform) and the signing time, in a
        /// signature part reached from the signature origin part.
        /// </summary>
        public static bool SignOfficeDocument(string path, X509Certificate2 certificate)
        {
            try
            {
                // The package is written back to the file when it is disposed at the end of this
                // block, so the new parts and relationships exist only once the block has
                // completed.
                using (Package package = Package.Open(path, FileMode.Open, FileAccess.ReadWrite))
                {
                    StringBuilder manifest = new StringBuilder("<Manifest xmlns=\"" + SignedXml.XmlDsigNamespaceUrl + "\">");
                    foreach (PackagePart part in package.GetParts().ToList())
                    {
                        // Parts under /_xmlsignatures are skipped, including the origin part's own
                        // relationship part, so earlier signatures and their links are never
                        // digested into a new Manifest.
                        if (part.Uri.OriginalString.StartsWith("/_xmlsignatures")) continue;
                        // Ordinary parts get no Transforms element and are digested over their raw
                        // bytes.
                        string transforms = "";
                        byte[] digest;
                        using (Stream stream = part.GetStream(FileMode.Open, FileAccess.Read))
                        {
                            if (PackUriHelper.IsRelationshipPartUri(part.Uri))
                                digest = RelationshipDigest(stream, out transforms);
                            else
                                digest = new SHA1Managed().ComputeHash(stream);
                        }
                        // The Reference URI is the part name with a ContentType query, escaped for
                        // an attribute, for example
                        // "/word/document.xml?ContentType=application/vnd...main+xml", so a change
                        // of content type also breaks the digest match.
                        manifest.Append("<Reference URI=\"" + SecurityElement.Escape(part.Uri.OriginalString + "?ContentType=" + part.ContentType) + "\">" + transforms +
                            "<DigestMethod Algorithm=\"" + SignedXml.XmlDsigSHA1Url + "\"/><DigestValue>" + Convert.ToBase64String(digest) + "</DigestValue></Reference>");
                    }
                    manifest.Append("</Manifest>");
                    // The SignatureTime property targets "#idPackageSignature", which only
                    // resolves because the Signature Id is set to that value further down; the
                    // time is UTC with a literal Z.
                    string time = "<SignatureProperties xmlns=\"" + SignedXml.XmlDsigNamespaceUrl + "\"><SignatureProperty Id=\"idSignatureTime\" Target=\"#idPackageSignature\">" +
                        "<mdssi:SignatureTime xmlns:mdssi=\"" + SigNs + "\"><mdssi:Format>YYYY-MM-DDThh:mm:ssTZD</mdssi:Format><mdssi:Value>" +
                        DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ") + "</mdssi:Value></mdssi:SignatureTime></SignatureProperty></SignatureProperties>";

                    XmlDocument doc = new XmlDocument();
                    // Manifest and SignatureProperties are parsed together under a temporary
                    // Object element so that its child nodes can become the content of the signed
                    // DataObject.
                    doc.LoadXml("<Object xmlns=\"" + SignedXml.XmlDsigNamespaceUrl + "\">" + manifest + time + "</Object>");
                    SignedXml signedXml = new SignedXml(doc);
                    signedXml.SigningKey = certificate.PrivateKey;
                    // RSA-SHA1 is fixed here, so the certificate's private key has to be an RSA
                    // key.
                    signedXml.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url;
                    signedXml.Signature.Id = "idPackageSignature";
                    DataObject packageObject = new DataObject();
                    packageObject.Id = "idPackageObject";
                    packageObject.Data = doc.DocumentElement.ChildNodes;
                    signedXml.AddObject(packageObject);
                    // The single Reference points at the DataObject by its Id, and the C14N
                    // transform canonicalizes it before digesting.
                    Reference reference = new Reference("#idPackageObject");
                    reference.Type = "http://www.w3.org/2000/09/xmldsig#Object";
                    reference.DigestMethod = SignedXml.XmlDsigSHA1Url;
                    reference.AddTransform(new XmlDsigC14NTransform());
                    signedXml.AddReference(reference);
                    // The certificate travels in KeyInfo, so a verifier can check the signature
                    // without knowing the signer in advance.
                    signedXml.KeyInfo.AddClause(new KeyInfoX509Data(certificate));
                    signedXml.ComputeSignature();

                    // All signatures share one origin part; it and its package relationship are
                    // created only on the first signing, and later signings add another signature
                    // relationship to it.
                    Uri originUri = new Uri("/_xmlsignatures/origin.sigs", UriKind.Relative);
                    PackagePart origin;
                    if (package.PartExists(originUri))
                        origin = package.GetPart(originUri);
                    else
                    {
                        origin = package.CreatePart(originUri, "application/vnd.openxmlformats-package.digital-signature-origin");
                        package.CreateRelationship(originUri, TargetMode.Internal, RtOrigin);
                    }
                    // The "N" format gives 32 hex digits, so each call creates a fresh signature
                    // part instead of overwriting an earlier one.
                    Uri sigUri = new Uri("/_xmlsignatures/sig" + Guid.NewGuid().ToString("N") + ".xml", UriKind.Relative);
                    PackagePart sigPart = package.CreatePart(sigUri, "application/vnd.openxmlformats-package.digital-signature-xmlsignature+xml");
                    XmlDocument sigDoc = new XmlDocument();
                    // With PreserveWhitespace set, Save writes no indentation, so the signed
                    // content keeps the exact text it had when the signature was computed.
                    sigDoc.PreserveWhitespace = true;
                    sigDoc.AppendChild(sigDoc.ImportNode(signedXml.GetXml(), true));
                    using (Stream stream = sigPart.GetStream(FileMode.Create, FileAccess.Write))
                        sigDoc.Save(stream);
                    // Verifiers find the signature by following this relationship from the origin
                    // part.
                    origin.CreateRelationship(sigUri, TargetMode.Internal, RtSignature);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// The digest of a relationship part through the RelationshipTransform (every relationship
        /// by its Id, sorted, with TargetMode made explicit) and C14N; transforms gets the
        /// Reference's Transforms element.
        /// </summary>
        static byte[] RelationshipDigest(Stream stream, out string transforms)
        {
            // The rebuilt document holds only Relationship elements in the relationships
            // namespace, with their Id, Target, TargetMode and Type attributes copied.
            XmlDocument rels = new XmlDocument();
            rels.Load(stream);
            XmlDocument output = new XmlDocument();
            output.AppendChild(output.CreateElement("Relationships", RelsNs));
            StringBuilder selection = new StringBuilder();
            // Ordinal sorting by Id orders "rId1", "rId10", "rId2" in that sequence, which is the
            // order the transform expects, not numeric order.
            foreach (XmlElement rel in rels.DocumentElement.GetElementsByTagName("Relationship", RelsNs).Cast<XmlElement>()
                .OrderBy(r => r.GetAttribute("Id"), StringComparer.Ordinal))
            {
                // Every relationship is listed by its Id as a RelationshipReference, so the
                // transform selects the whole part.
                selection.Append("<mdssi:RelationshipReference xmlns:mdssi=\"" + SigNs + "\" SourceId=\"" + SecurityElement.Escape(rel.GetAttribute("Id")) + "\"/>");
                XmlElement copy = output.CreateElement("Relationship", RelsNs);
                copy.SetAttribute("Id", rel.GetAttribute("Id"));
                copy.SetAttribute("Target", rel.GetAttribute("Target"));
                // A missing TargetMode is written explicitly as Internal, its default, so both
                // spellings yield the same digest.
                copy.SetAttribute("TargetMode", rel.HasAttribute("TargetMode") ? rel.GetAttribute("TargetMode") : "Internal");
                copy.SetAttribute("Type", rel.GetAttribute("Type"));
                output.DocumentElement.AppendChild(copy);
            }
            // The RelationshipTransform is followed by C14N, the same two steps used for the
            // digest below, so a verifier repeating them gets the same bytes.
            transforms = "<Transforms><Transform Algorithm=\"http://schemas.openxmlformats.org/package/2006/RelationshipTransform\">" + selection +
                "</Transform><Transform Algorithm=\"" + SignedXml.XmlDsigC14NTransformUrl + "\"/></Transforms>";
            XmlDsigC14NTransform c14n = new XmlDsigC14NTransform();
            c14n.LoadInput(output);
            return new SHA1Managed().ComputeHash((Stream)c14n.GetOutput(typeof(Stream)));
        }
    }
}
