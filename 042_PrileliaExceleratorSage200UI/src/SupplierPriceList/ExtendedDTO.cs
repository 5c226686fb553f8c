/*
 * Wraps a SupplierBrowseDTO as read-through properties with its own IsSelected flag.
 */
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    public class ExtendedDTO
    {
        private readonly SupplierBrowseDTO _supplierDTO;

        public ExtendedDTO(SupplierBrowseDTO supplierDTO)
        {
            _supplierDTO = supplierDTO;
        }

        public bool IsSelected { get; set; }

        public string Reference
        {
            get => _supplierDTO.AccountReference;
            // Assignments are accepted but discarded, so this and the other wrapped properties
            // always read from the supplier DTO.
            set { }
        }

        public string SHortName
        {
            get => _supplierDTO.ShortName;
            set { }
        }

        public string AccountName
        {
            get => _supplierDTO.AccountName;
            set { }
        }

        public decimal Balance
        {
            get => _supplierDTO.Balance;
            set { }
        }
    }
}
