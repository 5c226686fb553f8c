// Stand-in for Spring.NET (Spring.Core): Spring.Validation, the validator framework: validators and
// validator groups with conditions, actions run on the result, error messages collected per
// provider, and references to validators defined elsewhere in the configuration.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Spring.Context;
using Spring.Expressions;
using Spring.Objects.Factory;

namespace Spring.Validation
{
    public partial interface IValidator
    {
        bool Validate(object validationContext, IValidationErrors errors);
        bool Validate(object validationContext, IDictionary contextParams, IValidationErrors errors);
    }

    /// <summary>Error messages collected by validation, listed per provider (a name such as "errorList").</summary>
    public partial interface IValidationErrors
    {
        bool IsEmpty { get; }
        IList<string> Providers { get; }
        void AddError(string provider, ErrorMessage message);
        void MergeErrors(ValidationErrors errorsToMerge);
        IList<ErrorMessage> GetErrors(string provider);
        IList<string> GetResolvedErrors(string provider, IMessageSource messageSource);
    }

    [Serializable]
    public partial class ValidationErrors : IValidationErrors
    {
        private readonly Dictionary<string, List<ErrorMessage>> _errors = new Dictionary<string, List<ErrorMessage>>();
        private readonly List<string> _providers = new List<string>();

        public bool IsEmpty => _errors.Values.All(list => list.Count == 0);

        public IList<string> Providers => _providers.AsReadOnly();

        public void AddError(string provider, ErrorMessage message)
        {
            if (provider == null) throw new ArgumentNullException(nameof(provider));
            if (message == null) throw new ArgumentNullException(nameof(message));
            if (!_errors.TryGetValue(provider, out List<ErrorMessage> list))
            {
                list = new List<ErrorMessage>();
                _errors[provider] = list;
                _providers.Add(provider);
            }
            list.Add(message);
        }

        public void MergeErrors(ValidationErrors errorsToMerge)
        {
            if (errorsToMerge == null) return;
            foreach (string provider in errorsToMerge._providers)
            {
                foreach (ErrorMessage message in errorsToMerge._errors[provider]) AddError(provider, message);
            }
        }

        /// <summary>The messages of the provider, in the order added; an empty list when there are none.</summary>
        public IList<ErrorMessage> GetErrors(string provider)
        {
            return _errors.TryGetValue(provider, out List<ErrorMessage> list) ? list.AsReadOnly() : (IList<ErrorMessage>)new List<ErrorMessage>();
        }

        public IList<string> GetResolvedErrors(string provider, IMessageSource messageSource)
            => GetErrors(provider).Select(e => e.GetMessage(messageSource)).ToList();
    }

    /// <summary>An error: a message id and the arguments of its text.</summary>
    [Serializable]
    public partial class ErrorMessage
    {
        public ErrorMessage() { }

        public ErrorMessage(string id, params object[] parameters)
        {
            Id = id;
            Parameters = parameters;
        }

        public string Id { get; set; }
        public object[] Parameters { get; set; }

        /// <summary>The message text of the id, formatted with the parameters.</summary>
        public virtual string GetMessage(IMessageSource messageSource)
        {
            return messageSource.GetMessage(Id, Parameters ?? new object[0]);
        }

        public override bool Equals(object obj)
        {
            return obj is ErrorMessage other && GetType() == other.GetType() && Id == other.Id
                   && (Parameters ?? new object[0]).SequenceEqual(other.Parameters ?? new object[0]);
        }

        public override int GetHashCode() => Id?.GetHashCode() ?? 0;

        public override string ToString() => Id;
    }

    [Serializable]
    public partial class ValidationException : ApplicationException
    {
        public ValidationException() { }
        public ValidationException(string message) : base(message) { }
        public ValidationException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    /// <summary>Runs after a validator with its result, e.g. to add an error message.</summary>
    public partial interface IValidationAction
    {
        void Execute(bool isValid, object validationContext, IDictionary contextParams, IValidationErrors errors);
    }

    /// <summary>
    /// Base of validators: When (a condition on the context) decides whether the validator runs,
    /// Test (an expression on the context) picks what is validated, and the Actions run with the
    /// result.
    /// </summary>
    public abstract partial class BaseValidator : IValidator
    {
        private IList<IValidationAction> _actions = new List<IValidationAction>();

        protected BaseValidator() { }

        protected BaseValidator(string test, string when)
        {
            if (test != null) Test = Expression.Parse(test);
            if (when != null) When = Expression.Parse(when);
        }

        public IExpression Test { get; set; }
        public IExpression When { get; set; }

        public IList<IValidationAction> Actions
        {
            get => _actions;
            set => _actions = value ?? new List<IValidationAction>();
        }

        public bool Validate(object validationContext, IValidationErrors errors) => Validate(validationContext, null, errors);

        public abstract bool Validate(object validationContext, IDictionary contextParams, IValidationErrors errors);

        protected bool EvaluateWhen(object rootContext, IDictionary contextParams)
        {
            return When == null || OperatorNode.ToBool(When.GetValue(rootContext, contextParams));
        }

        protected object EvaluateTest(object rootContext, IDictionary contextParams)
        {
            return Test == null ? rootContext : Test.GetValue(rootContext, contextParams);
        }

        protected void ProcessActions(bool isValid, object validationContext, IDictionary contextParams, IValidationErrors errors)
        {
            foreach (IValidationAction action in _actions.ToArray())
            {
                action.Execute(isValid, validationContext, contextParams, errors);
            }
        }
    }

