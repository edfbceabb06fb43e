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
	public class paymentInfo : EntityBase<paymentInfo> {
		private System.Nullable<System.DateTime> _paymentDueDate;

		private string _paymentTerm;

		private string _paymentMethodName;

		private string _paymentNote;

		private System.Nullable<decimal> _paymentAmount;

		private string _bankName;

		private string _bankAccountNumber;

		[XmlElementAttribute(DataType="date")]
		public virtual System.DateTime paymentDueDate {
			get {
				if ((this._paymentDueDate.HasValue == true)) {
					return this._paymentDueDate.Value;
				}
				else {
					return default(System.DateTime);
				}
			}
			set {
				this._paymentDueDate = value;
			}
		}

		[XmlIgnore()]
		public virtual bool paymentDueDateSpecified {
			get {
				return this._paymentDueDate.HasValue;
			}
			set {
				if ((value == false)) {
					this._paymentDueDate = new Nullable<DateTime>();
				}
			}
		}

		public virtual string paymentTerm {
			get {
				return this._paymentTerm;
			}
			set {
				this._paymentTerm = value;
			}
		}

		public virtual string paymentMethodName {
			get {
				return this._paymentMethodName;
			}
			set {
				this._paymentMethodName = value;
			}
		}

		public virtual string paymentNote {
			get {
				return this._paymentNote;
			}
			set {
				this._paymentNote = value;
			}
		}

		public virtual decimal paymentAmount {
			get {
				if ((this._paymentAmount.HasValue == true)) {
					return this._paymentAmount.Value;
				}
				else {
					return new decimal(0);
				}
			}
			set {
				this._paymentAmount = value;
			}
		}

		[XmlIgnore()]
		public virtual bool paymentAmountSpecified {
			get {
				return this._paymentAmount.HasValue;
			}
			set {
				if ((value == false)) {
					this._paymentAmount = new Nullable<decimal>();
				}
			}
		}

		public virtual string bankName {
			get {
				return this._bankName;
			}
			set {
				this._bankName = value;
			}
		}

		public virtual string bankAccountNumber {
			get {
				return this._bankAccountNumber;
			}
			set {
				this._bankAccountNumber = value;
			}
		}
	}
}
