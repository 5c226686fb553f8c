/*
 * Holds a document's number and type as two plain strings, with no validation, so callers decide
 * their format and whether null or empty values are allowed.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.Invoicing
{
    public class DocumentDTO
    {
        private string _DocumentNo;
        private string _DocumentType;

        public string DocumentNo
        {
            get { return _DocumentNo; }
            set { _DocumentNo = value; }
        }

        public string DocumentType
        {
            get { return _DocumentType; }
            set { _DocumentType = value; }
        }
    }
}
