/*
 * Browse view model that can carry price-band download parameters. The parameterless constructor
 * leaves them null, while the other constructor rejects null.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System;

namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
   /// <summary>
   /// Price band browse.
   /// </summary>
   internal class PriceBandBrowseVM : BasicBrowseViewModel
   {
      public PriceBandDownloadParameters DownloadParameters;

      public PriceBandBrowseVM() : base() { }
      public PriceBandBrowseVM(PriceBandDownloadParameters downloadParameters) : base()
      {
         DownloadParameters = downloadParameters ?? throw new ArgumentNullException(nameof(downloadParameters));
      }
   }
}
