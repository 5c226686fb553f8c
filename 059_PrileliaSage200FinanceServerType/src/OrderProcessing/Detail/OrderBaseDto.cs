/*
 * Abstract base for order data objects: it holds an analysis-codes object that is never null when
 * read, makes every instance savable by default, and leaves the account lookup and the
 * header-or-line distinction to subclasses.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    [DataContract]
    public abstract class OrderBaseDto: ExtendedMainBusinessDTO, IOrderAnalysis
    {
        private AnalysisCodesDTO _analysisCodesDTO;
        
        /// <summary>
        /// The backing field starts as false, so this is what makes new instances savable until a
        /// subclass or caller clears the flag.
        /// </summary>
        protected OrderBaseDto()
        {
            IsSavable = true;
        }

        public AnalysisCodesDTO AnalysisCodesDTO
        {
            get
            {
                if( (this._analysisCodesDTO == null))
                {
                    this._analysisCodesDTO = new AnalysisCodesDTO();
                }
                return this._analysisCodesDTO;
            }
            set { this._analysisCodesDTO = value; }
        }
        
        public abstract string GetAccount();

        public abstract bool IsHeaderAnalysis { get;}

        private bool _IsSavable;
        public bool IsSavable
        {
            get { return _IsSavable; }
            set { _IsSavable = value; }
        }
    }
}
