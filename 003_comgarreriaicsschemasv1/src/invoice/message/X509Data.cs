namespace com.garreria.ics.schemas.v1.invoice.message {
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.Diagnostics;


	[GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
	[Serializable()]
	[DebuggerStepThroughAttribute()]
	[DesignerCategoryAttribute("code")]
	[XmlTypeAttribute(Namespace="http://www.w3.org/2000/09/xmldsig#")]
	public class X509Data : EntityBase<X509Data> {
		private string _x509SubjectName;

		private string _x509Certificate;

		public virtual string X509SubjectName {
			get {
				return this._x509SubjectName;
			}
			set {
				this._x509SubjectName = value;
			}
		}

		public virtual string X509Certificate {
			get {
				return this._x509Certificate;
			}
			set {
				this._x509Certificate = value;
			}
		}
	}
}
