using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using System.Linq.Expressions;

namespace Prilelia.API.Common.Validation
{
    public abstract class DTOWarningValidator<T> : DTOValidatorBase<T>, IWarningValidator where T : BusinessDTO
    {
        /// <summary>
        /// Built once per instance and holds a single "Ignore" option.
        /// </summary>
        private List<WarningOption> _defaultOptions;

        protected List<WarningOption> DefaultOptions
        {
            get
            {
                if (_defaultOptions == null)
                {
                    _defaultOptions = new List<WarningOption>();
                    _defaultOptions.Add(new WarningOption { Id = "Ignore" });
                }
                return _defaultOptions;
            }
        }

        protected List<WarningOption> DefaultOptionsWithIgnoreAll(string ignoreAllText = "Ignore All", string okText = "OK")
        {
            // Only the list is copied. The first option is the same object as in DefaultOptions,
            // so its OverrideText changes there too, and later reads of DefaultOptions see okText.
            List<WarningOption> newList = new List<WarningOption>(DefaultOptions);
            newList[0].OverrideText = okText;
            newList.Add(new WarningOption { Id = "IgnoreAll", OverrideText = ignoreAllText });
            return newList;
        }

        /// <summary>
        /// This overload overload should always be suitable for ignoring warnings as it has the default
        /// option of ignore and will add the accepts global ignore - based solely on the null value of warningOptions
        /// Currently it is recommended that any warnings that are fixable from the same edit panel  - such as dropdowns
        /// of graphical views do not have the ignore all option, whilst those that are fixable from
        /// information on many different edit panels - such as an un-balanced resource scheduled
        /// may accept global ignore
        /// The source can be stated when the issue is linked to a property of the validated item.
        /// this will cause the GUI to pass a a warning if the source property has been edited and become dirty.
        /// for example if the user changes the date of a shift the warning becomes dirty and will produce the warning
        /// when saving.  
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <param name="id">The warning identifier.</param>
        /// <param name="source">The source is optional - but when provided will show the warning in a different work area.</param>
        /// <returns></returns>
        protected bool IgnoreWarning(T objectToValidate, string id, Expression<Func<T, object>> source = null)
        {
            // With no options, AcceptsGlobalIgnore becomes true and option 0 is the default.
            return IgnoreWarning(objectToValidate, id, null, null, 0, null, source);
        }

        /// <summary>
        /// This overload overload should always be suitable for ignoring warnings as it has the default
        /// option of ignore and will add the accepts global ignore - based solely on the null value of warningOptions
        /// Currently it is recommended that any warnings that are fixable from the same edit panel  - such as dropdowns
        /// of graphical views do not have the ignore all option, whilst those that are fixable from
        /// information on many different edit panels - such as an un-balanced resource scheduled
        /// may accept global ignore
        /// The source can be stated when the issue is linked to a property of the validated item.
        /// this will cause the GUI to pass a a warning if the source property has been edited and become dirty.
        /// for example if the user changes the date of a shift the warning becomes dirty and will produce the warning
        /// when saving.
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <param name="id">The warning identifier.</param>
        /// <param name="source">The source is optional - but when provided will show the warning in a different work area.</param>
        /// <returns></returns>
        protected bool IgnoreWarning(T objectToValidate, string id, string[] errorneousValues, Expression<Func<T, object>> source = null)
        {
            return IgnoreWarning(objectToValidate, id, errorneousValues, null, 0, null, source);
        }

        /// <summary>
        /// This overload overload should always be suitable for ignoring warnings as it will add the accepts global
        /// ignore - based solely on the null value of warningOptions
        /// Currently it is recommended that any warnings that are fixable from the same edit panel  - such as dropdowns
        /// of graphical views do not have the ignore all option, whilst those that are fixable from
        /// information on many different edit panels - such as an un-balanced resource scheduled
        /// may accept global ignore
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <param name="id">The warning identifier.</param>
        /// <param name="warningOptions">The warning options provided</param>
        /// <returns></returns>
        protected bool IgnoreWarning(T objectToValidate, string id, List<WarningOption> warningOptions)
        {
            return IgnoreWarning(objectToValidate, id, null, warningOptions);
        }

