using System;
using System.Diagnostics.CodeAnalysis;
using Autofac;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Finance
{
	/// <summary>
	/// Master Excelerator Base implementation
	/// </summary>
	/// <typeparam name="T"></typeparam>
	public abstract class MasterExceleratorBase<T> : S200ExceleratorBase<T>
		where T : MasterDTO

    {


        /// <summary>
        /// Message displayed to be displayed when there is no valid licence in place
        /// </summary>       
		protected override string DemoMessage => "Demo licences are limited to a maximum of 10 lines. Please obtain a full licence to remove restrictions." + Environment.NewLine + "Thank you for using Excelerator Technology." + Environment.NewLine + "Prilelia Limited : +44 (0)20 7946 0000";

		#region Constructor

		/// <summary>
		/// Default Constructor, Injection of Core dependencies into the base class
		/// </summary>
		/// <param name="serviceAggregate"></param>
		public MasterExceleratorBase(IS200MasterExceleratorServiceAggregate serviceAggregate)
			: base(serviceAggregate)
        {
      
        }

        #endregion
        #region Delete Master Records

        #region Download

        /// <summary>
        /// Each master sheet type must supply its own download of records into the sheet.
        /// </summary>
        public abstract void Download();

        /// <summary>
        /// Deletion Help page Url. Opens the Delete master help
        /// </summary>
        protected virtual string DeletionHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator";
        #endregion
        #endregion

    }
}
