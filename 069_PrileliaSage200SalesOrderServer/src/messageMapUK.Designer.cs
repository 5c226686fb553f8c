namespace Prilelia.Sage200.SalesOrder.Server {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class messageMapUK {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal messageMapUK() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Prilelia.Sage200.SalesOrder.Server.messageMapUK", typeof(messageMapUK).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string AccountOnHold {
            get {
                return ResourceManager.GetString("AccountOnHold", resourceCulture);
            }
        }
        
        public static string CannotAmendSalesOrder {
            get {
                return ResourceManager.GetString("CannotAmendSalesOrder", resourceCulture);
            }
        }
        
        public static string CompletedOrder {
            get {
                return ResourceManager.GetString("CompletedOrder", resourceCulture);
            }
        }
        
        public static string CreateHoldOrder {
            get {
                return ResourceManager.GetString("CreateHoldOrder", resourceCulture);
            }
        }
        
        public static string CustomerRequired {
            get {
                return ResourceManager.GetString("CustomerRequired", resourceCulture);
            }
        }
        
        public static string DetailValueMissingExistingValue {
            get {
                return ResourceManager.GetString("DetailValueMissingExistingValue", resourceCulture);
            }
        }
        
        public static string DocumentNoRequired {
            get {
                return ResourceManager.GetString("DocumentNoRequired", resourceCulture);
            }
        }
        
        public static string Generic {
            get {
                return ResourceManager.GetString("Generic", resourceCulture);
            }
        }
        
        public static string InconsistentDocumentNumber {
            get {
                return ResourceManager.GetString("InconsistentDocumentNumber", resourceCulture);
            }
        }
        
        public static string InvalidCode {
            get {
                return ResourceManager.GetString("InvalidCode", resourceCulture);
            }
        }
        
        public static string InValidCountryCode {
            get {
                return ResourceManager.GetString("InValidCountryCode", resourceCulture);
            }
        }
        
        public static string InvalidCustomer {
            get {
                return ResourceManager.GetString("InvalidCustomer", resourceCulture);
            }
        }
        
        public static string InvalidDetailTaxCode {
            get {
                return ResourceManager.GetString("InvalidDetailTaxCode", resourceCulture);
            }
        }
        
        public static string InvalidDocumentNo {
            get {
                return ResourceManager.GetString("InvalidDocumentNo", resourceCulture);
            }
        }
        
        public static string InvalidLineNumber {
            get {
                return ResourceManager.GetString("InvalidLineNumber", resourceCulture);
            }
        }
        
        public static string InvalidNominalCode {
            get {
                return ResourceManager.GetString("InvalidNominalCode", resourceCulture);
            }
        }
        
        public static string InvalidOnHoldValue {
            get {
                return ResourceManager.GetString("InvalidOnHoldValue", resourceCulture);
            }
        }
        
        public static string InvalidOpportunityID {
            get {
                return ResourceManager.GetString("InvalidOpportunityID", resourceCulture);
            }
        }
        
        public static string InvalidPaymentMethod {
            get {
                return ResourceManager.GetString("InvalidPaymentMethod", resourceCulture);
            }
        }
        
        public static string InvalidProjectCode {
            get {
                return ResourceManager.GetString("InvalidProjectCode", resourceCulture);
            }
        }
        
        public static string InvalidProjectItem {
            get {
                return ResourceManager.GetString("InvalidProjectItem", resourceCulture);
            }
        }
        
        public static string InvalidRevenueCode {
            get {
                return ResourceManager.GetString("InvalidRevenueCode", resourceCulture);
            }
        }
        
        public static string InvalidSellingUnit {
            get {
                return ResourceManager.GetString("InvalidSellingUnit", resourceCulture);
            }
        }
        
        public static string InvalidTaxCode {
            get {
                return ResourceManager.GetString("InvalidTaxCode", resourceCulture);
            }
        }
        
        public static string InvalidTaxCodeHeader {
            get {
                return ResourceManager.GetString("InvalidTaxCodeHeader", resourceCulture);
            }
        }
        
        public static string InvalidUseOfDiscount {
            get {
                return ResourceManager.GetString("InvalidUseOfDiscount", resourceCulture);
            }
        }
        
        public static string InvalidUseOfWarehouse {
            get {
                return ResourceManager.GetString("InvalidUseOfWarehouse", resourceCulture);
            }
        }
        
        public static string InvalidWarehouse {
            get {
                return ResourceManager.GetString("InvalidWarehouse", resourceCulture);
            }
        }
        
        public static string ItemDescriptionRequired {
            get {
                return ResourceManager.GetString("ItemDescriptionRequired", resourceCulture);
            }
        }
        
        public static string LineQuantityRequired {
            get {
                return ResourceManager.GetString("LineQuantityRequired", resourceCulture);
            }
        }
        
        public static string LineTypeAndLineNumberMismatch {
            get {
                return ResourceManager.GetString("LineTypeAndLineNumberMismatch", resourceCulture);
            }
        }
        
        public static string MissMatchDetailTaxNameAndCode {
            get {
                return ResourceManager.GetString("MissMatchDetailTaxNameAndCode", resourceCulture);
            }
        }
        
        public static string MissMatchTaxNameAndCode {
            get {
                return ResourceManager.GetString("MissMatchTaxNameAndCode", resourceCulture);
            }
        }
        
        public static string NominalSpecificationModificationNotAllowed {
            get {
                return ResourceManager.GetString("NominalSpecificationModificationNotAllowed", resourceCulture);
            }
        }
        
        public static string OrderIsNotLive {
            get {
                return ResourceManager.GetString("OrderIsNotLive", resourceCulture);
            }
        }
        
        public static string OrderMissingLines {
            get {
                return ResourceManager.GetString("OrderMissingLines", resourceCulture);
            }
        }
        
        public static string OverCreditLimit {
            get {
                return ResourceManager.GetString("OverCreditLimit", resourceCulture);
            }
        }
        
        public static string PaymentMethodRequire {
            get {
                return ResourceManager.GetString("PaymentMethodRequire", resourceCulture);
            }
        }
        
        public static string ProjectItemRequired {
            get {
                return ResourceManager.GetString("ProjectItemRequired", resourceCulture);
            }
        }
        
        public static string WarehouseRequired {
            get {
                return ResourceManager.GetString("WarehouseRequired", resourceCulture);
            }
        }
    }
}
