/*
 * Carries the twenty analysis code values as plain strings, one property per code, each in the
 * data contract with a numbered display label from DTOField. Nothing here checks the values, and
 * an unset code stays null.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// The twenty analysis code values of a trader, stock item or order.
    /// </summary>
    [DataContract]
    public class AnalysisCodesDTO
    {
        /// <summary>
        /// An AnalysisCodeMappingDTO names these properties in AnalysisCodePropertyName, so
        /// renaming one leaves such mappings pointing at nothing.
        /// </summary>
        [DataMember]
        [DTOField("Analysis Code 1")]
        public string AnalysisCode1 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 2")]
        public string AnalysisCode2 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 3")]
        public string AnalysisCode3 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 4")]
        public string AnalysisCode4 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 5")]
        public string AnalysisCode5 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 6")]
        public string AnalysisCode6 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 7")]
        public string AnalysisCode7 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 8")]
        public string AnalysisCode8 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 9")]
        public string AnalysisCode9 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 10")]
        public string AnalysisCode10 { get; set; }

        /// <summary>
        /// Codes 11 to 20 carry the same attributes as the first ten, and none of the twenty is
        /// marked mandatory, unlike AccountReference in LedgerDTO.
        /// </summary>
        [DataMember]
        [DTOField("Analysis Code 11")]
        public string AnalysisCode11 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 12")]
        public string AnalysisCode12 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 13")]
        public string AnalysisCode13 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 14")]
        public string AnalysisCode14 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 15")]
        public string AnalysisCode15 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 16")]
        public string AnalysisCode16 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 17")]
        public string AnalysisCode17 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 18")]
        public string AnalysisCode18 { get; set; }

        [DataMember]
        [DTOField("Analysis Code 19")]
        public string AnalysisCode19 { get; set; }

        /// <summary>
        /// The last code; there is no collection form, so a further code would need a property of
        /// its own here.
        /// </summary>
        [DataMember]
        [DTOField("Analysis Code 20")]
        public string AnalysisCode20 { get; set; }
    }
}
