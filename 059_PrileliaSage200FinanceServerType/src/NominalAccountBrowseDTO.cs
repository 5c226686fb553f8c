using System.Runtime.Serialization;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Browse row of a nominal account: reference, cost centre and department make its key.
    /// </summary>
    [DataContract]
    public class NominalAccountBrowseDTO
    {
        public NominalAccountBrowseDTO()
        {
            CostCentre = new CodeAndNameDTO();
            Department = new CodeAndNameDTO();
        }

        [DataMember]
        public string Reference { get; set; }

        [DataMember]
        public CodeAndNameDTO CostCentre { get; set; }

        [DataMember]
        public CodeAndNameDTO Department { get; set; }

        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// The account's description is its name.
        /// </summary>
        public string Description
        {
            get { return Name; }
        }

        [DataMember]
        public string Type { get; set; }

        [DataMember]
        public string ReportingCategoryDescription { get; set; }
    }
}
