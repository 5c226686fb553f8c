/*
 * Fixes a saved price band's name and description at construction; a null description reads back
 * as an empty string, and selection state comes from PriceBandBaseVM.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;


namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
   public class PriceBandSaveVM : PriceBandBaseVM
   {
      private readonly string _description;
      
      public PriceBandSaveVM(string name, string description)
      {
         Name = name;
         _description = description;
      }

      public string Name { get; }

      public string Description
      {
         get { return _description ?? ""; }
      }
   }
}
