using AddinExpress.MSO;
using Prilelia.Excelerator.Shared;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Drawing;

namespace Prilelia.Excelerator.Sage200.Shared
{
    /// <summary>
    /// This is the Excel Module Ribbon Loader for Sage200
    /// </summary>
    public class Sage200ModuleRibbonLoader : ModuleRibbonLoader
    {
        /// <summary>
        /// Set the license button up
        /// </summary>
        /// <param name="adxRibGroup"></param>
        /// <param name="groupIdx"></param>
        private void AddLicenseRibbonButton(ADXRibbonGroup adxRibGroup, int groupIdx)
        {
            // The button is created in the group's own container so that it is disposed together
            // with the group.
            var licenseRibbonButton = new ADXRibbonButton(adxRibGroup.Container);
            licenseRibbonButton.Size = ADXRibbonXControlSize.adxrcxcsRegular;
            licenseRibbonButton.Caption = "License";
            licenseRibbonButton.Description = "License this module";
            licenseRibbonButton.ScreenTip = "License module";
            licenseRibbonButton.ImageList = this.ImageList;
            licenseRibbonButton.Image = 19;
            licenseRibbonButton.ToggleButton = false;
            // The group index is the third underscore-separated part of the id, e.g.
            // "Sage200Excelerator_License_3" gives 3; EnterLicence relies on this format.
            licenseRibbonButton.Id = $"Sage200Excelerator_License_{groupIdx}";
            licenseRibbonButton.ImageTransparentColor = Color.Transparent;
            licenseRibbonButton.Ribbons = ADXRibbons.adxrExcelWorkbook;
            adxRibGroup.Controls.Add(licenseRibbonButton);
            licenseRibbonButton.OnClick += RibbonLicenseButtonHandler;
        }

        /// <summary>
        /// handler for the click events
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="control"></param>
        /// <param name="pressed"></param>
        private void RibbonLicenseButtonHandler(object sender, IRibbonControl control, bool pressed)
        {
            EnterLicence(control.Id);
        }

        /// <summary>
        /// Enter the license for the group named in the control id
        /// </summary>
        /// <param name="idString"></param>
        public void EnterLicence(string idString)
        {
            // An id with fewer than three parts throws here, and a third part that is not numeric
            // fails in ToInteger.
            string[] idParts = idString.Split('_');
            //Since the id is [product]_License_[selectedgroup], we can take third index
            SelectedGroup = Conversions.ToInteger(idParts[2]);

            EnterLicence(SelectedGroup);
        }

        /// <summary>
        /// Shows the licence of the module in this group: licensed, demo or why not, and its
        /// expiry.
        /// </summary>
        public void EnterLicence(int group)
        {
            var exBase = AssemblyLoader.CreateObject(group);
            new Prilelia.Excelerator.Standard.frmLic(exBase.BusinessAPI.LicenceService, (Prilelia.Excelerator.Configuration.IExConfiguration)ExConfiguration).Display();
        }

        /// <summary>
        /// Each module's group ends with its License button.
        /// </summary>
        public override void LoadRibbonGroups(ADXRibbonTab ribbonTab, ModuleDefinitionList modules, string tagPrefix)
        {
            base.LoadRibbonGroups(ribbonTab, modules, tagPrefix);
            for (int group = 0; group < modules.Count; group++)
            {
                AddLicenseRibbonButton(modules[group].RibbonGroup, group);
            }
        }

        /// <summary>
        /// Root of the help pages
        /// </summary>
        protected override string HelpPageRoot => "https://help.addin-docs.example/articles/#!sage-200-excelerator-online-help-publication";
    }
}
