namespace com.garreria.ics.schemas.v1.invoice.message {
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.Diagnostics;


	[GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
	[Serializable()]
	[DesignerCategoryAttribute("code")]
	[DebuggerStepThroughAttribute()]
	[XmlTypeAttribute(Namespace="http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1")]
	public class error : EntityBase<error> {
		private string _code;

		private string _description;

		public virtual string code {
			get {
				return this._code;
			}
			set {
				this._code = value;
			}
		}

		public virtual string description {
			get {
				return this._description;
			}
			set {
				this._description = value;
			}
		}
	}
}
