using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Types.Events
{
    /// <summary>
    /// Base class for the Event Service UI functions
    /// </summary>
    public abstract class ClientUIEventBase : IClientUIEvent
    {
        protected ClientUIEventBase(string helpPage)
        {
            HelpPage = helpPage;
        }

        protected ClientUIEventBase()
        {
            // An empty string, rather than null, means there is no help page for this event.
            HelpPage = string.Empty;
        }

        public readonly string HelpPage;
    }

    /// <summary>
    /// Indicates the plugins can enter non-interative mode
    /// </summary>
    public class NonInteractiveModeEvent : IClientUIEvent
    {
        public readonly bool NonInteractive;

        public NonInteractiveModeEvent(bool nonInteractive)
        {
            NonInteractive = nonInteractive;
        }
    }

    /// <summary>
    /// Indicates that there was an error downloading data, but some of the
    /// segments succeeded, while others failed and a message needs to be 
    /// broadcast to the user
    /// </summary>
    public class BusinessMixedErrorEvent : ClientUIEventBase
    {
        public readonly Prilelia.DTO.Base.MainBusinessDTO MainBusinessDto;

        public BusinessMixedErrorEvent(Prilelia.DTO.Base.MainBusinessDTO mainBusinessDto)
            : base(string.Empty)
        {
            MainBusinessDto = mainBusinessDto ?? throw new System.ArgumentNullException("mainBusinessDto");
        }
    }

    /// <summary>
    /// Occurs when some business data or process errors have happened on checkin etc.
    /// passes back an ErrorMessageDTO so that the web page responds correctly
    /// display these errors
    /// </summary>
    public class BusinessErrorDTOEvent : ClientUIEventBase
    {
        public readonly Prilelia.DTO.Base.ErrorMessageDTO ErrorMessageDto;

        public BusinessErrorDTOEvent(Prilelia.DTO.Base.ErrorMessageDTO errorMessageDto)
        {
            ErrorMessageDto = errorMessageDto ?? throw new System.ArgumentNullException("errorMessageDto");
        }
    }

    /// <summary>
    /// Occurs when some business data or process errors have happened on checkin etc.
    /// passes back a simple error message
    /// </summary>
    public class BusinessErrorEvent : ClientUIEventBase
    {
        public readonly string Message;

        public BusinessErrorEvent(string message)
        {
            Message = message;
        }

        public BusinessErrorEvent(string message, string helpPage)
            : base(helpPage)
        {
            Message = message;
        }
    }

    public class BusinessWarningUIEvent : ClientUIEventBase
    {
        public readonly Prilelia.DTO.Base.WarningEventArgs WarningArgs;

        public BusinessWarningUIEvent(Prilelia.DTO.Base.WarningEventArgs warningArgs)
        {
            WarningArgs = warningArgs ?? throw new System.ArgumentNullException("warningArgs");
        }
    }

    /// <summary>
    /// For in-program alerts
    /// </summary>
    public class AlertEvent : ClientUIEventBase
    {
        public readonly string Message;

        public AlertEvent(string msg)
        {
            Message = msg;
        }

        public AlertEvent(string msg, string helpPage)
            : base(helpPage)
        {
            Message = msg;
        }
    }

    /// <summary>
    /// Handled by ShowErrorMessage Extension
    /// to present an application error
    /// </summary>
    public class AppExceptionEvent : ClientUIEventBase
    {
        public readonly Exception Exception;
        public readonly string ExtraMessage;

        public AppExceptionEvent(Exception exception, string extraMessage)
        {
            this.Exception = exception;
            this.ExtraMessage = extraMessage;
        }

        public AppExceptionEvent(Exception exception)
        {
            this.Exception = exception;
            ExtraMessage = null;
        }
    }

    /// <summary>
    /// Used with WorkflowResultForm
    /// </summary>
    public class ResultsWithConfirmationEvent : ResultsEvent
    {
        /// <summary>
        /// Filled in by the handler with the user's answer, so the raising code reads it after
        /// publishing the event.
        /// </summary>
        public bool Result;

        public ResultsWithConfirmationEvent(List<string> columnHeadings, string helpPage)
            : base(columnHeadings, helpPage)
        {
        }
    }


    /// <summary>
    /// For returning a list of columns and their contents
    /// Don't give a results list because you need column names
    /// to be generated and the event does it itself
    /// </summary>
    public class ResultsEvent : ClientUIEventBase
    {
        /// <summary>
        /// Left null unless the publisher sets it.
        /// </summary>
        public string Header;
        public readonly List<string> ColumnHeadings;
        public readonly List<object> ResultsList;

        public ResultsEvent(List<string> columnHeadings, string helpPage)
            : this(columnHeadings, new List<object>(), helpPage)
        {
        }

        public ResultsEvent(List<string> columnHeadings, List<object> resultsList, string helpPage)
            : base(helpPage)
        {
            ColumnHeadings = columnHeadings ?? throw new ArgumentNullException("columnHeadings");
            ResultsList = resultsList ?? throw new ArgumentNullException("resultsList");
        }
    }

    public class RangeValidationResultsEvent : ClientUIEventBase
    {
        /// <summary>
        /// Unlike ValidationResultsAlertEvent, the results list is not checked for null.
        /// </summary>
        public readonly List<Prilelia.DTO.Base.ErrorMessageDTO> validationResults;

        public RangeValidationResultsEvent(List<Prilelia.DTO.Base.ErrorMessageDTO> validationResults, string helpPage) : base(helpPage)
        {
            this.validationResults = validationResults;
        }
    }

    /// <summary>
    /// Used on a MinorDelete checkin
    /// </summary>
    public class MasterDeletionEvent : ClientUIEventBase
    {
        public MasterDeletionEvent(string helpPage)
            : base(helpPage)
        {
        }

        public bool Result { get; set; }
    }

    /// <summary>
    /// To display information to the user in-program
    /// </summary>
    public class InformationEvent : ClientUIEventBase
    {
        public readonly string Message;
        /// <summary>
        /// Null when the two-argument constructor is used.
        /// </summary>
        public readonly string SecondMessage;


        public InformationEvent(string message, string helpPage)
            : base(helpPage)
        {
            Message = message;
        }

        public InformationEvent(string message, string secondMessage, string helpPage)
            : base(helpPage)
        {
            Message = message;
            SecondMessage = secondMessage;
        }
    }


    public class ValidationResultsAlertEvent : IClientUIEvent
    {
        public readonly List<Prilelia.DTO.Base.ErrorMessageDTO> validationResults;
        public readonly Action<Prilelia.DTO.Base.ErrorMessageDTO> selectLine;
        public readonly Action onCloseAction;

        public ValidationResultsAlertEvent(List<Prilelia.DTO.Base.ErrorMessageDTO> validationResults,
            Action<Prilelia.DTO.Base.ErrorMessageDTO> selectLine, Action onCloseAction)
        {
            this.validationResults = validationResults ?? throw new System.ArgumentNullException("validationResults");
            this.selectLine = selectLine ?? throw new System.ArgumentNullException("selectLine");
            // onCloseAction may be null, while selectLine is required.
            this.onCloseAction = onCloseAction;
        }
    }

    public class ValidationResultsClearEvent : IClientUIEvent
    {
    }

    /// <summary>
    /// Special Event to show the Entry form for a product specific option
    /// </summary>
    public class ShowOptionEntryEvent : IClientUIEvent
    {
        public readonly IOptionsConfigurationService OptionConfigurationService;
        public readonly string Title;
        /// <summary>
        /// This class does not derive from ClientUIEventBase, so it has its own HelpPage field,
        /// which may be null.
        /// </summary>
        public readonly string HelpPage;
        public bool Result;

        public ShowOptionEntryEvent(IOptionsConfigurationService optionConfigurationService, string title,
            string helpPage)
        {
            this.OptionConfigurationService = optionConfigurationService ??
                                              throw new System.ArgumentNullException("optionConfigurationService");
            Title = title ?? throw new System.ArgumentNullException("title");
            this.HelpPage = helpPage;
        }
    }

    /// <summary>
    /// Indicates that discontinued ranges have been found on the spreadsheet
    /// Yet contain data that should be retained. This indicates that this
    /// story needs more consideration in the future
    /// </summary>
    public class DiscontinuedRangesFoundEvent : IClientUIEvent
    {
        public readonly RangeGroupStatusDTO RangeGroupStatusDto;
        public readonly ISpreadsheetAPI SpreadsheetAPI;

        public DiscontinuedRangesFoundEvent(RangeGroupStatusDTO rangeGroupStatusDto, ISpreadsheetAPI spreadsheetAPI)
        {
            // Neither argument is checked for null.
            RangeGroupStatusDto = rangeGroupStatusDto;
            SpreadsheetAPI = spreadsheetAPI;
        }
    }

    /// <summary>
    /// Extremely flexible - display a message, with the expectation of
    /// receiving one of two replies
    /// </summary>
    public class DisplayConfirmationEvent : IClientUIEvent
    {
        public readonly string Message;
        public readonly string ConfirmationTitle;
        public readonly ConfirmationIcons MessageIcon;
        public readonly ConfirmationOptions MessageBoxButtons;

        public readonly ConfirmationOptions ExpectedResult;


        /// <summary>
        /// Null unless the constructor with a help page is used, unlike ClientUIEventBase, which
        /// defaults to an empty string.
        /// </summary>
        public readonly string HelpPage;

        public DisplayConfirmationEvent(string message)
            : this(string.Empty, message, ConfirmationIcons.Information, ConfirmationOptions.OK, ConfirmationOptions.OK)
        {
        }

        public DisplayConfirmationEvent(string message, string confirmationTitle)
            : this(message, confirmationTitle, ConfirmationIcons.Information, ConfirmationOptions.OK | ConfirmationOptions.Cancel, ConfirmationOptions.OK)
        {
        }

        public DisplayConfirmationEvent(string message, string confirmationTitle, string helpPage)
            : this(message, confirmationTitle, ConfirmationIcons.Information, ConfirmationOptions.OK | ConfirmationOptions.Cancel, ConfirmationOptions.OK, helpPage)
        {
        }

        public DisplayConfirmationEvent(string message, string confirmationTitle, ConfirmationIcons messageIcon, ConfirmationOptions messageBoxButtons, ConfirmationOptions expectedResult)
        {
            Message = message;
            ConfirmationTitle = confirmationTitle;
            MessageIcon = messageIcon;
            MessageBoxButtons = messageBoxButtons;
            ExpectedResult = expectedResult;
        }

        public DisplayConfirmationEvent(string message, string confirmationTitle, ConfirmationIcons messageIcon, ConfirmationOptions messageBoxButtons, ConfirmationOptions expectedResult, string helpPage)
        {
            Message = message;
            ConfirmationTitle = confirmationTitle;
            MessageIcon = messageIcon;
            MessageBoxButtons = messageBoxButtons;
            ExpectedResult = expectedResult;
            HelpPage = helpPage;
        }

        /// <summary>
        /// Result and OptionResult are filled in by the handler with the user's reply.
        /// </summary>
        public bool Result { get; set; }
        public ConfirmationOptions OptionResult { get; set; }
    }

    /// <summary>
    /// Retrieves the sheet name from the user and returns it in the Response
    /// For copying a new version of a sheet
    /// </summary>
    public class CopySheetEvent : ClientUIEventBase
    {
        /// <summary>
        /// The handler sets Result and SheetName. RenameSheetEvent reuses both for the new sheet
        /// name.
        /// </summary>
        public bool Result;

        public CopySheetEvent(string helpPage)
            : base(helpPage)
        {
        }


        public string SheetName { get; set; }
    }

    /// <summary>
    /// Sheet Rename event
    /// </summary>
    public class RenameSheetEvent : CopySheetEvent
    {
        public RenameSheetEvent(string helpPage)
            : base(helpPage)
        {
        }
    }

    /// <summary>
    /// Event to pop up the file populate form
    /// </summary>
    public class PopulateEvent : ClientUIEventBase
    {
        public PopulateEvent(string helpPage)
            : base(helpPage)
        {
        }
    }

    /// <summary>
    /// Event to display the form asking to save download data to a file
    /// </summary>
    public class SaveToFileOptionsEvent : ClientUIEventBase
    {
        public readonly IOptionsConfigurationService OptionsConfigurationService;

        public SaveToFileOptionsEvent(IOptionsConfigurationService optionsConfigurationService, string helpPage)
            : base(helpPage)
        {
            OptionsConfigurationService = optionsConfigurationService ??
                                          throw new System.ArgumentNullException("optionsConfigurationService");
        }
    }


    /// <summary>
    /// Event to display the form to resize a detail range temporarily for download
    /// </summary>
    public class ResizeDetailRangeEvent : ClientUIEventBase
    {
        /// <summary>
        /// All three fields are left for the handler to fill from the resize form.
        /// </summary>
        public bool Result;
        public bool IgnoreAllFormatting;
        public int TextResize;
        public ResizeDetailRangeEvent(string helpPage) : base(helpPage)
        {
        }
    }
}
