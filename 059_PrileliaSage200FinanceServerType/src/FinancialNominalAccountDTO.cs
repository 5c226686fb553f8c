/*
 * Describes a nominal account for data transfer: its account, department and cost centre parts,
 * name, description and full code, each tagged with a DTOField label and most with a number.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// As a data contract, only members marked DataMember are serialized, which here is NominalCode
    /// alone; IsReference keeps a shared instance as one object.
    /// </summary>
    [DataContract(IsReference = true)]
    public class FinancialNominalAccountDTO : INominalAnalysis
    {
        String _AccountReference;
        /// <summary>
        /// This property is virtual, like Department and CostCentre, so a subclass may override it.
        /// </summary>
        [DTOField("Nominal Account", 8)]
        public virtual String AccountReference { get; set; }

        String _Department;
        [DTOField("Department", 3)]
        public virtual String Department { get; set; }

        String _CostCentre;
        [DTOField("Cost Centre", 3)]
        public virtual String CostCentre { get; set; }

        String _Description;
        [DTOField("Description")]
        public String Description { get; set; }

        String _Name;
        [DTOField("Nominal Account Name", 60)]
        public String Name { get; set; }

        String _NominalCode;
        [DataMember]
        [DTOField("Full Nominal Code",16)]
        public String NominalCode
        {
            get { return _NominalCode; }
            set { _NominalCode = value; }
        }
    }

}
