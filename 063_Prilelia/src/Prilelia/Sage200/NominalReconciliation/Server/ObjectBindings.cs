using System;
using System.Collections.Generic;
using System.Resources;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.NominalReconciliation.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.NominalReconciliation.Server
{
    /// <summary>
    /// Defines the application wide dependencies.
    /// </summary>
    public class ObjectBindings : S200ServerModule
    {

        /// <summary>
        /// Registers all NS dependencies with the IoC container and the factory.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // The base module registrations must be loaded first so that types resolved below,
            // such as the API service aggregate, are available.
            base.Load(builder);

            // The access check is built from the container's authorisation check rather than
            // registered by type, so its constructor argument is resolved at call time.
            builder.Register<IModuleAccessCheck>(
                (c, _) => new NRModuleAccessCheck(c.Resolve<IAuthorisationCheck>()));

            builder.RegisterType<NominalAccountSDAO>().As<INominalAccountSDAO>();

            builder.RegisterType<NominalReconciliationSDAO>().As<INominalReconciliationSDAO>();

            // Validators are registered as concrete types because the validator groups below
            // resolve them by Type, not by interface.
            builder.RegisterType<DuplicateTransactionIdValidator>();
            builder.RegisterType<NominalReconciliationAccountValidator>();
            builder.RegisterType<NominalReconciliationAmountValidator>();
            builder.RegisterType<NominalReconciliationDetailValidator>();
            builder.RegisterType<NominalReconciliationValidator>();
            builder.RegisterType<TotalAllocationZeroValidator>();

            // The order of this list is the order the session validators run. The session and
            // duplicate checks come before the amount check, which assumes every item has a
            // TransactionID and a matching posted transaction.
            builder.Register((c, p) => S200ObjectBindings.CreateValidatorGroup(
                        new List<Type>
                        {
                            typeof(NominalReconciliationValidator),
                            typeof(DuplicateTransactionIdValidator),
                            typeof(NominalReconciliationAccountValidator),
                            typeof(NominalReconciliationAmountValidator),
                            typeof(TotalAllocationZeroValidator)
                        }, c))
                .Named<IDTOValidatorGroup>("sessionValidationGroup");

            // The detail group validates single NominalReconciliationDetailDTO items, so it is
            // kept separate from the session group, which validates the whole
            // NominalReconciliationDTO.
            builder.Register((c, p) => S200ObjectBindings.CreateValidatorGroup(
                        new List<Type>
                        {
                            typeof(NominalReconciliationDetailValidator)
                        }, c))
                .Named<IDTOValidatorGroup>("nominalReconciliationDetailValidationGroup");

            // The named groups must match the names registered above exactly; a mismatch makes
            // resolution fail when the API server is first requested.
            builder.Register(
            (c, p) => new NominalReconciliationAPIServer(
                c.Resolve<IAPIServiceAggregate>(),
                c.Resolve<INominalAccountSDAO>(),
                c.Resolve<INominalReconciliationSDAO>(),
                c.ResolveNamed<IDTOValidatorGroup>("sessionValidationGroup"),
                c.ResolveNamed<IDTOValidatorGroup>("nominalReconciliationDetailValidationGroup")))
                .As<INominalReconciliationAPI, IBusinessAPI>()
                .As<IS200BusinessAPI>()
                .InstancePerLifetimeScope()
                .EnableInterfaceInterceptors();


            // The message source reads its text from the messageMapUK resources, so every key
            // passed to AddMessage in the validators needs an entry there.
            builder.RegisterType<MessageSource>()
                .As<IMessageSource>()
                .WithProperty("Resources", new List<System.Type> { typeof(NominalReconciliation.Server.messageMapUK) }); ;

        }
    }

    /// <summary>
    /// This class is used to hold the error message strings.
    /// </summary>	
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class messageMapUK
    {

        /// <summary>
        /// The resource manager is created lazily on first use and then cached for the life of the
        /// process.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// When this stays null, lookups use the current UI culture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal messageMapUK()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if ((resourceMan == null))
                {
                    // The base name must match the embedded resource name, namespace included, or
                    // every lookup returns null.
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Prilelia.Sage200.NominalReconciliation.Server.messageMapUK", typeof(messageMapUK).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Transaction with ID {0} cannot be reconciled more than once..
        /// </summary>
        internal static string DuplicateTransactionIdValidator_DuplicateTransactionId
        {
            get
            {
                // Resource keys use a dot, while the property names replace it with an underscore.
                return ResourceManager.GetString("DuplicateTransactionIdValidator.DuplicateTransactionId", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Invalid Reconciliation Account &apos;{0}&apos;..
        /// </summary>
        internal static string NominalReconciliationAccountValidator_InvalidAccount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationAccountValidator.InvalidAccount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Nominal Reconciliation Account &apos;{0}&apos; Not Found..
        /// </summary>
        internal static string NominalReconciliationAccountValidator_InvalidAccountRef
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationAccountValidator.InvalidAccountRef", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The totals of the amounts allocated for all transactions for the nominal account session {0} must be zero..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_AllocateAmountSum
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.AllocateAmountSum", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Allocate amount not valid for transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidAllocateAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidAllocateAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Allocate amount cannot be positive for credit transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidCreditAllocatedAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidCreditAllocatedAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Credit amount not valid for transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidCreditAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidCreditAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Outstanding amount cannot be positive for credit transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidCreditOutstandingAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidCreditOutstandingAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Allocate amount cannot be negative for debit transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidDebitAllocatedAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidDebitAllocatedAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Debit amount not valid for transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidDebitAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidDebitAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Outstanding amount cannot be negative for debit transaction {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidDebitOutstandingAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidDebitOutstandingAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Invalid note {0}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidNote
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidNote", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Outstanding amount {0} not equal to stored outstanding amount for transaction {1}..
        /// </summary>
        internal static string NominalReconciliationDetailValidator_InvalidOutstandingAmount
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationDetailValidator.InvalidOutstandingAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Nominal Reconciliation must be included for nominal account session {0}..
        /// </summary>
        internal static string NominalReconciliationValidator_IncludeInNominalReconciliation
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationValidator.IncludeInNominalReconciliation", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Narrative is missing..
        /// </summary>
        internal static string NominalReconciliationValidator_MissingNarrative
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationValidator.MissingNarrative", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Invalid nominal reconciliation session {0}..
        /// </summary>
        internal static string NominalReconciliationValidator_NominalReconciliationSession
        {
            get
            {
                return ResourceManager.GetString("NominalReconciliationValidator.NominalReconciliationSession", resourceCulture);
            }
        }
    }

    /// <summary>
    /// Defines the application wide dependencies.
    /// </summary>
    public class StandardObjectBindings : Module
    {

        /// <summary>
        /// Registers all NS dependencies with the IoC container and the factory.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // This wrapper adds the metadata source on top of the core bindings, so hosts register
            // this module rather than ObjectBindings alone.
            builder.RegisterModule(new ObjectBindings());

            builder.Register<IMetaDataSource>((c, p) => new MetaDataSource());
        }
    }
}
