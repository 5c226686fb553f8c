namespace Prilelia.Sage200.Customers.Server.My.Resources {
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
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Prilelia.Sage200.Customers.Server.messageMapUK", typeof(messageMapUK).Assembly);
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
        
        public static string CannotAmendCustomer {
            get {
                return ResourceManager.GetString("CannotAmendCustomer", resourceCulture);
            }
        }
        
        public static string CannotChangeHeadOfficeStatus {
            get {
                return ResourceManager.GetString("CannotChangeHeadOfficeStatus", resourceCulture);
            }
        }
        
        public static string CreditTermsValidator_InvalidFinanceCharge {
            get {
                return ResourceManager.GetString("CreditTermsValidator.InvalidFinanceCharge", resourceCulture);
            }
        }
        
        public static string CustomerExistsWithGivenExternalIdButWithDifferentReference {
            get {
                return ResourceManager.GetString("CustomerExistsWithGivenExternalIdButWithDifferentReference", resourceCulture);
            }
        }
        
        public static string DocumentsValidator_InvalidProductedStatementForCustomers {
            get {
                return ResourceManager.GetString("DocumentsValidator.InvalidProductedStatementForCustomers", resourceCulture);
            }
        }
        
        public static string DocumentsValidator_InvalidSalesCreditNoteLayout {
            get {
                return ResourceManager.GetString("DocumentsValidator.InvalidSalesCreditNoteLayout", resourceCulture);
            }
        }
        
        public static string DocumentsValidator_InvalidSalesInvoiceLayout {
            get {
                return ResourceManager.GetString("DocumentsValidator.InvalidSalesInvoiceLayout", resourceCulture);
            }
        }
        
        public static string DocumentsValidator_InvalidUseConsolidatingBilling {
            get {
                return ResourceManager.GetString("DocumentsValidator.InvalidUseConsolidatingBilling", resourceCulture);
            }
        }
        
        public static string DocumentValidator_InvalidDiscountGroup {
            get {
                return ResourceManager.GetString("DocumentValidator.InvalidDiscountGroup", resourceCulture);
            }
        }
        
        public static string DocumentValidator_InvalidHeadOffice {
            get {
                return ResourceManager.GetString("DocumentValidator.InvalidHeadOffice", resourceCulture);
            }
        }
        
        public static string DocumentValidator_InvalidOrderValueDiscount {
            get {
                return ResourceManager.GetString("DocumentValidator.InvalidOrderValueDiscount", resourceCulture);
            }
        }
        
        public static string DocumentValidator_InvalidPriceBand {
            get {
                return ResourceManager.GetString("DocumentValidator.InvalidPriceBand", resourceCulture);
            }
        }
        
        public static string DocumentValidator_InvalidStatementProduction {
            get {
                return ResourceManager.GetString("DocumentValidator.InvalidStatementProduction", resourceCulture);
            }
        }
        
        public static string Generic {
            get {
                return ResourceManager.GetString("Generic", resourceCulture);
            }
        }
        
        public static string InvalidDUNSCode {
            get {
                return ResourceManager.GetString("InvalidDUNSCode", resourceCulture);
            }
        }
        
        public static string InvalidUseOfAssociatedHeadOffice {
            get {
                return ResourceManager.GetString("InvalidUseOfAssociatedHeadOffice", resourceCulture);
            }
        }
        
        public static string MandatoryAnalysisCodeException {
            get {
                return ResourceManager.GetString("MandatoryAnalysisCodeException", resourceCulture);
            }
        }
        
        public static string TradingValidator_InvalidUsetaxcodeasSOPdefault {
            get {
                return ResourceManager.GetString("TradingValidator.InvalidUsetaxcodeasSOPdefault", resourceCulture);
            }
        }
    }
}
