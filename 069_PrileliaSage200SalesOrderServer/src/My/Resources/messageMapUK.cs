/*
 * Exposes a fixed set of message texts, each read by key from a resource set embedded in this
 * assembly, in either an overriding culture or the calling thread's UI culture. One
 * ResourceManager is created on first use and shared by every message property. The Culture
 * property sets the culture passed to every later lookup. Each property reads its text again on
 * every access, so the texts are never cached here.
 */
namespace Prilelia.Sage200.SalesOrder.Server.My.Resources
{
    /// <summary>Strongly-typed resource class for looking up localized messages.</summary>
    [global::System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCode]
    internal class messageMapUK
    {
        /// <summary>
        /// Shared by all message properties; stays null until the ResourceManager getter first
        /// runs.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// Culture handed to every GetString call; while it is null, ResourceManager falls back to
        /// the calling thread's CurrentUICulture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        /// <summary>
        /// Every member is static, so an instance carries no state; the internal constructor only
        /// keeps creation inside this assembly.
        /// </summary>
        internal messageMapUK()
        {
        }

        /// <summary>
        /// EditorBrowsable Advanced only affects how editors list this member; lookups behave the
        /// same.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // The check is not locked, so two threads reading it at the same time may each
                // build a manager; the later assignment is kept and both instances read the same
                // resources.
                if (resourceMan == null)
                {
                    // The first argument is the base name of the embedded resources, searched for
                    // in the assembly that contains this class; culture-specific satellite
                    // resources are probed from this same base name.
                    resourceMan = new global::System.Resources.ResourceManager("Prilelia.Sage200Enterprise.SalesOrder.messageMapUK", typeof(messageMapUK).Assembly);
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            // Because the field is static, a culture set here applies to later reads from every
            // thread, not just the caller's.
            set
            {
                resourceCulture = value;
            }
        }

        internal static string AccountOnHold
        {
            // Each property passes a key equal to its own name, so AccountOnHold reads key
            // "AccountOnHold" in resourceCulture. A key missing from the resources yields null; if
            // no resource set can be found at all, GetString throws
            // MissingManifestResourceException.
            get { return ResourceManager.GetString("AccountOnHold", resourceCulture); }
        }

        internal static string CompletedOrder
        {
            get { return ResourceManager.GetString("CompletedOrder", resourceCulture); }
        }

        internal static string CreateHoldOrder
        {
            get { return ResourceManager.GetString("CreateHoldOrder", resourceCulture); }
        }

        internal static string CustomerRequired
        {
            get { return ResourceManager.GetString("CustomerRequired", resourceCulture); }
        }

        internal static string DetailValueMissingExistingValue
        {
            get { return ResourceManager.GetString("DetailValueMissingExistingValue", resourceCulture); }
        }

        internal static string DocumentNoRequired
        {
            get { return ResourceManager.GetString("DocumentNoRequired", resourceCulture); }
        }

        internal static string Generic
        {
            get { return ResourceManager.GetString("Generic", resourceCulture); }
        }

        internal static string InvalidCode
        {
            get { return ResourceManager.GetString("InvalidCode", resourceCulture); }
        }

        /// <summary>
        /// ResourceManager matches keys case-sensitively unless IgnoreCase is set, so this key must
        /// keep its "InValid" casing, which differs from the other Invalid keys.
        /// </summary>
        internal static string InValidCountryCode
        {
            get { return ResourceManager.GetString("InValidCountryCode", resourceCulture); }
        }

        internal static string InvalidCustomer
        {
            get { return ResourceManager.GetString("InvalidCustomer", resourceCulture); }
        }

        internal static string InvalidDetailTaxCode
        {
            get { return ResourceManager.GetString("InvalidDetailTaxCode", resourceCulture); }
        }

        internal static string InvalidDocumentNo
        {
            get { return ResourceManager.GetString("InvalidDocumentNo", resourceCulture); }
        }

        internal static string InvalidLineNumber
        {
            get { return ResourceManager.GetString("InvalidLineNumber", resourceCulture); }
        }

