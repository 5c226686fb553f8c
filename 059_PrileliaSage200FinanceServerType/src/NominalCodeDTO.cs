/*
 * Represents a nominal code as three strings: account reference, department and cost centre. They
 * are exposed through virtual properties. The three-argument constructor assigns through those
 * properties rather than the fields, so a subclass that overrides a setter still sees the values.
 * The parameterless constructor leaves all three null.
 */
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// With IsReference = true, the serializer writes an instance shared by several objects once
    /// and refers back to it elsewhere in the graph.
    /// </summary>
    [DataContract(IsReference = true)]
    public class NominalCodeDTO
    {
        #region Fields

        private string _AccountReference;
        private string _Department;
        private string _CostCentre;
        #endregion

        #region Properties

        [DataMember]
        [DTOField("Nominal Account", 8)]
        public virtual string AccountReference
        {
            get { return _AccountReference; }
            set { _AccountReference = value; }
        }

        [DataMember]
        [DTOField("Nominal Department", 3)]
        public virtual string Department
        {
            get { return _Department; }
            set { _Department = value; }
        }

        [DataMember]
        [DTOField("Nominal Cost Centre", 3)]
        public virtual string CostCentre
        {
            get { return _CostCentre; }
            set { _CostCentre = value; }
        }

        #endregion


        #region Constructors

        public NominalCodeDTO(string accountReference, string department, string costCentre)
        {
            AccountReference = accountReference;
            Department = department;
            CostCentre = costCentre;
        }

        public NominalCodeDTO()
        {
        }
        #endregion Constructors
    }
}
