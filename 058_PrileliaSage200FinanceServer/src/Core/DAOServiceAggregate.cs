namespace Prilelia.Sage200.Finance.Server.Core
{
    using System;

    using Autofac.Events;

    using Prilelia.DTO.Base.Interfaces;
    using Prilelia.Sage200.Server.Types.Interfaces;
    using Prilelia.Sage200.Types.DAO;

    /// <summary>
    /// Contains shared services used by all data access objects.
    /// </summary>
    public class DAOServiceAggregate : IDAOServiceAggregate
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DAOServiceAggregate"/> class.
        /// </summary>
        /// <param name="sageVersionProvider">The sage version provider.</param>
        /// <param name="eventPublisher">The event publisher.</param>
        /// <param name="cacheManager">
        /// Provides a cache for computed values.
        /// </param>
        public DAOServiceAggregate(
            ISageVersionProvider sageVersionProvider, 
            IEventPublisher eventPublisher,
            ICacheManager cacheManager)
        {
            // Version provider and event publisher are required; the cache manager may be null and
            // can be set later.
            this.SageVersionProvider = sageVersionProvider ?? throw new ArgumentNullException(nameof(sageVersionProvider));
            this.EventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
            this.CacheManager = cacheManager;
        }

        /// <summary>
        /// Gets the sage version provider.
        /// </summary>
        public ISageVersionProvider SageVersionProvider { get; private set; }

        /// <summary>
        /// Gets the event publisher.
        /// </summary>
        public IEventPublisher EventPublisher { get; private set; }

        /// <summary>
        /// Gets or sets the cache manager.
        /// </summary>
        public ICacheManager CacheManager { get; set; }
    }
}
