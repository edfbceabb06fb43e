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
	[XmlTypeAttribute(Namespace="http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1")]
	public class invoiceTaxBreakdownInfo : EntityBase<invoiceTaxBreakdownInfo> {
	}
}
