/*
 * A nominal-accounts browse that gets its data and metadata from delegates passed to the base
 * class, and supplies its own reconciliation view model. That view model receives this browse, the
 * event publisher and an injected factory for NLReconSessionsForNLCodeBrowse. After base
 * initialisation, the view model is set to remove rows once they are selected.
 */
using Autofac.Features.AttributeFilters;
using Prilelia.DTO.Base.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.NominalReconciliation;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.UI.NominalReconciliation;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;
using NLAccount = Prilelia.Sage200.Finance.Server.Types.NominalReconciliation.NominalReconciliationDTO;

namespace Browses
{
    public class NominalAccounts : NominalAccountsNew
    {
        /// <summary>
        /// This factory is only passed on to the view model; nothing else in this class uses it.
        /// </summary>
        private readonly NLReconSessionsForNLCodeBrowse.Factory _nlReconSessionsForNLCodeBrowseFactory;


        public NominalAccounts(
         Func<BrowseGetDataArgs, List<object>> getDataFunc,
       Func<List<BrowseMetadata>> metadataFunc,
       IBrowseServiceBaseParams browseServiceBaseParams,
       string settingsFileName, NLReconSessionsForNLCodeBrowse.Factory nlReconSessionsForNLCodeBrowseFactory)
       : base(getDataFunc, metadataFunc, browseServiceBaseParams, settingsFileName)
        {
            _nlReconSessionsForNLCodeBrowseFactory = nlReconSessionsForNLCodeBrowseFactory;
        }

        protected override BasicBrowseViewModel ViewModelFactory()
        {
            // Hands the browse, the inherited EventPublisher and the sessions factory to
            // NominalReconciliationVM.
            return new NominalReconciliationVM(this, EventPublisher, _nlReconSessionsForNLCodeBrowseFactory);
        }
        protected override void InitialiseViewModel()
        {
            // Base initialisation runs first so that ViewModel exists before RemoveOnSelected is
            // set on it.
            base.InitialiseViewModel();
            ViewModel.RemoveOnSelected = true;
        }
    }
}
