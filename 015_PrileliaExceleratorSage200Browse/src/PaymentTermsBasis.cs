/*
 * A code-and-name picker browse for payment terms on trader rows of type T; the server's payment
 * terms are listed, and the chosen item's Name is written back into that row's PaymentTermBasis
 * field.
 */
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class PaymentTermsBasis<T> : CodeAndNameItemsBrowseNew where T : TraderDTO
    {
        private readonly IBrowseServicesServer _browseServicesServer;


        public PaymentTermsBasis(IBrowseServiceParams browseServiceParams)
            :base(browseServiceParams)
        {
            this._browseServicesServer = browseServiceParams.BrowseServicesServer ?? throw new ArgumentNullException("BrowseServicesServer");
        }

        protected override string FormCaption => "Payment Terms";

        /// <summary>
        /// Switches off the base's ShowCode setting; the code is not written back anyway, since
        /// CopyResults uses only the Name.
        /// </summary>
        protected override bool ShowCode => false;


        /// <summary>
        /// Writes the Name, not the Code, into the PaymentTermBasis property of T at row useIndex;
        /// the lambda picks the target field, so T must be a TraderDTO.
        /// </summary>
        protected override void CopyResults(int useIndex, CodeAndNameDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.PaymentTermBasis, resultSet.Name);
        }


        protected override IList<CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetPaymentTerms();
        }
    }
}
