/*
 * Lets the user pick one document layout for a given document type and returns its code. The base
 * service browse gets the layouts through a delegate that calls GetDocumentLayouts for that type,
 * and DisplayBrowse shows the window. InternalCopyResults stores the first selected row's code in
 * SelectedLayout, and DisplayDocumentLayouts pairs that value with the dialog result.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    public abstract class DocumentLayoutBaseBrowse : ServiceCodeAndNameBrowse, IDocumentLayoutBrowse
    {
        public DocumentLayoutBaseBrowse(IBrowseServiceParams browseServiceBaseParams, DocumentTypeEnum documentType, string settingsFileName) 
            : base(() => browseServiceBaseParams.BrowseServicesServer.GetDocumentLayouts(documentType), browseServiceBaseParams, settingsFileName)
        {
            // Requests exactly the fields currently visible in the grid. The delegate reads
            // ViewModel each time it is invoked, not at construction.
            OverrideGetRequiredFields = () => ViewModel.CurrentVisibleFields.ToList();
            // Only one row can be selected, which is why InternalCopyResults reads just
            // selectedData[0].
            UseMultiSelectionDelegate = () => false;
            HelpPage = "https://help.example/articles/#!sage-200-excelerator-online-help-publication/printing";
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            // With no layouts the window closes at once, and DisplayDocumentLayouts still reports
            // success through NoDataFound.
            ViewModel.CloseWindowIfNoDataFound = true;
            ((PrileliaBaseFormViewModel)ViewModel).HelpPage = HelpPage;
        }

        public string SelectedLayout { get; set;  }

        protected override void InternalCopyResults(IList selectedData)
        {
            if (!ViewModel.NoDataFound)
            {
                SelectedLayout = (selectedData[0] as CodeAndNameDTO).Code;
            }
        }
        /// <summary>
        /// success is true when the user pressed OK or when no layouts existed. msg is the chosen
        /// code, or the earlier value in the no-data case.
        /// </summary>
        public (bool success, string msg) DisplayDocumentLayouts()
        {
            DisplayBrowse();
            return (
                Result == MessageBoxWindowResult.OK || NoDataFound,
                SelectedLayout
                );
        }
    }
}