        /// <summary>
        /// This overload overload should always be suitable for ignoring warnings as it will add the accepts global
        /// ignore - based solely on the null value of warningOptions
        /// Currently it is recommended that any warnings that are fixable from the same edit panel  - such as dropdowns
        /// of graphical views do not have the ignore all option, whilst those that are fixable from
        /// information on many different edit panels - such as an un-balanced resource scheduled
        /// may accept global ignore
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <param name="id">The warning identifier.</param>
        /// <param name="warningOptions">The warning options provided</param>
        /// <returns></returns>
        protected bool IgnoreWarning(T objectToValidate, string id, string[] errorneousValues, List<WarningOption> warningOptions)
        {
            return IgnoreWarning(objectToValidate, id, errorneousValues, warningOptions, 0, null);
        }

        /// <summary>
        /// This overload allows specifying extra parameters such as whether the 
        /// warning will accept global ignore (default is accepts global ignore if warningOptions is null) and
        /// the default options
        /// See IgnoreWarning
        /// <see cref="IgnoreWarning(T objectToValidate, string id, Expression{Func{T, object}} source= null)" />
        /// for further details. 
        /// The source can be stated when the issue is linked to a property of the validated item.
        /// this will cause the GUI to pass a a warning if the source property has been edited and become dirty.
        /// for example if the user changes the date of a shift the warning becomes dirty and will produce the warning
        /// when saving
        /// </summary>
        protected bool IgnoreWarning(T objectToValidate, string id, string[] errorneousValues, List<WarningOption> warningOptions, int defaultOption, bool? acceptGlobalIgnore, Expression<Func<T, object>> source = null)
        {
            var warningDTO = CreateWarningMessageDTO(objectToValidate, id, errorneousValues, warningOptions, defaultOption, acceptGlobalIgnore);
            warningDTO.OptionList = warningOptions;
            warningDTO.ErrorneousProperty = source == null ? null : DTOUtils.GetFullPropertyName(source);
            return IgnoreWarning(objectToValidate, warningDTO);
        }

        /// <summary>
        /// Raises the given event - this should never be overriden.
        /// In this base version of the warning validator
        /// it pushes the message to be handled to the GUI in order that the user 
        /// can decide to continue or cancel,
        /// Depending on the option chosen
        /// - ignore applies the warning to all of this validator group hierarchy
        /// - ignore all applies not just to this hierarchy but to every validation of this DTO factoring this object
        /// - ignore all of this type only results in any prior handling status sticking for this type of error
        /// validated and the validators group executed.  Thus for instance if the user has chosen ignore for shift start
        /// validation this won't be executed again -the warning will pass without executing the validator.
        /// </summary>
        /// <param name="warningEventArgs">The warning event arguments.</param>
        protected virtual void OnRaiseEvent(WarningEventArgs warningEventArgs)
        {
            // Invoke the event if there are any subscribers
            WarningEvent?.Invoke(warningEventArgs);
        }

        protected virtual WarningMessageDTO CreateWarningMessageDTO(T objectToValidate, string id, string[] errorneousProperties, List<WarningOption> warningOptions, int defaultOption, bool? acceptGlobalIgnore)
        {
            var warningMessageDTO = CreateWarningMessageDTO(objectToValidate, id, errorneousProperties, warningOptions);
            warningMessageDTO.DefaultOption = defaultOption;
            warningMessageDTO.IgnoreById = true;
            // An explicit value wins. Otherwise global ignore is accepted only when no options
            // were given, so passing DefaultOptions turns it off.
            warningMessageDTO.AcceptsGlobalIgnore = acceptGlobalIgnore ?? (warningOptions == null);
            return warningMessageDTO;
        }

        protected virtual WarningMessageDTO CreateWarningMessageDTO(T objectToValidate, string id, string[] errorneousProperties, List<WarningOption> warningOptions)
        {
            var warningMessageDTO = new WarningMessageDTO();
            // A non-empty array replaces MessageParameters rather than being appended to it,
            // unlike AddMessage. A null or empty array falls back to MessageParameters.
            if ((errorneousProperties != null) && (errorneousProperties.Count() > 0))
            {
                warningMessageDTO.Parameters = errorneousProperties;
            }
            else if (MessageParameters != null)
            {
                warningMessageDTO.Parameters = MessageParameters.ToArray();
            }
            warningMessageDTO.OptionList = warningOptions;
            warningMessageDTO.SourceId = objectToValidate.SourceId;
            warningMessageDTO.SourceId2 = objectToValidate.SourceId2;
            warningMessageDTO.GroupBaseParameters = GroupBaseParameters;
            warningMessageDTO.GroupMessageID = GroupMessageID;
            warningMessageDTO.MessageId = id;
            return warningMessageDTO;
        }