    /// <summary>A validator whose rule is one check of the value that Test selects.</summary>
    public abstract partial class BaseSimpleValidator : BaseValidator
    {
        protected BaseSimpleValidator() { }
        protected BaseSimpleValidator(string test, string when) : base(test, when) { }

        public override bool Validate(object validationContext, IDictionary contextParams, IValidationErrors errors)
        {
            if (!EvaluateWhen(validationContext, contextParams)) return true;
            bool valid = Validate(EvaluateTest(validationContext, contextParams));
            ProcessActions(valid, validationContext, contextParams, errors);
            return valid;
        }

        /// <summary>The check itself.</summary>
        protected abstract bool Validate(object objectToValidate);
    }

    /// <summary>Base of groups of validators; the group's own actions run with the group's result.</summary>
    public abstract partial class BaseValidatorGroup : BaseValidator
    {
        private IList<IValidator> _validators = new List<IValidator>();

        protected BaseValidatorGroup() { }
        protected BaseValidatorGroup(string when) : base(null, when) { }

        public IList<IValidator> Validators
        {
            get => _validators;
            set => _validators = value ?? new List<IValidator>();
        }

        /// <summary>Stop at the first validator that fails.</summary>
        public bool FastValidate { get; set; }

        public override bool Validate(object validationContext, IDictionary contextParams, IValidationErrors errors)
        {
            if (!EvaluateWhen(validationContext, contextParams)) return true;
            object context = EvaluateTest(validationContext, contextParams);
            bool valid = ValidateGroup(contextParams, errors, context);
            ProcessActions(valid, context, contextParams, errors);
            return valid;
        }

        protected abstract bool ValidateGroup(IDictionary contextParams, IValidationErrors errors, object validationContext);
    }

    /// <summary>Valid when every validator of the group is valid.</summary>
    public partial class ValidatorGroup : BaseValidatorGroup
    {
        public ValidatorGroup() { }
        public ValidatorGroup(string when) : base(when) { }

        protected override bool ValidateGroup(IDictionary contextParams, IValidationErrors errors, object validationContext)
        {
            bool valid = true;
            foreach (IValidator validator in Validators)
            {
                valid = validator.Validate(validationContext, contextParams, errors) && valid;
                if (!valid && FastValidate) break;
            }
            return valid;
        }
    }

    /// <summary>A validator defined elsewhere, looked up by name when it runs.</summary>
    public partial class ValidatorReference : IValidator, IObjectFactoryAware
    {
        public ValidatorReference() { }
        public ValidatorReference(string name) { Name = name; }

        public string Name { get; set; }
        public IExpression Context { get; set; }
        public IExpression When { get; set; }
        public IObjectFactory ObjectFactory { private get; set; }

        public bool Validate(object validationContext, IValidationErrors errors) => Validate(validationContext, null, errors);

        public bool Validate(object validationContext, IDictionary contextParams, IValidationErrors errors)
        {
            if (When != null && !OperatorNode.ToBool(When.GetValue(validationContext, contextParams))) return true;
            object context = Context == null ? validationContext : Context.GetValue(validationContext, contextParams);
            var validator = (IValidator)ObjectFactory.GetObject(Name);
            return validator.Validate(context, contextParams, errors);
        }
    }
}

namespace Spring.Validation.Actions
{
    using Spring.Validation;

    /// <summary>
    /// Adds an error message to each of its providers when the validator failed. The message
    /// parameters are expressions evaluated against the validated object.
    /// </summary>
    public partial class ErrorMessageAction : IValidationAction
    {
        public ErrorMessageAction(string messageId, params string[] providers)
        {
            // A message id of only whitespace passes this check in the stub, while Spring.NET's
            // ErrorMessageAction checks the id with AssertUtils.ArgumentHasText and rejects it.
            if (string.IsNullOrEmpty(messageId)) throw new ArgumentException("A message id is required.", nameof(messageId));
            if (providers == null || providers.Length == 0) throw new ArgumentException("At least one provider is required.", nameof(providers));
            MessageId = messageId;
            Providers = providers;
        }

        public string MessageId { get; }
        public string[] Providers { get; }
        public IExpression[] Parameters { get; set; }
        public IExpression When { get; set; }

        public void Execute(bool isValid, object validationContext, IDictionary contextParams, IValidationErrors errors)
        {
            if (When != null && !OperatorNode.ToBool(When.GetValue(validationContext, contextParams))) return;
            if (isValid) OnValid(validationContext, contextParams, errors);
            else OnInvalid(validationContext, contextParams, errors);
        }

        protected virtual void OnValid(object validationContext, IDictionary contextParams, IValidationErrors errors) { }

        protected virtual void OnInvalid(object validationContext, IDictionary contextParams, IValidationErrors errors)
        {
            ErrorMessage message = CreateErrorMessage(validationContext, contextParams);
            foreach (string provider in Providers) errors.AddError(provider, message);
        }

        protected virtual ErrorMessage CreateErrorMessage(object validationContext, IDictionary contextParams)
        {
            return new ErrorMessage(MessageId, ResolveArguments(validationContext, contextParams));
        }

        /// <summary>The values of the parameter expressions against the validated object.</summary>
        protected object[] ResolveArguments(object validationContext, IDictionary contextParams)
        {
            if (Parameters == null) return new object[0];
            return Parameters.Select(p => p.GetValue(validationContext, contextParams)).ToArray();
        }
    }
}
