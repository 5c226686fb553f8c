/*
 * Builds the Autofac registrations and the validator type list used by the stock server.
 * RegisterCommonTypes adds data-access types under their interfaces and each validator under its
 * own concrete type. GetValidators returns a fixed list of validator types, and every one of them
 * is registered in RegisterCommonTypes. That means the list can only be turned into instances
 * after RegisterCommonTypes has run on the same builder.
 */
using Autofac;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Stock.Server.Validation;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Stock.Server.Validation.BatchAndSerialNumber;
using Prilelia.Sage200.Stock.Server.Validation.Manufacturing;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Master;

namespace Prilelia.Sage200.Stock.Server
{
    public class RegisterCommonComponents
    {
        public void RegisterCommonTypes(ContainerBuilder builder)
        {
            // Each RegisterType call without an explicit lifetime uses Autofac's default, so every
            // resolution creates a new instance.
            builder.RegisterType<ProductGroupSDAO>().As<IProductGroupSDAO>();
            builder.RegisterType<CategoryDAO>().As<ICategoryDAO>();
            builder.RegisterType<TaxCodesAndTypesSDAO>().As<ITaxCodesAndTypesSDAO>();
            // StockServerDAO is exposed both as MasterDAO<StockDto> and as itself, because the
            // SellingPricesValidator factory below resolves the concrete StockServerDAO type.
            builder.RegisterType<StockServerDAO>().As<MasterDAO<StockDto>>()
                .As<StockServerDAO>();
            builder.RegisterType<StockSDAO>().As<IStockSDAO>();
            builder.RegisterType<NominalAccountSDAO>().As<INominalAccountSDAO>();
            builder.RegisterType<SupplierDAO>().As<ISupplierDAO>();
            builder.RegisterType<WarehouseSDAO>().As<IWarehouseSDAO>();

            // Validators registered with no As clause can be resolved only by their own concrete
            // type, which matches how GetValidators names them.
            builder.RegisterType<StockItemValidator>();
            builder.RegisterType<AnalysisValidator>();
            builder.RegisterType<LocationValidator>();
            builder.RegisterType<AlternativeValidator>();
            builder.RegisterType<AttachmentAndMemoValidator>();
            builder.RegisterType<CommentsValidator>();
            builder.RegisterType<ItemExistsValidator>();
            builder.RegisterType<NameValidator>();
            builder.RegisterType<ProductGroupValidator>();
            builder.RegisterType<SellingPriceValidator>();
            // SellingPricesValidator is built by a delegate instead of by reflection, so its four
            // dependencies are resolved explicitly on each resolution. If its constructor changes,
            // this call must be changed to match, or resolving it will fail to compile or pass the
            // wrong services.
            builder.Register(c =>
                new SellingPricesValidator(
                    c.Resolve<IValidatorServiceAggregate>(),
                    c.Resolve<StockServerDAO>(),
                    c.Resolve<SellingPriceValidator>(),
                    c.Resolve<IStockSystemValuesProvider>()));
            builder.RegisterType<StockChangeValidator>();
            builder.RegisterType<SupplierValidator>();
            builder.RegisterType<UnitsOfMeasureValidator>();
            builder.RegisterType<StockSystemValuesProvider>().As<IStockSystemValuesProvider>();
            builder.RegisterType<BOMOptionValidator>();
            builder.RegisterType<StockItemManufacturingValidator>();
            builder.RegisterType<CostHeadingValidator>();
            builder.RegisterType<MinimumOrderBatchQuantityValidator>();
            builder.RegisterType<ProcessingValidator>();
            builder.RegisterType<DefaultWarehouseValidator>();
            builder.RegisterType<LocationValidator>();
            builder.RegisterType<ManufacturingValidatorsGroup>();
            builder.RegisterType<SpareDataValidator<StockDto>>();
            builder.RegisterType<DefaultBatchSerialValueValidator>();
            builder.RegisterType<TraceableTypeValidator>();
            builder.RegisterType<BatchTraceableFieldsValidator>();
            builder.RegisterType<ShelfLifeValidator>();
            builder.RegisterType<AutomaticTraceableNumberGenerationValidator>();
            builder.RegisterType<BatchAndSerialNumberValidator>();
            builder.RegisterType<CheckForTraceableFieldsValidator>();
        }

        /// <summary>
        /// Returns Type objects typed as object, so callers must cast each element back to Type
        /// before resolving it. Some registered validators are not in the list, such as
        /// SellingPriceValidator and BOMOptionValidator, so they are reached only by being resolved
        /// directly or as a dependency.
        /// </summary>
        public System.Collections.Generic.IEnumerable<object> GetValidators()
        {
            return new[]
            {
                typeof(ItemExistsValidator),
                typeof(NameValidator),
                typeof(ProductGroupValidator),
                typeof(SellingPricesValidator),
                typeof(StockItemValidator),
                typeof(SupplierValidator),
                typeof(AnalysisValidator),
                typeof(AlternativeValidator),
                typeof(AttachmentAndMemoValidator),
                typeof(CommentsValidator),
                typeof(UnitsOfMeasureValidator),
                typeof(LocationValidator),
                typeof(SpareDataValidator<StockDto>),
                typeof(ManufacturingValidatorsGroup),
                typeof(StockChangeValidator),
                typeof(DefaultBatchSerialValueValidator),
                typeof(CheckForTraceableFieldsValidator),
                typeof(BatchAndSerialNumberValidator),
                typeof(TraceableTypeValidator),
                typeof(BatchTraceableFieldsValidator),
                typeof(ShelfLifeValidator),
                typeof(AutomaticTraceableNumberGenerationValidator)
            };
        }
    }
}
