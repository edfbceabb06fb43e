namespace com.garreria.ics.schemas.v1.icc.response {
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://icc.selveto.com")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://icc.selveto.com", IsNullable=false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.SerializableAttribute()]
    public class invoice : EntityBase<invoice>
    {
        private string _number;

        private string _type;

        private string _series;

        private string _templateCode;

        private string _sellerTaxCode;

        private string _buyerTaxCode;

        private System.DateTime _issueDate;

        private string _currencyCode;

        private System.Nullable<decimal> _exchangeRate;

        private string _originalCertifiedId;

        private decimal _totalAmount;

        private decimal _totalVATAmount;

        private System.Nullable<bool> _isTotalAmountPositive;

        private bool _isTotalVATAmountPositive;

        private string _sellerSignatureHash;

        private int _adjustmentType;

        private string _certifiedId;

        private System.DateTime _certificationDate;

        private string _signature;

        private string _publicKey;

        private string _systemCode;

        private string _taxOfficeCode;

        private string _sellerCertificateSerialNumber;

        private decimal _totalAmountFrn;

        public invoice()
        {
            this._totalAmount = new decimal(0);
            this._totalVATAmount = new decimal(0);
            this._isTotalVATAmountPositive = false;
            this._adjustmentType = 1;
            this._totalAmountFrn = new decimal(0);
        }

        public virtual string number
        {
            get
            {
                return this._number;
            }
            set
            {
                this._number = value;
            }
        }

        public virtual string type
        {
            get
            {
                return this._type;
            }
            set
            {
                this._type = value;
            }
        }

        public virtual string series
        {
            get
            {
                return this._series;
            }
            set
            {
                this._series = value;
            }
        }

        public virtual string templateCode
        {
            get
            {
                return this._templateCode;
            }
            set
            {
                this._templateCode = value;
            }
        }

        public virtual string sellerTaxCode
        {
            get
            {
                return this._sellerTaxCode;
            }
            set
            {
                this._sellerTaxCode = value;
            }
        }

        public virtual string buyerTaxCode
        {
            get
            {
                return this._buyerTaxCode;
            }
            set
            {
                this._buyerTaxCode = value;
            }
        }

        public virtual System.DateTime issueDate
        {
            get
            {
                return this._issueDate;
            }
            set
            {
                this._issueDate = value;
            }
        }

        public virtual string currencyCode
        {
            get
            {
                return this._currencyCode;
            }
            set
            {
                this._currencyCode = value;
            }
        }

        public virtual decimal exchangeRate
        {
            get
            {
                if ((this._exchangeRate.HasValue == true))
                {
                    return this._exchangeRate.Value;
                }
                else
                {
                    return new decimal(0);
                }
            }
            set
            {
                this._exchangeRate = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public virtual bool exchangeRateSpecified
        {
            get
            {
                return this._exchangeRate.HasValue;
            }
            set
            {
                if ((value == false))
                {
                    this._exchangeRate = new System.Nullable<decimal>();
                }
            }
        }

        public virtual string originalCertifiedId
        {
            get
            {
                return this._originalCertifiedId;
            }
            set
            {
                this._originalCertifiedId = value;
            }
        }

        public virtual decimal totalAmount
        {
            get
            {
                return this._totalAmount;
            }
            set
            {
                this._totalAmount = value;
            }
        }

        public virtual decimal totalVATAmount
        {
            get
            {
                return this._totalVATAmount;
            }
            set
            {
                this._totalVATAmount = value;
            }
        }

        public virtual bool isTotalAmountPositive
        {
            get
            {
                if (((this._isTotalAmountPositive.HasValue == true) 
                            && (this._isTotalAmountPositive.Value == true)))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            set
            {
                this._isTotalAmountPositive = value;
            }
        }

        [System.Xml.Serialization.XmlIgnore()]
        public virtual bool isTotalAmountPositiveSpecified
        {
            get
            {
                return this._isTotalAmountPositive.HasValue;
            }
            set
            {
                if ((value == false))
                {
                    this._isTotalAmountPositive = new System.Nullable<bool>();
                }
            }
        }

        [System.ComponentModel.DefaultValueAttribute(false)]
        public virtual bool isTotalVATAmountPositive
        {
            get
            {
                return this._isTotalVATAmountPositive;
            }
            set
            {
                this._isTotalVATAmountPositive = value;
            }
        }

        public virtual string sellerSignatureHash
        {
            get
            {
                return this._sellerSignatureHash;
            }
            set
            {
                this._sellerSignatureHash = value;
            }
        }

        public virtual int adjustmentType
        {
            get
            {
                return this._adjustmentType;
            }
            set
            {
                this._adjustmentType = value;
            }
        }

        public virtual string certifiedId
        {
            get
            {
                return this._certifiedId;
            }
            set
            {
                this._certifiedId = value;
            }
        }

        public virtual System.DateTime certificationDate
        {
            get
            {
                return this._certificationDate;
            }
            set
            {
                this._certificationDate = value;
            }
        }

        public virtual string signature
        {
            get
            {
                return this._signature;
            }
            set
            {
                this._signature = value;
            }
        }

        public virtual string publicKey
        {
            get
            {
                return this._publicKey;
            }
            set
            {
                this._publicKey = value;
            }
        }

        public virtual string systemCode
        {
            get
            {
                return this._systemCode;
            }
            set
            {
                this._systemCode = value;
            }
        }

        public virtual string taxOfficeCode
        {
            get
            {
                return this._taxOfficeCode;
            }
            set
            {
                this._taxOfficeCode = value;
            }
        }

        public virtual string sellerCertificateSerialNumber
        {
            get
            {
                return this._sellerCertificateSerialNumber;
            }
            set
            {
                this._sellerCertificateSerialNumber = value;
            }
        }

        public virtual decimal totalAmountFrn
        {
            get
            {
                return this._totalAmountFrn;
            }
            set
            {
                this._totalAmountFrn = value;
            }
        }
    }
}
