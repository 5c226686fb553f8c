/*
 * A serializable browse row for a project item. It carries code, title and path strings plus a
 * nested FinancialNominalAccountDTO. The string members are plain get/set fields with DTOField
 * captions. The nominal member has no DTOField and creates an empty FinancialNominalAccountDTO on
 * first read.
 */
using Prilelia.DTO.Base.Attributes;

using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class ProjectItemForBrowse
    {
        private string _Code;
        private string _Title;
        private string _Path;
        private FinancialNominalAccountDTO _nominalSpecification;

        public ProjectItemForBrowse()
        { }

        [DataMember]
        [DTOField("Code")]
        public string Code
        {
            get { return _Code; }
            set { _Code = value; }
        }

        [DataMember]
        [DTOField("Title")]
        public string Title
        {
            get { return _Title; }
            set { _Title = value; }
        }

        [DataMember]
        [DTOField("Path")]
        public string Path
        {
            get { return _Path; }
            set { _Path = value; }
        }

        [DataMember]
        public FinancialNominalAccountDTO NominalSpecficiation
        {
            get
            {
                // Because the object is built on read, the getter never returns null, even after
                // null is assigned, since the next read creates a fresh empty object.
                if (_nominalSpecification == null)
                {
                    _nominalSpecification = new FinancialNominalAccountDTO();
                }

                return _nominalSpecification;
            }
            set { _nominalSpecification = value; }
        }
    }
}