        public event IWarningValidator.WarningEventEventHandler WarningEvent;

        /// <summary>
        /// Removes every handled warning from every main DTO, not only those with this warning's
        /// ID.
        /// </summary>
        private void RemoveWarningFromErrorList(T objectToValidate)
        {
            var mainDTOs = objectToValidate.GetMainDTOs();
            if (mainDTOs.Count > 0)
            {
                foreach (var main in mainDTOs)
                {
                    if (main.ErrorList != null && main.ErrorList.Count > 0)
                    {
                        // Walks backwards so RemoveAt does not shift entries that have not been
                        // checked yet.
                        for (int i = main.ErrorList.Count - 1; i >= 0; --i)
                        {
                            if ((main.ErrorList[i] as WarningMessageDTO) is WarningMessageDTO warning && ((WarningMessageDTO)main.ErrorList[i]).HasBeenHandled)
                            {
                                main.ErrorList.RemoveAt(i);
                            }
                        }
                    }
                }
            }
        }

        protected bool IgnoreWarning(T objectToValidate, WarningMessageDTO warningDTO)
        {
            string debuginfo = "IgnoreWarning for warning " + warningDTO.MessageId;
            debuginfo += warningDTO.OptionList == null ? " no options" : " with options " + string.Join(":", warningDTO.OptionList.Select(x => x.Id));
            LogAndDebugMessage(debuginfo);

            bool acceptsGlobal = false;
            // Looks for an earlier decision on this warning on the object or its parents.
            // acceptsGlobal is filled through the ref argument.
            WarningMessageDTO warningToIgnore = objectToValidate.IsWarningOnThisOrParentsList(warningDTO, ref acceptsGlobal);
            // A global ignore passes the warning without raising the event or calling
            // OnWarningIgnored.
            if (acceptsGlobal)
            {
                RemoveWarningFromErrorList(objectToValidate);
                return true;
            }

            bool returnFalse = true;

            var warningEventArgs = new WarningEventArgs(warningDTO);
            if (warningToIgnore == null)
            {
                OnRaiseEvent(warningEventArgs);
            }
            var option = warningEventArgs.WarningData.SelectedOption;
            // A fresh user choice is applied first. Otherwise an earlier ignore is replayed with
            // its stored option and marked WasIgnored.
            if (warningEventArgs.ContinueSelected)
            {

                OnWarningIgnored(option, warningDTO, objectToValidate);
                returnFalse = false;
            }
            else if (warningToIgnore != null)
            {
                OnWarningIgnored(warningToIgnore.SelectedOption, warningDTO, objectToValidate);
                returnFalse = false;
                warningToIgnore.WasIgnored = true;
            }
            else if (acceptsGlobal)
            {
                returnFalse = false;
            }

            // A warning that is not ignored is stored on the main DTOs like an error message.
            if (returnFalse)
            {
                warningDTO.HasBeenHandled = warningEventArgs.WarningData.HasBeenHandled;
                AddMessage(objectToValidate, warningDTO);
                // This reads the inherited enum property. In ReportWarningsNonCritical mode a
                // recorded warning does not fail validation.
                if (this.ValidationMode == ValidationMode.ReportWarningsNonCritical)
                {
                    return true;
                }
                return false;
            }
            else
            {
                // The choice is kept on every main DTO, but only when it is new, so repeated
                // answers are not stored twice. IgnoreAllWarnings also sets the owner's flag.
                if (warningEventArgs.IgnoreAllWarnings || warningEventArgs.ApplyToAllThisType)
                {
                    var mainDTOs = objectToValidate.GetMainDTOs();
                    foreach (var main in mainDTOs)
                    {
                        RemoveWarningFromErrorList(objectToValidate);
                        if (warningEventArgs.IgnoreAllWarnings)
                        {
                            main.IgnoreAllWarnings = true;
                        }
                        if (warningToIgnore == null)
                        {
                            main.IgnoreWarnings.Add(warningEventArgs.WarningData);
                        }
                    }
                    // Added to the object even when an earlier decision was replayed.
                    objectToValidate.IgnoreWarnings.Add(warningEventArgs.WarningData);
                    return true;
                }

                return true;
            }
        }

        /// <summary>
        /// Hook called with either the fresh or the replayed option. By default it does nothing.
        /// </summary>
        protected virtual void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning, T objectToValidate)
        {

        }


    }
}
