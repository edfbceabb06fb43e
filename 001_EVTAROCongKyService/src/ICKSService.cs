/*
 * Defines the WCF contract of the signing service and the data contracts it exchanges over SOAP.
 * Invoices travel as DataInvoice with a Status, while the VELNONEX, ECUSV4 and file operations
 * answer with KetQuaVelnonex, whose Code the tests read as "00" for done, "01" for refused or
 * unknown and "02" for pending.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace EVTARO.CKSServiceInterface
{
    [ServiceContract]
    public interface ICKSService
    {
        [OperationContract]
        Patient GetPatient(int index);

        [OperationContract]
        void SetPatient(int index, Patient patient);

        [OperationContract]
        DataInvoice[] SignatureInvoices_old(DataInvoice[] datas);

        [OperationContract]
        DataInvoice SignatureInvoice(DataInvoice data);

        [OperationContract]
        DataInvoice[] SignatureInvoices(DataInvoice[] datas);

        /// <summary>
        /// With onlySign false the reply is a MIME-style envelope built around boundary instead of
        /// the bare signature.
        /// </summary>
        [OperationContract]
        KetQuaVelnonex SignatureVELNONEX(string data, bool onlySign = true, string boundary = "");

        [OperationContract]
        KetQuaVelnonex SignatureECUSV4(string data);

        [OperationContract]
        byte[] GetSubjectCommonCert();

        /// <summary>
        /// Takes the guid that SignatureVELNONEXFile returns for a queued PDF; the tests see the
        /// signed file handed out once.
        /// </summary>
        [OperationContract]
        KetQuaVelnonex GetResultSignturePDFFile(string guid);

        /// <summary>
        /// The tests sign "docx", "xlsx" and "pdf" and expect "01" for any other typeFile.
        /// </summary>
        [OperationContract]
        KetQuaVelnonex SignatureVELNONEXFile(byte[] data, string typeFile);
    }

    [DataContract]
    public class ClientConnect
    {
        [DataMember]
        public string NameClient { get; set; }
    }

    [DataContract]
    public class Patient
    {
        [DataMember]
        public string FirstName { get; set; }

        [DataMember]
        public string LastName { get; set; }
    }

    [DataContract]
    public class DataInvoice
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string XmlContent { get; set; }

        [DataMember]
        public int Status { get; set; }
    }

    [DataContract]
    public class KetQuaVelnonex
    {
        [DataMember]
        public string Code { get; set; }

        [DataMember]
        public string XmlContent { get; set; }

        [DataMember]
        public string StrCert { get; set; }
    }
}
