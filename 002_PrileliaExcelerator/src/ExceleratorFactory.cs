/*
 * Declares two factory contracts that produce an ExceleratorBase: one resolves it from a given
 * Autofac lifetime scope, the other takes no arguments.
 */
using Autofac;
using Prilelia.Excelerator.Core;

namespace Prilelia.Excelerator
{
    public interface IExceleratorFactory
    {
        ExceleratorBase CreateExcelerator(ILifetimeScope fromContainer);
    }

    public interface ISpringExceleratorFactory
    {
        ExceleratorBase CreateExcelerator();
    }
}
