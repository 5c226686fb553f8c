/*
 * Defines the customer lookup browses, each of which gets its rows from an ICustomerAPI passed to
 * its constructor and shows them through a browse base class. The code-and-name lists set only a
 * caption and a data source. Price bands and order value discounts also declare three columns and
 * report Name as each row's primary value. Head office accounts also sizes its own form, filters
 * rows by account reference and writes the chosen reference back to the spreadsheet. No browse
 * shares state with another beyond its own API reference.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Customers.Browses;
using static Prilelia.Excelerator.Types.Browse.ColumnDetails;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types.SalesLedger;

namespace Prilelia.Excelerator.Sage200.Customers.Browses
{
	/// <summary>
	/// Unlike the other browses here, GetData fills ItemSource.Items itself rather than returning
	/// the rows. ItemSource must therefore exist before GetData runs, and ConfigureBrowse creates
	/// it when it is null.
	/// </summary>
	public class HeadOfficeAccounts : MultipleBrowseBase<CustomerBrowseDTO>
	{
		private ICustomerAPI _traderAPI;

		public HeadOfficeAccounts( ICustomerAPI traderAPI)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException( nameof( traderAPI));
		}

		/// <summary>
		/// Set once the columns are added, so a repeated ConfigureBrowse call returns early instead
		/// of appending a second copy of the three columns.
		/// </summary>
		bool _isDone = false;

		protected override List<IItemSource> GetData()
		{
			// The API result is cast to the non-generic IList and stored directly; the null return
			// means the rows reach the browse through ItemSource, not through the return value.
			ItemSource.Items = (System.Collections.IList)_traderAPI.GetHeadOfficeAccounts();

			return null;
		}

		protected override void ConfigureBrowse()
		{
			if( _isDone)
			{
				return;
			}
			if( ItemSource == null)
			{
				ItemSource = new Prilelia.Excelerator.Types.Browse.ItemSource<CustomerBrowseDTO>();
			}

			// The form is sized from the primary screen's working area. On a 1920 by 1040 area the
			// width is Round(768.0) = 768 and the height is Round(520.0) = 520 pixels.
			BrowseForm.OverrideWidth = (int)(System.Math.Round( Screen.PrimaryScreen.WorkingArea.Width * 0.4));
			BrowseForm.OverrideHeight = (int)(System.Math.Round( Screen.PrimaryScreen.WorkingArea.Height * 0.5));

			// Column titles differ from the properties they show: Name shows the account
			// reference, Description the account name and Currency the short name.
			ItemSource.PropertiesToDisplay.Add( 
				ColumnFactoryT1.Create( "Name", x => x.AccountReference).SetColumnWidthType( DataGridUnitType.Auto));

			ItemSource.PropertiesToDisplay.Add( 
				ColumnFactoryT1.Create( "Description", x => x.AccountName).SetColumnWidthType( DataGridUnitType.Auto));

			ItemSource.PropertiesToDisplay.Add( 
				ColumnFactoryT1.Create( "Currency", x => x.ShortName).SetColumnWidthType( DataGridUnitType.Auto));

			ItemSource.Caption = "Head office accounts";

			_isDone = true;
		}

		public override void CopyResult( int useIndex, CustomerBrowseDTO resultSet)
		{
			// The selected account's reference is written to the AssociatedHeadOffice field of the
			// CustomerDTO row at useIndex; no other value from the selection is copied.
			SpreadsheetIOAPI.PutValue< CustomerDTO>( useIndex, x => x.AssociatedHeadOffice, resultSet.AccountReference);
		}

		protected override System.Collections.IList FilterRecord( string value, IList<CustomerBrowseDTO> checkValueInItems)
		{
			// Keeps items whose AccountReference contains the trimmed input, using
			// string.Contains, which is ordinal and case-sensitive. Input " AB1 " matches "AB100"
			// but not "ab100", and blank input keeps every item.
			return checkValueInItems.Where( c => c.AccountReference.Contains( value.Trim())).ToList< CustomerBrowseDTO>();
		}
	}

	/// <summary>
	/// A three-column browse over order value discounts, built on SimpleBrowseBase with the API's
	/// list returned straight from GetData.
	/// </summary>
	public class OrderValueDiscounts : SimpleBrowseBase<PriceBandAndOrderDiscountDTO>
	{
		private ICustomerAPI _traderAPI;

		public OrderValueDiscounts( ICustomerAPI traderAPI, 
			Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams)
			:base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException( nameof( traderAPI));
		}

		protected override IList< PriceBandAndOrderDiscountDTO> GetData()
		{
			return _traderAPI.GetOrderValueDiscounts();
		}

		protected override void ConfigureBrowse()
		{
			ItemSource.PropertiesToDisplay.Add( ColumnFactory.Create( "Name", x => x.Name));
			ItemSource.PropertiesToDisplay.Add( ColumnFactory.Create( "Description", x => x.Description));
			ItemSource.PropertiesToDisplay.Add( ColumnFactory.Create( "Currency", x => x.Currency));

			ItemSource.Caption = "Order Value Discounts";
		}

	    /// <summary>
	    /// Supplies Name as the primary column value for each discount row.
	    /// </summary>
	    protected override string PrimaryColumnValue( PriceBandAndOrderDiscountDTO dto)
		{
			return dto.Name;
		}
	}

	/// <summary>
	/// Lists credit note layouts; columns and selection come from CodeAndNameItemsBrowseNew, so
	/// only the caption and the data source are set here.
	/// </summary>
	public class CreditNoteLayouts : CodeAndNameItemsBrowseNew
	{
		private readonly ICustomerAPI _traderAPI;

		public CreditNoteLayouts( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) 
			: base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException(nameof(traderAPI));
		}

		protected override string FormCaption => "Credit Note Layouts";

		protected override IList<CodeAndNameDTO> GetData()
		{
			return _traderAPI.GetCreditNotesLayouts();
		}
	}

	public class SalesInvoiceLayouts : CodeAndNameItemsBrowseNew
	{
		private readonly ICustomerAPI _traderAPI;

		public SalesInvoiceLayouts( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) : base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException(nameof(traderAPI));
		}

		protected override string FormCaption => "Sales Invoice Layouts";

		protected override IList<CodeAndNameDTO> GetData()
		{
			return _traderAPI.GetSalesInvoiceLayouts();
		}
	}

	/// <summary>
	/// Built on CodeAndNameItemsSelectNameBrowse rather than CodeAndNameItemsBrowseNew, so its
	/// selection handling follows that base class.
	/// </summary>
	public class HeadOfficeStatuses : CodeAndNameItemsSelectNameBrowse
	{
		private readonly ICustomerAPI _traderAPI;

		public HeadOfficeStatuses( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) : base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException(nameof(traderAPI));
		}

		protected override string FormCaption => "Head Office Statues";

		protected override IList<CodeAndNameDTO> GetData()
		{
			return _traderAPI.GetHeadOffice();
		}
	}

	public class DiscountGroups : CodeAndNameItemsBrowseNew
	{
		private readonly ICustomerAPI _traderAPI;

		public DiscountGroups( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) : base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException(nameof(traderAPI));
		}

		protected override string FormCaption => "Discount Groups";

		protected override IList< CodeAndNameDTO> GetData()
		{
			return _traderAPI.GetDiscountGroup();
		}
	}

	/// <summary>
	/// Same columns and primary value as OrderValueDiscounts; only the API call and the caption
	/// differ.
	/// </summary>
	public class PriceBands : SimpleBrowseBase<PriceBandAndOrderDiscountDTO>
	{
		private ICustomerAPI _traderAPI;

		public PriceBands( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) 
			: base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException( nameof( traderAPI));
		}

		protected override IList< PriceBandAndOrderDiscountDTO> GetData()
		{
			return _traderAPI.GetPriceBands();
		}

		protected override void ConfigureBrowse()
		{
			ItemSource.PropertiesToDisplay.Add( ColumnFactory.Create( "Name", x => x.Name));
			ItemSource.PropertiesToDisplay.Add( ColumnFactory.Create( "Description", x => x.Description));
			ItemSource.PropertiesToDisplay.Add( ColumnFactory.Create( "Currency", x => x.Currency));

			ItemSource.Caption = "Price Bands";
		}

	    protected override string PrimaryColumnValue( PriceBandAndOrderDiscountDTO dto)
	    {
		    return dto.Name;
	    }
	}

	/// <summary>
	/// Like HeadOfficeStatuses, uses the select-name base class over code-and-name rows.
	/// </summary>
	public class StatementLayouts : CodeAndNameItemsSelectNameBrowse
	{
		private readonly ICustomerAPI _traderAPI;

		public StatementLayouts( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) : base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException(nameof(traderAPI));
		}

		protected override string FormCaption => "Statement Layouts";

		protected override IList< CodeAndNameDTO> GetData()
		{
			return _traderAPI.GetStatementLayout();
		}
	}

	/// <summary>
	/// Code-and-name browse whose rows come from GetFinanceCharges.
	/// </summary>
	public class FinanceCharges : CodeAndNameItemsBrowseNew
	{
		private readonly ICustomerAPI _traderAPI;

		public FinanceCharges( ICustomerAPI traderAPI, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceParams browseServiceParams) : base( browseServiceParams)
		{
			_traderAPI = traderAPI ?? throw new System.ArgumentNullException(nameof(traderAPI));
		}

		protected override string FormCaption => "Finance Charges";

		protected override IList< CodeAndNameDTO> GetData()
		{
			return _traderAPI.GetFinanceCharges();
		}
	}
}
