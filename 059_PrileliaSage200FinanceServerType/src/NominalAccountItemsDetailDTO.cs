/*
 * Extends the nominal transaction record with a nullable outstanding amount. Each item keeps the
 * inherited reference, dates, goods value and derived debit and credit columns, plus the amount
 * still outstanding, which stays null until set.
 */
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public class NominalAccountItemsDetailDTO : NLTransactionDTO
    {
        #region Fields

        private decimal? _OutstandingAmount;

        #endregion Fields

        #region Constructors

        public NominalAccountItemsDetailDTO()
        {
        }
        #endregion Constructors


        #region Properties

        [DataMember]
        [DTOField("Outstanding Amount", 2)]
        public decimal? OutstandingAmount
        {
            get { return _OutstandingAmount; }
            set { _OutstandingAmount = value; }
        }
        #endregion
    }
}
