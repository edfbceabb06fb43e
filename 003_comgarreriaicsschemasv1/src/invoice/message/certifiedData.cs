namespace com.garreria.ics.schemas.v1.invoice.message {
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.Diagnostics;


	[GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
	[Serializable()]
	[DebuggerStepThroughAttribute()]
	[XmlTypeAttribute(Namespace="http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1")]
	[DesignerCategoryAttribute("code")]
	public class certifiedData : EntityBase<certifiedData> {
		private string _sellerTaxCode;

		private string _buyerTaxCode;

		private System.DateTime _issuedDate;

		private string _originalCertifiedId;

		private decimal _totalAmount;

		private decimal _totalVATAmount;

		private string _sellerSignatureHash;

		private string _certifiedId;

		private System.DateTime _certifiedDate;

		private string _signature;

		private string _publicKey;

		public certifiedData() {
			this._totalAmount = new decimal(0);
			this._totalVATAmount = new decimal(0);
		}

		public virtual string sellerTaxCode {
			get {
				return this._sellerTaxCode;
			}
			set {
				this._sellerTaxCode = value;
			}
		}

		public virtual string buyerTaxCode {
			get {
				return this._buyerTaxCode;
			}
			set {
				this._buyerTaxCode = value;
			}
		}

		public virtual System.DateTime issuedDate {
			get {
				return this._issuedDate;
			}
			set {
				this._issuedDate = value;
			}
		}

		public virtual string originalCertifiedId {
			get {
				return this._originalCertifiedId;
			}
			set {
				this._originalCertifiedId = value;
			}
		}

		public virtual decimal totalAmount {
			get {
				return this._totalAmount;
			}
			set {
				this._totalAmount = value;
			}
		}

		public virtual decimal totalVATAmount {
			get {
				return this._totalVATAmount;
			}
			set {
				this._totalVATAmount = value;
			}
		}

		public virtual string sellerSignatureHash {
			get {
				return this._sellerSignatureHash;
			}
			set {
				this._sellerSignatureHash = value;
			}
		}

		public virtual string certifiedId {
			get {
				return this._certifiedId;
			}
			set {
				this._certifiedId = value;
			}
		}

		public virtual System.DateTime certifiedDate {
			get {
				return this._certifiedDate;
			}
			set {
				this._certifiedDate = value;
			}
		}

		public virtual string signature {
			get {
				return this._signature;
			}
			set {
				this._signature = value;
			}
		}

		public virtual string publicKey {
			get {
				return this._publicKey;
			}
			set {
				this._publicKey = value;
			}
		}
	}
}
