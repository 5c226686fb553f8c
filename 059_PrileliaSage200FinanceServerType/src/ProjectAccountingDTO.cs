/*
 * Adds a project item, a value to bill and a unit cost to ProjectAccountingDTOBase. IsReference =
 * true makes the DataContractSerializer keep object identity, so an instance referenced twice is
 * written once and shared references survive a round trip.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract(IsReference = true)]
    public class ProjectAccountingDTO : ProjectAccountingDTOBase
    {
        #region Fields
        private string _ProjectItem;
        private decimal? _ValueToBill;
        private decimal? _UnitCost;
        #endregion

        /// <summary>
        /// Each DTOField gives its property a caption, and only this one also passes a number.
        /// </summary>
        [DTOField("Project Item", 30)]
        [DataMember()]
        public string ProjectItem
        {
            get { return _ProjectItem; }
            set { _ProjectItem = value; }
        }

        [DataMember()]
        [DTOField("Value To Bill")]
        public decimal? ValueToBill
        {
            get { return _ValueToBill; }
            set { _ValueToBill = value; }
        }

        [DataMember()]
        [DTOField("Unit Cost")]
        public decimal? UnitCost
        {
            get { return _UnitCost; }
            set { _UnitCost = value; }
        }

        public ProjectAccountingDTO()
        {

        }
    }

}
