/*
 * Builds a DesignerViewModel filled with placeholder behaviour and a fixed tree of ranges.
 * GenerateVM creates a new view model and hands it to PopulateVM, which points each action
 * delegate at CustomMessage.ShowMessage, switches on the Is...Active flags, stubs the range-status
 * and row-count callbacks, and then calls AddRanges. AddRanges is virtual, so a subclass can
 * supply a different range tree while keeping the same delegate wiring.
 */
using System;
using Prilelia.Wpf;
using System.Collections.ObjectModel;

namespace Prilelia.Excelerator.UI.ViewModels.Design
{
    public class DesignerTestDataGenerator
    {
        public DesignerViewModel GenerateVM()
        {
            var vm = new DesignerViewModel();
            PopulateVM(vm);
            return vm;
        }

        public void PopulateVM(DesignerViewModel viewModel)
        {
            // Each stub passes its own delegate name to CustomMessage.ShowMessage, so the message
            // identifies which designer action was invoked instead of doing real work.
            viewModel.ResizeDetailRangesDelegate = _ => CustomMessage.ShowMessage("ResizeDetailRangesDelegate");
            viewModel.SaveRangeDefinitionsDelegate = _ => CustomMessage.ShowMessage("SaveRangeDefinitionsDelegate");
            viewModel.LoadRangeDefinitionsDelegate = _ => CustomMessage.ShowMessage("LoadRangeDefinitionsDelegate");
            viewModel.RemoveOrphanRangesDelegate = _ => CustomMessage.ShowMessage("RemoveOrphanRangesDelegate");
            viewModel.UpdateSheetRangesDelegate = _ => CustomMessage.ShowMessage("UpdateSheetRangesDelegate");
            viewModel.AddBrowseDelegate = _ => CustomMessage.ShowMessage("AddBrowseDelegate");
            viewModel.IsAddBrowseActive = true;
            viewModel.AddExcelFormatDelegate = _ => CustomMessage.ShowMessage("AddExcelFormatDelegate");
            viewModel.IsAddExcelFormatActive = true;
            viewModel.ValidateLengthOnLoadDelegate = _ => CustomMessage.ShowMessage("ValidateLengthOnLoadDelegate");
            viewModel.IsValidateLengthOnLoadActive = true;
            viewModel.AddLengthValidationDelegate = _ => CustomMessage.ShowMessage("AddLengthValidationDelegate");
            viewModel.IsAddLengthValidationActive = true;
            viewModel.AddColumnHeadingDelegate = _ => CustomMessage.ShowMessage("AddColumnHeadingDelegate");
            viewModel.IsAddColumnHeadingActive = true;
            viewModel.AddHeaderLabelsDelegate = _ => CustomMessage.ShowMessage("AddHeaderLabelsDelegate");
            viewModel.IsAddHeaderLabelsActive = true;
            viewModel.AddTooltipsDelegate = _ => CustomMessage.ShowMessage("AddTooltipsDelegate");
            viewModel.IsAddTooltipsActive = true;
            viewModel.AddColourDelegate = _ => CustomMessage.ShowMessage("AddColourDelegate");
            viewModel.AutoShiftDelegate = _ => CustomMessage.ShowMessage("AutoShiftDelegate");
            // += adds this lambda to whatever the delegate already holds; the lambda answers true
            // for every range passed to it.
            viewModel.ResetRangeStatusDelegate += rangeVM => true; 
            // This lambda answers 100 to every query for the active sheet's total row count.
            viewModel.GetActiveSheetTotalRowsDelegate += () => 100;

            AddRanges(viewModel);
        }

        public virtual void AddRanges(DesignerViewModel vm)
        {
            // The first top-level entry is a group heading; the detail-only range and the twenty
            // ChildRange entries below are nested under it.
            vm.ChildRanges.Add(new RangeVM { Name = "ParentRange1", Description = "Parent Range1", IsRangeGroupHeading = true });

            // Index 0 is ParentRange1 only if vm.ChildRanges held nothing before the Add above.
            var rangeVM1 = vm.ChildRanges[0];
            rangeVM1.ChildRanges.Add(new RangeVM { Name = "Detail Only 1", Description = "Detail Only 1", HeaderDetailIndicator = EnumHeadDetailInd.DetailOnly, DataType = "String", IsOnSheet = false});
            for (var index = 1; index <= 20; index++)
            {
                // Mandatory is index < 3, so only ChildRange1 and ChildRange2 are mandatory and
                // ChildRange3 to ChildRange20 are optional.
                var childRangeVM = new RangeVM { Name = $"ChildRange{index}", Description = $"ChildRange{index} Desc", DataType = "String", HeaderDetailIndicator = EnumHeadDetailInd.HeaderDetail,  Mandatory = index < 3};
                rangeVM1.ChildRanges.Add(childRangeVM);
            }
            CorrectDescriptions(vm.ChildRanges[0].ChildRanges);

            // Starting from an empty collection, the top level ends with 17 entries: the heading,
            // this header-only range and Range1 to Range15.
            vm.ChildRanges.Add(new RangeVM { Name = "Header Only 1", Description = "Header Only 1", DataType = "String", HeaderDetailIndicator = EnumHeadDetailInd.HeaderOnly, IsOnSheet = false});

            for (var index = 1; index <= 15; index++)
            {
                var rangeVM = new RangeVM { Name = $"Range{index}", Description = $"Range{index} Desc" };
                rangeVM.HeaderDetailIndicator = EnumHeadDetailInd.HeaderDetail;
                rangeVM.DataType = "String";
                vm.ChildRanges.Add(rangeVM);
            }

            CorrectDescriptions(vm.ChildRanges);

            vm.AddMenuItems();        //Add menu after all ranges have been added
        }

        private void CorrectDescriptions(ObservableCollection<RangeVM> ranges)
        {
 
        }
    }

}
