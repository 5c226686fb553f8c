/*
 * Exercises three rules: an AsyncCommand cannot start again while it runs, hands a thrown
 * exception to its error callback rather than rethrowing, and can then run again; a CancelCommand
 * is enabled only while wrapped work runs, and it gives each run its own token; a form view model
 * raises nothing while loading and turns dirty only on a real change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.ViewModels;
using Xunit;

namespace Prilelia.Tests.Wpf
{
    public class ViewModelTests
    {
        // The view models of the button forms hold WPF controls, which Mono cannot load, so the
        // rules are exercised through the form view model base they share.
        private class FormViewModel : PrileliaBaseFormViewModel
        {
        }

        [Fact]
        public async Task FailingCommandIsReportedToItsFormAndCanRunAgain()
        {
            var vm = new FormViewModel();
            // The work awaits this source, so the command stays mid-run until the test completes
            // it.
            var running = new TaskCompletionSource<bool>();
            // The second argument receives whatever the work throws, and the view model's
            // ThrowException is what reports it to the form.
            var command = new AsyncCommand(async () =>
            {
                await running.Task;
                throw new InvalidOperationException("Sage is not running");
            }, vm.ThrowException);

            var run = command.ExecuteAsync(null);
            Assert.False(command.CanExecute(null));
            running.SetResult(true);
            // This await must not throw: the fault is expected to reach the callback, not the
            // caller.
            await run;

            Assert.True(vm.ExceptionThrown);
            Assert.Equal("Sage is not running", vm.Exception.Message);
            // A failed run leaves its faulted task in Execution but does not lock the command.
            Assert.True(command.Execution.IsFaulted);
            Assert.True(command.CanExecute(null));
        }

        [Fact]
        public async Task CancelStopsOnlyTheRunInProgress()
        {
            var cancel = new CancelCommand();
            var started = new TaskCompletionSource<bool>();
            var tokens = new List<System.Threading.CancellationToken>();
            var work = cancel.Wrap(async (o, token) =>
            {
                tokens.Add(token);
                started.SetResult(true);
                // An infinite delay ends only through the token, so each run finishes only when it
                // is cancelled.
                await Task.Delay(System.Threading.Timeout.Infinite, token);
            });

            Assert.False(cancel.CanExecute(null));
            var run = work(null);
            await started.Task;
            Assert.True(cancel.CanExecute(null));
            cancel.Execute(null);
            await Assert.ThrowsAnyAsync<OperationCanceledException>(() => run);
            Assert.False(cancel.CanExecute(null));

            // A fresh source is needed, since calling SetResult on the already completed first one
            // would throw.
            started = new TaskCompletionSource<bool>();
            var second = work(null);
            await started.Task;
            Assert.False(tokens[1].IsCancellationRequested);
            cancel.Execute(null);
            await Assert.ThrowsAnyAsync<OperationCanceledException>(() => second);
        }

        [Fact]
        public void ChangesMadeWhileLoadingAreSilentAndLeaveTheModelClean()
        {
            var vm = new FormViewModel();
            var raised = new List<string>();
            vm.PropertyChanged += (s, e) => raised.Add(e.PropertyName);

            vm.BeginLoading();
            vm.Caption = "Customers";
            Assert.Empty(raised);
            vm.EndLoading();
            // EndLoading raises IsDirty once, and what was set while loading counts as clean.
            Assert.Equal(new[] { "IsDirty" }, raised);
            Assert.False(vm.IsDirty);

            vm.Caption = "Customers";
            Assert.False(vm.IsDirty);
            vm.Caption = "Suppliers";
            Assert.True(vm.IsDirty);
            Assert.Equal("Caption", raised.Last());
        }
    }
}
