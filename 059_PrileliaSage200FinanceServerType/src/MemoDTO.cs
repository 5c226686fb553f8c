/*
 * Holds a memo's text, declared with a 1000-character DTOField length, and an active flag kept as
 * a one-character string labelled Y/N.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class MemoDTO
    {

        private string _MemoText;
        [DataMember, DTOField("Memo text", Length = 1000)]
        public string MemoText
        {
            get
            {
                return _MemoText;
            }
            set
            {
                _MemoText = value;
            }
        }

        private string _IsActive;
        /// <summary>
        /// Neither setter checks the length or the Y/N values; those limits are only declared in
        /// DTOField.
        /// </summary>
        [DataMember, DTOField("Is active(Y/N)?", Length = 1)]
        public string IsActive
        {
            get
            {
                return _IsActive;
            }
            set
            {
                _IsActive = value;
            }
        }
    }
}
