/*
 * Pairs a validation error kind with the message shown for it. The caller sets Error first and
 * then calls ConstructErrorMessage, which turns the kind and a detail string into Message. Copy
 * yields a separate object holding the same two values.
 */
namespace EvroRix
{
    public class ValidationError
    {
        GlobalDefinitions.UpdateValidationErrorEnum _error;
        string _message;

        public GlobalDefinitions.UpdateValidationErrorEnum Error { get { return _error; } set { _error = value; } }
        public string Message { get { return _message; } set { _message = value; } }

        public ValidationError()
        {
        }

        /// <summary>
        /// Both values are assigned to a new object, so later changes to the copy's Error or
        /// Message leave the original unchanged.
        /// </summary>
        public ValidationError Copy()
        {
            ValidationError err = new ValidationError()
            {
                Error = _error, Message = _message
            };
            return err;
        }

        /// <summary>
        /// Message is rebuilt from scratch on each call, so it depends only on the current Error
        /// and this argument, not on any earlier message.
        /// </summary>
        public void ConstructErrorMessage(string message)
        {
            _message = string.Empty;
            // Most kinds put a fixed prefix before the detail: MissingValue with "Cost" gives
            // "Missing value in new data: Cost". NoFullNonSameNumericColumns ignores the detail,
            // and OutOfTruePlanningRange uses it unchanged. None, DuplicatedName and any kind not
            // listed leave Message empty.
            switch (_error)
            {
                case GlobalDefinitions.UpdateValidationErrorEnum.None:
                    _message = string.Empty;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.InvalidDataType:
                    _message = "Invalid data type: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.MissingValue:
                    _message = "Missing value in new data: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.MissingSelectedColumn:
                    _message = "The original finding was based on a column that is missing in the new data: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.MissingColumnInFilterCondition:
                    _message = "One of the filter conditions was based on the column that is missing in the new data: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.MissingDependentVariable:
                    _message = "The equation was using a column as dependent variable that is missing in the new data: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.MissingIndependentVariables:
                    _message = "The equation was using a column as independent variable that is missing in the new data: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.NotAllFullNonSameNumericColumn:
                    _message = "This column is not a column with full numeric values: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.NoFullNonSameNumericColumns:
                    _message = "No full numeric columns exists with the filter conditions on the new data.";
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.NotEnoughRows:
                    _message = "The filter condition on new data doesn't generate enough rows of data for the original finding: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.NotEnoughRowsForMultiCurve:
                    _message = "The number of rows needs to be 2 greater than the number of independent variables being used for analysis: " + message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.HasInvalidFindingContent:
                    // Here the detail is quoted inside the sentence: "X" gives The finding data
                    // "X" is invalid.
                    _message = "The finding data \"" + message + "\" is invalid.";
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.OutOfTruePlanningRange:
                    _message = message;
                    break;
                case GlobalDefinitions.UpdateValidationErrorEnum.DuplicatedName:
                    break;
            }
        }
    }
}
