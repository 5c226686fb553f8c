/*
 * A flat, serializable row that describes one project in a browse list. It holds code, title,
 * status and percentage, all as strings. Each property is a plain get/set over its backing field,
 * marked DataMember for the data contract and labelled by DTOField with the caption in its
 * attribute.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types;

using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class ProjectCodeForBrowse
    {
        private string _Code;
        private string _Title;
        private string _Status;
        /// <summary>
        /// Percentage is kept as text, so no numeric range or format is checked here.
        /// </summary>
        private string _Percentage;

        public ProjectCodeForBrowse()
        { }

        [DataMember]
        [DTOField("Project Code")]
        public string Code
        {
            get { return _Code; }
            set { _Code = value; }
        }

        [DataMember]
        [DTOField("Project Title")]
        public string Title
        {
            get { return _Title; }
            set { _Title = value; }
        }

        [DataMember]
        [DTOField("Project Status")]
        public string Status
        {
            get { return _Status; }
            set { _Status = value; }
        }

        [DataMember]
        [DTOField("Percentage")]
        public string Percentage
        {
            get { return _Percentage; }
            set { _Percentage = value; }
        }

    }
}
