/*
 * Adds the dialog's Test, Save and Close buttons and builds the typed model sent to the connection
 * service. Test and Save share one cancel command and are enabled only while
 * IsMandatoryFieldsValid is true; a subscription re-raises their CanExecute when that flag
 * changes. Each command clears its earlier status, shows the busy adorner, sends a snapshot from
 * CreateDbModel, hides the adorner and posts the returned errors. A successful save raises
 * SaveCompleted and closes the window, and any edit to a connection field drops the last test
 * result.
 */
using System;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Sage1000.UI.Models;
using Prilelia.Sage1000.UI.Services;

namespace Prilelia.Sage1000.UI.ViewModels
{

    public abstract class BaseConnectionViewModel<TDBParams> : BaseConnectionViewModel 
        where TDBParams : DBConnectionModel, new()
    {
        public BaseConnectionViewModel()
        {
            var cancelCommand = new CancelCommand();

            YesButtonTooltip = "Test the entered data";
            // Yes is the Test button: it calls TestConnection on the service with a fresh snapshot
            // of the fields.
            YesCommand = new AsyncCommand(cancelCommand.Wrap(async (o, token) =>
                                                                 {
                                                                     // Passing null clears the previous test result
                                                                     // before the new run, so an old result is not shown
                                                                     // while testing.
                                                                     AdjustStatusList("TestCommandTest", null);
                                                                     AsyncAdornerStatusViewModel.SetupBeforeCommandRun(YesCommand, cancelCommand);
                                                                     AsyncAdornerStatusViewModel.CommandLoadingText = "Testing - please wait";
                                                                     var dBConnectionParams = new DBConnectionParametersArgs(CreateDbModel()) { Token = token };

                                                                     var res = await Sage1000ConnectionService.TestConnection(dBConnectionParams);
                                                                     AsyncAdornerStatusViewModel.ShowAdorner = false;
                                                                     // The text "Test Completed" is passed along with the
                                                                     // returned errors, and the list is posted under the
                                                                     // same key that was cleared at the start.
                                                                     var validationResults = CreateValidationResultsFromErrorList(res.ValidationResults, "Test Completed");
                                                                     AdjustStatusList("TestCommandTest", validationResults);
                                                                 }), o => IsMandatoryFieldsValid);


            OKCommand = new AsyncCommand(cancelCommand.Wrap(async (o, token) =>
                                                                {
                                                                    AdjustStatusList("SaveCommandTest", null);
                                                                    AsyncAdornerStatusViewModel.SetupBeforeCommandRun(OKCommand, cancelCommand);
                                                                    AsyncAdornerStatusViewModel.CommandLoadingText = "Saving - please wait";

                                                                    // The snapshot goes to the derived class's
                                                                    // SaveConnectionTask; serviceArgs.ValidationResults
                                                                    // is read once it finishes.
                                                                    var serviceArgs = new DBConnectionParametersArgs(CreateDbModel(), token);
                                                                    await SaveConnectionTask(serviceArgs);


                                                                    AsyncAdornerStatusViewModel.ShowAdorner = false;
                                                                    // An empty result list counts as success:
                                                                    // SaveCompleted is raised before CloseWindow, and
                                                                    // the empty list is still posted afterwards; with
                                                                    // errors the window stays open and they are shown.
                                                                    if (serviceArgs.ValidationResults.Count == 0)
                                                                    {
                                                                        if (SaveCompleted != null) SaveCompleted(this, EventArgs.Empty);
                                                                        CloseWindow();
                                                                    }
                                                                    AdjustStatusList("SaveConnectionParamsAsync", CreateValidationResultsFromErrorList(serviceArgs.ValidationResults));

                                                                }), o => IsMandatoryFieldsValid);

            PropertyChangedSubscription.Create(this, "IsMandatoryFieldsValid", (sender, e) =>
            {
                YesCommand.RaiseCanExecuteChanged();
                OKCommand.RaiseCanExecuteChanged();
            });

            OKButtonCaption = "Save";
            YesButtonCaption = "Test";
            CancelButtonCaption = "Close";
            Buttons = MessageBoxWindowButtons.Yes | MessageBoxWindowButtons.OK | MessageBoxWindowButtons.Cancel;


            // Any edit to these fields removes the test result kept under TestCommandTestProperty,
            // since it no longer describes the current values.
            foreach (var item in new[] { "Server", "Database", "UserName", "UseTrustedConnection", "Password" })
            {
                PropertyChangedSubscription.Create(this, item, (sender, e) =>
                {
                    _validationResults.Remove(TestCommandTestProperty);
                });
            }
        }

        protected readonly string TestCommandTestProperty = "TestCommandTest";
        protected readonly string SaveCommandTestProperty = "SaveCommandTest";

        /// <summary>
        /// Raised only after a save that returned no validation results, just before the window
        /// closes.
        /// </summary>
        public event EventHandler SaveCompleted;

        public virtual TDBParams CreateDbModel()
        {
            // The new() constraint lets a model of the derived type be created here; overrides can
            // set further fields on it.
            var result = new TDBParams();

            result.Database = Database;
            result.Server = Server;
            // Copy gives the model its own SecureString, so later changes to Password here do not
            // affect it; a null password stays null.
            result.Password = Password != null ? Password.Copy() : null;
            result.UserName = UserName;
            result.IntegratedSecurity = UseTrustedConnection;
            result.SavePassword = SavePassword;
            result.MultiSubnetFailover = MultiSubnetFailover;
            // Makes the model's own copy of the SecureString read-only, so the password in this
            // view model can still be edited; nothing is done when no password is set.
            if (result.Password != null) result.Password.MakeReadOnly();
            return result;
        }
    }
}
