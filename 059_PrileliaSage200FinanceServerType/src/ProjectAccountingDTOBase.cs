/*
 * Serializable pair of a project code and its title. It is marked IsReference, so
 * DataContractSerializer keeps object identity: one instance shared by several owners is written
 * once and then referenced.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using System.Runtime.Serialization;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.DTO.Base.Attributes;
    
    [DataContract(IsReference=true)]
    public class ProjectAccountingDTOBase
    {
        /// <summary>
        /// Neither field is trimmed or checked against its length here, so values pass through
        /// exactly as set.
        /// </summary>
        private string _ProjectCode;
        private string _ProjectCodeTitle;
        
        public ProjectAccountingDTOBase()
        { }
                
        /// <summary>
        /// Max Length = 15
        /// </summary>
        [DataMember]
        [DTOField("Project Code", 15)]
        public string ProjectCode
        {
            get { return _ProjectCode; }
            set { _ProjectCode = value; }
        }
                
        /// <summary>
        /// Databse maxlength = 60
        /// </summary>
        [DataMember]
        [DTOField("Project Code Title", 60)]
        public string ProjectCodeTitle
        {
            get { return _ProjectCodeTitle; }
            set { _ProjectCodeTitle = value; }
        }

    }
}
