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
	public class KeyInfo : EntityBase<KeyInfo> {
		private X509Data _x509Data;

		public KeyInfo() {
			this._x509Data = new X509Data();
		}

		public virtual X509Data X509Data {
			get {
				return this._x509Data;
			}
			set {
				this._x509Data = value;
			}
		}
	}
}
