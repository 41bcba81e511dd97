/*
 * Collects validation errors for an update. A result counts as valid when the list is empty, and
 * as openable when it is valid or its only error is OutOfTruePlanningRange. AddError skips an
 * entry that has the same error kind and message as one already stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvroRix
{
    public class UpdateValidation
    {
        private List<ValidationError> _validateErrors = new List<ValidationError>();

        public List<ValidationError> ValidationErrors { get { return _validateErrors; } set { _validateErrors = value; } }

        /// <summary>
        /// Joins the messages with Environment.NewLine between them and no trailing newline; for
        /// errors "A" and "B" the result is "A", a newline, then "B". With no errors it returns an
        /// empty string.
        /// </summary>
        public string GetErrorMessages()
        {
            string result = string.Empty;

            foreach (ValidationError error in _validateErrors)
            {
                if (result.Length > 0)
                    result += Environment.NewLine;

                result += error.Message;
            }

            return result;
        }

        public UpdateValidation()
        {
            Clear();
        }

        public bool IsValid()
        {
            if (_validateErrors.Count == 0)
                return true;

            return false;
        }

        public bool IsOpenable()
        {
            if (IsValid())
                return true;

            // A single OutOfTruePlanningRange error still allows opening; any second error, or any
            // other kind of error, does not.
            if (_validateErrors.Count == 1 &&  _validateErrors[0].Error == GlobalDefinitions.UpdateValidationErrorEnum.OutOfTruePlanningRange)
                return true;

            return false;
        }

        /// <summary>
        /// Clears first, so a null source leaves this instance with no errors; otherwise each
        /// source error is added as its own Copy().
        /// </summary>
        public void Copy(UpdateValidation updateValidation)
        {
            Clear();

            if (updateValidation == null)
                return;

            foreach (ValidationError error in updateValidation.ValidationErrors)
            {
                _validateErrors.Add(error.Copy());
            }
        }

        public void Clear()
        {
            _validateErrors.Clear();
        }

        public void AddError(GlobalDefinitions.UpdateValidationErrorEnum error, string message)
        {
            // Don't add duplicates!
            var foundError = _validateErrors.AsEnumerable().FirstOrDefault(x => x.Error == error && x.Message == message);
            if (foundError != null)
                return;

            ValidationError validateError = new ValidationError();
            validateError.Error = error;
            validateError.ConstructErrorMessage(message);

            _validateErrors.Add(validateError);
        }
    }
}
