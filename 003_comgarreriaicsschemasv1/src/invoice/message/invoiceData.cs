namespace com.garreria.ics.schemas.v1.invoice.message {
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;


	[GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
	[Serializable()]
	[DebuggerStepThroughAttribute()]
	[DesignerCategoryAttribute("code")]
	[XmlTypeAttribute(Namespace="http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1")]
	public class invoiceData : EntityBase<invoiceData> {
		private string _sellerAppRecordId;
		private string _invoiceAppRecordId;
		private invoiceDataInvoiceType _invoiceType;
		private string _templateCode;
		private string _invoiceSeries;
		private string _invoiceNumber;
		private string _invoiceName;
		private System.DateTime _invoiceIssuedDate;
		private System.Nullable<System.DateTime> _signedDate;
		private System.Nullable<System.DateTime> _submittedDate;
		private string _contractNumber;
		private Nullable<DateTime> _contractDate;
		private string _currencyCode;
		private System.Nullable<decimal> _exchangeRate;
		private string _invoiceNote;
		private System.Nullable<int> _adjustmentType;
		private string _originalInvoiceId;
		private string _additionalReferenceDesc;
		private System.Nullable<System.DateTime> _additionalReferenceDate;

		private List<com.garreria.ics.schemas.v1.invoice.message.paymentInfo> _payments;

		private deliveryInfo _delivery;

		private string _sellerLegalName;

		private string _sellerTaxCode;

		private string _sellerAddressLine;

		private string _sellerPostalCode;

		private string _sellerDistrictName;

		private string _sellerCityName;

		private string _sellerCountryCode;

		private string _sellerPhoneNumber;

		private string _sellerFaxNumber;

		private string _sellerEmail;

		private string _sellerBankName;

		private string _sellerBankAccount;

		private string _sellerContactPersonName;
		
		private string _sellerSignedPersonName;
		
		private string _sellerSubmittedPersonName;
		
		private string _buyerDisplayName;

		private string _buyerLegalName;

		private string _buyerTaxCode;

		private string _buyerAddressLine;

		private string _buyerPostalCode;

		private string _buyerDistrictName;

		private string _buyerCityName;

		private string _buyerCountryCode;

		private string _buyerPhoneNumber;

		private string _buyerFaxNumber;

		private string _buyerEmail;

		private string _buyerBankName;

		private string _buyerBankAccount;

		private List<com.garreria.ics.schemas.v1.invoice.message.invoiceItem> _items;

		private List<com.garreria.ics.schemas.v1.invoice.message.invoiceTaxBreakdownInfo> _invoiceTaxBreakdowns;
		
		private System.Nullable<decimal> _sumOfTotalLineAmountWithoutVAT;

		private decimal _totalAmountWithoutVAT;

		private decimal _totalVATAmount;

		private decimal _totalAmountWithVAT;

		private System.Nullable<decimal> _totalAmountWithVATFrn;
		
		private string _totalAmountWithVATInWords;

		private System.Nullable<bool> _isTotalAmountPos;

		private System.Nullable<bool> _isTotalAmtWithoutVatPos;

		private System.Nullable<bool> _isTotalVATAmountPos;

		private System.Nullable<decimal> _discountAmount;

		private System.Nullable<bool> _isDiscountAmtPos;


		private string _userDefines;

		private string _id;

		public invoiceData() {
			this._invoiceTaxBreakdowns = new List<invoiceTaxBreakdownInfo>();
			this._items = new List<invoiceItem>();
			this._delivery = new deliveryInfo();
			this._payments = new List<paymentInfo>();
			this._currencyCode = "VND";
			this._totalAmountWithoutVAT = new decimal(0);
			this._totalVATAmount = new decimal(0);
			this._totalAmountWithVAT = new decimal(0);
		}

		public virtual string sellerAppRecordId {
			get {
				return this._sellerAppRecordId;
			}
			set {
				this._sellerAppRecordId = value;
			}
		}

		public virtual string invoiceAppRecordId {
			get {
				return this._invoiceAppRecordId;
			}
			set {
				this._invoiceAppRecordId = value;
			}
		}

		public virtual invoiceDataInvoiceType invoiceType {
			get {
				return this._invoiceType;
			}
			set {
				this._invoiceType = value;
			}
		}

		public virtual string templateCode {
			get {
				return this._templateCode;
			}
			set {
				this._templateCode = value;
			}
		}

		public virtual string invoiceSeries {
			get {
				return this._invoiceSeries;
			}
			set {
				this._invoiceSeries = value;
			}
		}

		public virtual string invoiceNumber {
			get {
				return this._invoiceNumber;
			}
			set {
				this._invoiceNumber = value;
			}
		}

		public virtual string invoiceName {
			get {
				return this._invoiceName;
			}
			set {
				this._invoiceName = value;
			}
		}

		public virtual System.DateTime invoiceIssuedDate {
			get {
				return this._invoiceIssuedDate;
			}
			set {
				this._invoiceIssuedDate = value;
			}
		}

		public virtual System.DateTime signedDate {
			get {
				if ((this._signedDate.HasValue == true)) {
					return this._signedDate.Value;
				}
				else {
					return default(System.DateTime);
				}
			}
			set {
				this._signedDate = value;
			}
		}

		[XmlIgnore()]
		public virtual bool signedDateSpecified {
			get {
				return this._signedDate.HasValue;
			}
			set {
				if ((value == false)) {
					this._signedDate = new Nullable<DateTime>();
				}
			}
		}

		public virtual System.DateTime submittedDate {
			get {
				if ((this._submittedDate.HasValue == true)) {
					return this._submittedDate.Value;
				}
				else {
					return default(System.DateTime);
				}
			}
			set {
				this._submittedDate = value;
			}
		}

		[XmlIgnore()]
		public virtual bool submittedDateSpecified {
			get {
				return this._submittedDate.HasValue;
			}
			set {
				if ((value == false)) {
					this._submittedDate = new Nullable<DateTime>();
				}
			}
		}

		public virtual string contractNumber {
			get {
				return this._contractNumber;
			}
			set {
				this._contractNumber = value;
			}
		}

		[XmlElementAttribute(DataType="date")]
		public virtual System.DateTime contractDate {
			get {
				if ((this._contractDate.HasValue == true)) {
					return this._contractDate.Value;
				}
				else {
					return default(System.DateTime);
				}
			}
			set {
				this._contractDate = value;
			}
		}

		[XmlIgnore()]
		public virtual bool contractDateSpecified {
			get {
				return this._contractDate.HasValue;
			}
			set {
				if ((value == false)) {
					this._contractDate = new Nullable<DateTime>();
				}
			}
		}

		public virtual string currencyCode {
			get {
				return this._currencyCode;
			}
			set {
				this._currencyCode = value;
			}
		}

		public virtual decimal exchangeRate {
			get {
				if ((this._exchangeRate.HasValue == true)) {
					return this._exchangeRate.Value;
				}
				else {
					return new decimal(0);
				}
			}
			set {
				this._exchangeRate = value;
			}
		}

		[XmlIgnore()]
		public virtual bool exchangeRateSpecified {
			get {
				return this._exchangeRate.HasValue;
			}
			set {
				if ((value == false)) {
					this._exchangeRate = new Nullable<decimal>();
				}
			}
		}

		public virtual string invoiceNote {
			get {
				return this._invoiceNote;
			}
			set {
				this._invoiceNote = value;
			}
		}

		public virtual int adjustmentType {
			get {
				if ((this._adjustmentType.HasValue == true)) {
					return this._adjustmentType.Value;
				}
				else {
					return 0;
				}
			}
			set {
				this._adjustmentType = value;
			}
		}

		[XmlIgnore()]
		public virtual bool adjustmentTypeSpecified {
			get {
				return this._adjustmentType.HasValue;
			}
			set {
				if ((value == false)) {
					this._adjustmentType = new Nullable<int>();
				}
			}
		}

		public virtual string originalInvoiceId {
			get {
				return this._originalInvoiceId;
			}
			set {
				this._originalInvoiceId = value;
			}
		}

		public virtual string additionalReferenceDesc {
			get {
				return this._additionalReferenceDesc;
			}
			set {
				this._additionalReferenceDesc = value;
			}
		}

		[XmlElementAttribute(DataType="date")]
		public virtual System.DateTime additionalReferenceDate {
			get {
				if ((this._additionalReferenceDate.HasValue == true)) {
					return this._additionalReferenceDate.Value;
				}
				else {
					return default(System.DateTime);
				}
			}
			set {
				this._additionalReferenceDate = value;
			}
		}

		[XmlIgnore()]
		public virtual bool additionalReferenceDateSpecified {
			get {
				return this._additionalReferenceDate.HasValue;
			}
			set {
				if ((value == false)) {
					this._additionalReferenceDate = new Nullable<DateTime>();
				}
			}
		}

		[XmlArrayItemAttribute("payment", IsNullable=false)]
		public virtual List<com.garreria.ics.schemas.v1.invoice.message.paymentInfo> payments {
			get {
				return this._payments;
			}
			set {
				this._payments = value;
			}
		}

		public virtual deliveryInfo delivery {
			get {
				return this._delivery;
			}
			set {
				this._delivery = value;
			}
		}

		public virtual string sellerLegalName {
			get {
				return this._sellerLegalName;
			}
			set {
				this._sellerLegalName = value;
			}
		}

		public virtual string sellerTaxCode {
			get {
				return this._sellerTaxCode;
			}
			set {
				this._sellerTaxCode = value;
			}
		}

		public virtual string sellerAddressLine {
			get {
				return this._sellerAddressLine;
			}
			set {
				this._sellerAddressLine = value;
			}
		}

		public virtual string sellerPostalCode {
			get {
				return this._sellerPostalCode;
			}
			set {
				this._sellerPostalCode = value;
			}
		}

		public virtual string sellerDistrictName {
			get {
				return this._sellerDistrictName;
			}
			set {
				this._sellerDistrictName = value;
			}
		}

		public virtual string sellerCityName {
			get {
				return this._sellerCityName;
			}
			set {
				this._sellerCityName = value;
			}
		}

		public virtual string sellerCountryCode {
			get {
				return this._sellerCountryCode;
			}
			set {
				this._sellerCountryCode = value;
			}
		}

		public virtual string sellerPhoneNumber {
			get {
				return this._sellerPhoneNumber;
			}
			set {
				this._sellerPhoneNumber = value;
			}
		}

		public virtual string sellerFaxNumber {
			get {
				return this._sellerFaxNumber;
			}
			set {
				this._sellerFaxNumber = value;
			}
		}

		public virtual string sellerEmail {
			get {
				return this._sellerEmail;
			}
			set {
				this._sellerEmail = value;
			}
		}

		public virtual string sellerBankName {
			get {
				return this._sellerBankName;
			}
			set {
				this._sellerBankName = value;
			}
		}

		public virtual string sellerBankAccount {
			get {
				return this._sellerBankAccount;
			}
			set {
				this._sellerBankAccount = value;
			}
		}

		public virtual string sellerContactPersonName {
			get {
				return this._sellerContactPersonName;
			}
			set {
				this._sellerContactPersonName = value;
			}
		}

		public virtual string sellerSignedPersonName {
			get {
				return this._sellerSignedPersonName;
			}
			set {
				this._sellerSignedPersonName = value;
			}
		}

		public virtual string sellerSubmittedPersonName {
			get {
				return this._sellerSubmittedPersonName;
			}
			set {
				this._sellerSubmittedPersonName = value;
			}
		}

		public virtual string buyerDisplayName {
			get {
				return this._buyerDisplayName;
			}
			set {
				this._buyerDisplayName = value;
			}
		}

		public virtual string buyerLegalName {
			get {
				return this._buyerLegalName;
			}
			set {
				this._buyerLegalName = value;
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

		public virtual string buyerAddressLine {
			get {
				return this._buyerAddressLine;
			}
			set {
				this._buyerAddressLine = value;
			}
		}

		public virtual string buyerPostalCode {
			get {
				return this._buyerPostalCode;
			}
			set {
				this._buyerPostalCode = value;
			}
		}

		public virtual string buyerDistrictName {
			get {
				return this._buyerDistrictName;
			}
			set {
				this._buyerDistrictName = value;
			}
		}

		public virtual string buyerCityName {
			get {
				return this._buyerCityName;
			}
			set {
				this._buyerCityName = value;
			}
		}

		public virtual string buyerCountryCode {
			get {
				return this._buyerCountryCode;
			}
			set {
				this._buyerCountryCode = value;
			}
		}

		public virtual string buyerPhoneNumber {
			get {
				return this._buyerPhoneNumber;
			}
			set {
				this._buyerPhoneNumber = value;
			}
		}

		public virtual string buyerFaxNumber {
			get {
				return this._buyerFaxNumber;
			}
			set {
				this._buyerFaxNumber = value;
			}
		}

		public virtual string buyerEmail {
			get {
				return this._buyerEmail;
			}
			set {
				this._buyerEmail = value;
			}
		}

		public virtual string buyerBankName {
			get {
				return this._buyerBankName;
			}
			set {
				this._buyerBankName = value;
			}
		}

		public virtual string buyerBankAccount {
			get {
				return this._buyerBankAccount;
			}
			set {
				this._buyerBankAccount = value;
			}
		}

		[XmlArrayItemAttribute("item", IsNullable=false)]
		public virtual List<com.garreria.ics.schemas.v1.invoice.message.invoiceItem> items {
			get {
				return this._items;
			}
			set {
				this._items = value;
			}
		}

		[XmlArrayItemAttribute("invoiceTaxBreakdown", IsNullable=false)]
		public virtual List<com.garreria.ics.schemas.v1.invoice.message.invoiceTaxBreakdownInfo> invoiceTaxBreakdowns {
			get {
				return this._invoiceTaxBreakdowns;
			}
			set {
				this._invoiceTaxBreakdowns = value;
			}
		}

		public virtual decimal sumOfTotalLineAmountWithoutVAT {
			get {
				if ((this._sumOfTotalLineAmountWithoutVAT.HasValue == true)) {
					return this._sumOfTotalLineAmountWithoutVAT.Value;
				}
				else {
					return new decimal(0);
				}
			}
			set {
				this._sumOfTotalLineAmountWithoutVAT = value;
			}
		}

		[XmlIgnore()]
		public virtual bool sumOfTotalLineAmountWithoutVATSpecified {
			get {
				return this._sumOfTotalLineAmountWithoutVAT.HasValue;
			}
			set {
				if ((value == false)) {
					this._sumOfTotalLineAmountWithoutVAT = new Nullable<decimal>();
				}
			}
		}

		[DefaultValueAttribute(typeof(decimal), "0")]
		public virtual decimal totalAmountWithoutVAT {
			get {
				return this._totalAmountWithoutVAT;
			}
			set {
				this._totalAmountWithoutVAT = value;
			}
		}

		[DefaultValueAttribute(typeof(decimal), "0")]
		public virtual decimal totalVATAmount {
			get {
				return this._totalVATAmount;
			}
			set {
				this._totalVATAmount = value;
			}
		}

		[DefaultValueAttribute(typeof(decimal), "0")]
		public virtual decimal totalAmountWithVAT {
			get {
				return this._totalAmountWithVAT;
			}
			set {
				this._totalAmountWithVAT = value;
			}
		}

		public virtual decimal totalAmountWithVATFrn {
			get {
				if ((this._totalAmountWithVATFrn.HasValue == true)) {
					return this._totalAmountWithVATFrn.Value;
				}
				else {
					return new decimal(0);
				}
			}
			set {
				this._totalAmountWithVATFrn = value;
			}
		}

		[XmlIgnore()]
		public virtual bool totalAmountWithVATFrnSpecified {
			get {
				return this._totalAmountWithVATFrn.HasValue;
			}
			set {
				if ((value == false)) {
					this._totalAmountWithVATFrn = new Nullable<decimal>();
				}
			}
		}

		public virtual string totalAmountWithVATInWords {
			get {
				return this._totalAmountWithVATInWords;
			}
			set {
				this._totalAmountWithVATInWords = value;
			}
		}

		public virtual bool isTotalAmountPos {
			get {
				if (((this._isTotalAmountPos.HasValue == true) 
							&& (this._isTotalAmountPos.Value == true))) {
					return true;
				}
				else {
					return false;
				}
			}
			set {
				this._isTotalAmountPos = value;
			}
		}

		[XmlIgnore()]
		public virtual bool isTotalAmountPosSpecified {
			get {
				return this._isTotalAmountPos.HasValue;
			}
			set {
				if ((value == false)) {
					this._isTotalAmountPos = new Nullable<bool>();
				}
			}
		}

		public virtual bool isTotalAmtWithoutVatPos {
			get {
				if (((this._isTotalAmtWithoutVatPos.HasValue == true) 
							&& (this._isTotalAmtWithoutVatPos.Value == true))) {
					return true;
				}
				else {
					return false;
				}
			}
			set {
				this._isTotalAmtWithoutVatPos = value;
			}
		}

		[XmlIgnore()]
		public virtual bool isTotalAmtWithoutVatPosSpecified {
			get {
				return this._isTotalAmtWithoutVatPos.HasValue;
			}
			set {
				if ((value == false)) {
					this._isTotalAmtWithoutVatPos = new Nullable<bool>();
				}
			}
		}

		public virtual bool isTotalVATAmountPos {
			get {
				if (((this._isTotalVATAmountPos.HasValue == true) 
							&& (this._isTotalVATAmountPos.Value == true))) {
					return true;
				}
				else {
					return false;
				}
			}
			set {
				this._isTotalVATAmountPos = value;
			}
		}

		[XmlIgnore()]
		public virtual bool isTotalVATAmountPosSpecified {
			get {
				return this._isTotalVATAmountPos.HasValue;
			}
			set {
				if ((value == false)) {
					this._isTotalVATAmountPos = new Nullable<bool>();
				}
			}
		}

		public virtual decimal discountAmount {
			get {
				if ((this._discountAmount.HasValue == true)) {
					return this._discountAmount.Value;
				}
				else {
					return new decimal(0);
				}
			}
			set {
				this._discountAmount = value;
			}
		}

		[XmlIgnore()]
		public virtual bool discountAmountSpecified {
			get {
				return this._discountAmount.HasValue;
			}
			set {
				if ((value == false)) {
					this._discountAmount = new Nullable<decimal>();
				}
			}
		}

		public virtual bool isDiscountAmtPos {
			get {
				if (((this._isDiscountAmtPos.HasValue == true) 
							&& (this._isDiscountAmtPos.Value == true))) {
					return true;
				}
				else {
					return false;
				}
			}
			set {
				this._isDiscountAmtPos = value;
			}
		}

		[XmlIgnore()]
		public virtual bool isDiscountAmtPosSpecified {
			get {
				return this._isDiscountAmtPos.HasValue;
			}
			set {
				if ((value == false)) {
					this._isDiscountAmtPos = new Nullable<bool>();
				}
			}
		}

		public virtual string userDefines {
			get {
				return this._userDefines;
			}
			set {
				this._userDefines = value;
			}
		}

		[XmlAttributeAttribute()]
		public virtual string id {
			get {
				return this._id;
			}
			set {
				this._id = value;
			}
		}

		public virtual bool ShouldSerializepayments() {
			return (payments != null) && (payments.Count > 0);
		}

		public virtual bool ShouldSerializeitems() {
			return (items != null) && (items.Count > 0);
		}

		public virtual bool ShouldSerializeinvoiceTaxBreakdowns() {
			return (invoiceTaxBreakdowns != null) && (invoiceTaxBreakdowns.Count > 0);
		}

	}

}
