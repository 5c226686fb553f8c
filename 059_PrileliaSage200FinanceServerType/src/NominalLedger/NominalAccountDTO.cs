/*
 * Supplies concrete storage for the account reference, department and cost centre that
 * FinancialNominalAccountDTO declares as overridable. Each one is tagged as a serialized data
 * member and carries a DTOField label with the SourceLookup flag.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    /// <summary>
    /// IsReference makes the serializer keep object identity, so one instance shared by several
    /// parents is written once and referenced afterwards.
    /// </summary>
    [DataContract(IsReference =true)]
    public class NominalAccountDTO : FinancialNominalAccountDTO
    {
        private string _AccountReference;
        private string _Department;
        private string _CostCentre;

        [DataMember]
        [DTOField("Nominal Account", 8, SpecialProperties.SourceLookup)]
        public override string AccountReference
        {
            get { return _AccountReference; }
            set { _AccountReference = value; }
        }

        [DataMember]
        [DTOField("Nominal Department", 3, SpecialProperties.SourceLookup)]
        public override string Department
        {
            get { return _Department; }
            set { _Department = value; }
        }

        [DataMember]
        [DTOField("Nominal Cost Centre", 3, SpecialProperties.SourceLookup)]
        public override string CostCentre
        {
            get { return _CostCentre; }
            set { _CostCentre = value; }
        }
    }
}
