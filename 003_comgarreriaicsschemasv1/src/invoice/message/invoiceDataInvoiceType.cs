namespace com.garreria.ics.schemas.v1.invoice.message {
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;


	[GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
	[Serializable()]
	[XmlTypeAttribute(AnonymousType=true, Namespace="http://laphoadon.gdt.gov.vn/2014/09/invoicexml/v1")]
	public enum invoiceDataInvoiceType {

		[XmlEnumAttribute("01GTKT")]
		Item01GTKT,

		[XmlEnumAttribute("02GTTT")]
		Item02GTTT,

		[XmlEnumAttribute("03XKNB")]
		Item03XKNB,

		[XmlEnumAttribute("04HGDL")]
		Item04HGDL,

		[XmlEnumAttribute("07KPTQ")]
		Item07KPTQ,
	}
}
