/*
 * Holds one credit bureau's name, links and whether it is the default, all set by its single
 * constructor.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// A credit bureau a trader's credit can be checked with.
    /// </summary>
    [DataContract]
    public class BureauDTO
    {
        /// <summary>
        /// There is no parameterless constructor, so DataContractSerializer creates instances
        /// without running this one and fills the properties through their setters.
        /// </summary>
        public BureauDTO(string name, string webSite, string checkingURL, bool isDefault)
        {
            Name = name;
            WebSite = webSite;
            CheckingURL = checkingURL;
            IsDefault = isDefault;
        }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string WebSite { get; set; }

        [DataMember]
        public string CheckingURL { get; set; }

        [DataMember]
        public bool IsDefault { get; set; }
    }
}
