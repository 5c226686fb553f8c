/*
 * Carries a document number and a document type as two string properties, filled either one at a
 * time after the empty constructor or together by the two-argument one.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public class InvoiceFetchDTO
    {
        private string _DocumentNo;

        public string DocumentNo
        {
            get { return _DocumentNo; }
            set { _DocumentNo = value; }
        }

        private string _DocumentType;

        public string DocumentType
        {
            get { return _DocumentType; }
            set { _DocumentType = value; }
        }

        public InvoiceFetchDTO()
        {
        }

        public InvoiceFetchDTO(string docNo, string docType)
        {
            DocumentNo = docNo;
            DocumentType = docType;
        }
    }
}