        internal static string InvalidNominalCode
        {
            get { return ResourceManager.GetString("InvalidNominalCode", resourceCulture); }
        }

        internal static string InvalidOnHoldValue
        {
            get { return ResourceManager.GetString("InvalidOnHoldValue", resourceCulture); }
        }

        internal static string InvalidOpportunityID
        {
            get { return ResourceManager.GetString("InvalidOpportunityID", resourceCulture); }
        }

        internal static string InvalidPaymentMethod
        {
            get { return ResourceManager.GetString("InvalidPaymentMethod", resourceCulture); }
        }

        internal static string InvalidProjectCode
        {
            get { return ResourceManager.GetString("InvalidProjectCode", resourceCulture); }
        }

        internal static string InvalidProjectItem
        {
            get { return ResourceManager.GetString("InvalidProjectItem", resourceCulture); }
        }

        internal static string InvalidRevenueCode
        {
            get { return ResourceManager.GetString("InvalidRevenueCode", resourceCulture); }
        }

        internal static string InvalidSellingUnit
        {
            get { return ResourceManager.GetString("InvalidSellingUnit", resourceCulture); }
        }

        internal static string InvalidTaxCode
        {
            get { return ResourceManager.GetString("InvalidTaxCode", resourceCulture); }
        }

        internal static string InvalidTaxCodeHeader
        {
            get { return ResourceManager.GetString("InvalidTaxCodeHeader", resourceCulture); }
        }

        internal static string InvalidUseOfDiscount
        {
            get { return ResourceManager.GetString("InvalidUseOfDiscount", resourceCulture); }
        }

        internal static string InvalidUseOfWarehouse
        {
            get { return ResourceManager.GetString("InvalidUseOfWarehouse", resourceCulture); }
        }

        internal static string InvalidWarehouse
        {
            get { return ResourceManager.GetString("InvalidWarehouse", resourceCulture); }
        }

        internal static string ItemDescriptionRequired
        {
            get { return ResourceManager.GetString("ItemDescriptionRequired", resourceCulture); }
        }

        internal static string LineQuantityRequired
        {
            get { return ResourceManager.GetString("LineQuantityRequired", resourceCulture); }
        }

        internal static string LineTypeAndLineNumberMismatch
        {
            get { return ResourceManager.GetString("LineTypeAndLineNumberMismatch", resourceCulture); }
        }

        /// <summary>
        /// The key is spelled "MissMatch" and a lookup only succeeds against that exact spelling;
        /// the same holds for MissMatchTaxNameAndCode.
        /// </summary>
        internal static string MissMatchDetailTaxNameAndCode
        {
            get { return ResourceManager.GetString("MissMatchDetailTaxNameAndCode", resourceCulture); }
        }

        internal static string MissMatchTaxNameAndCode
        {
            get { return ResourceManager.GetString("MissMatchTaxNameAndCode", resourceCulture); }
        }

        internal static string NominalSpecificationModificationNotAllowed
        {
            get { return ResourceManager.GetString("NominalSpecificationModificationNotAllowed", resourceCulture); }
        }

        internal static string OrderIsNotLive
        {
            get { return ResourceManager.GetString("OrderIsNotLive", resourceCulture); }
        }

        internal static string OrderMissingLines
        {
            get { return ResourceManager.GetString("OrderMissingLines", resourceCulture); }
        }

        internal static string OverCreditLimit
        {
            get { return ResourceManager.GetString("OverCreditLimit", resourceCulture); }
        }

        /// <summary>
        /// The key ends in "Require", not "Required", and must stay in step with the resource
        /// entry.
        /// </summary>
        internal static string PaymentMethodRequire
        {
            get { return ResourceManager.GetString("PaymentMethodRequire", resourceCulture); }
        }

        internal static string ProjectItemRequired
        {
            get { return ResourceManager.GetString("ProjectItemRequired", resourceCulture); }
        }

        internal static string WarehouseRequired
        {
            get { return ResourceManager.GetString("WarehouseRequired", resourceCulture); }
        }
    }
}
