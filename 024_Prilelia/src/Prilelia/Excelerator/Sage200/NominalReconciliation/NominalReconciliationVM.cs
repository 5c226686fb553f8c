/*
 * Backs a dialog that lists nominal accounts and offers two actions: New, on the OK button, and
 * Adjust, on the Yes button. Both actions need exactly one selected row. That row is read as a
 * List<string> whose cells line up with CurrentVisibleFields. The account, cost centre and
 * department are taken from their columns to build a NominalCodeDTO. The injected factory then
 * builds a session browse for that code. If the browse ends with OK, this dialog closes.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autofac.Events;

using Browses;

using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation
{
    public class NominalReconciliationVM : BasicBrowseViewModel
    {
        private readonly NLReconSessionsForNLCodeBrowse.Factory _nlReconSessionsForNLCodeBrowseFactory;

        public NominalReconciliationVM(
            IBrowseService                            browseService,
            IEventPublisher                           eventPublisher,
            NLReconSessionsForNLCodeBrowse.Factory nlReconSessionsForNLCodeBrowseFactory
        ) : base( browseService, eventPublisher )
        {
            _nlReconSessionsForNLCodeBrowseFactory = nlReconSessionsForNLCodeBrowseFactory;

            // The standard OK and Yes buttons carry the New and Adjust actions, so only their
            // captions and tooltips change.
            Buttons          = MessageBoxWindowButtons.OK | MessageBoxWindowButtons.Yes | MessageBoxWindowButtons.Cancel;
            OKButtonCaption  = "New";
            OKButtonTooltip  = "Start a new session";
            YesButtonCaption = "Adjust";
            YesButtonTooltip = "Adjust an existing session";
            // The handler reads YesCommand when the event fires, so it works even though
            // YesCommand is assigned after this subscription.
            SelectedData.CollectionChanged += ( _, _ ) => YesCommand.RaiseCanExecuteChanged();

            YesCommand = new RelayCommand( o =>
                                           {
                                               // as gives null if the selected item isn't a
                                               // List<string>.
                                               List<string> sb = SelectedData[ 0 ] as List<string>;
                                               if( DownloadNominalReconciliation( sb ) )
                                                   CloseWindow();
                                           },
                                           o => SelectedData != null && SelectedData.Count == 1 );

            OKCommand = new RelayCommand( o =>
                                          {
                                              List<string> sb = SelectedData[ 0 ] as List<string>;
                                              if( NewNominalReconciliation( sb ) )
                                                  CloseWindow();
                                          },
                                          _ => SelectedData != null && SelectedData.Count == 1 );
        }

        /// <summary>
        /// Finds each value by column position. Example: with visible fields [AccountNumber,
        /// AccountName, AccountCostCentre] and the row [4000, Sales, A], the result has
        /// AccountReference 4000 and CostCentre A. Department keeps its default because that column
        /// is hidden.
        /// </summary>
        private NominalCodeDTO GetNominalCodeForSelected( List<string> selectedData )
        {
            NominalCodeDTO nominalCode = new NominalCodeDTO();
            string         fieldName   = "AccountNumber";
            if( CurrentVisibleFields.Contains( fieldName ) )
                nominalCode.AccountReference = EmptyNull( selectedData[ CurrentVisibleFields.IndexOf( fieldName ) ] );
            fieldName = "AccountCostCentre";
            if( CurrentVisibleFields.Contains( fieldName ) )
                nominalCode.CostCentre = EmptyNull( selectedData[ CurrentVisibleFields.IndexOf( fieldName ) ] );
            fieldName = "AccountDepartment";
            if( CurrentVisibleFields.Contains( fieldName ) )
                nominalCode.Department = EmptyNull( selectedData[ CurrentVisibleFields.IndexOf( fieldName ) ] );

            return nominalCode;
        }

        /// <summary>
        /// Turns a null cell into an empty string, so that no property of the nominal code is set
        /// to null.
        /// </summary>
        string EmptyNull( string str )
        {
            return str ?? "";
        }

        /// <summary>
        /// Builds a new browse on each call, and returns true only when the user ends it with OK.
        /// Any other result leaves this dialog open.
        /// </summary>
        private bool DownloadNominalReconciliation( List<string> nominalAccount )
        {
            NominalCodeDTO nominalCode = GetNominalCodeForSelected( nominalAccount );

            NLReconSessionsForNLCodeBrowse browse = _nlReconSessionsForNLCodeBrowseFactory( nominalCode );
            browse.DisplayBrowse();
            return browse.Result == MessageBoxWindowResult.OK;
        }

        private bool NewNominalReconciliation( List<string> nominalAccount )
        {
            // Follows the same steps as DownloadNominalReconciliation: it builds the code from the
            // selected row, then shows a browse filtered to that code.
            NominalCodeDTO nominalCode = GetNominalCodeForSelected( nominalAccount );

            NLReconSessionsForNLCodeBrowse browse = _nlReconSessionsForNLCodeBrowseFactory( nominalCode );
            browse.DisplayBrowse();
            return browse.Result == MessageBoxWindowResult.OK;
        }

    }
}
