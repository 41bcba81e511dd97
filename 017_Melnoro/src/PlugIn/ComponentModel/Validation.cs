using System;
using System.Collections.Generic;
using System.Text;
using Melnoro.Util;

namespace Melnoro.PlugIn.ComponentModel
{
	/// <summary>
	/// Collects one message per property name; repeated failures on the same property are joined
	/// with "; ".
	/// </summary>
	public class Validation
	{
		private Dictionary<string, string> validationList;
		private ModelCenter.IModelCenter mc;

		public Validation(ModelCenter.IModelCenter mc) {
			this.mc = mc;

			validationList = new Dictionary<string, string>();
		}

		public ModelCenter.IModelCenter MC { 
			get {return mc;} 
			set {mc = value;}
		}

		public int Count
		{
			get { return validationList.Count; }
		}

		/// <summary>
		/// Returns the validation error for a property.  If no validation error exists, it returns null.
		/// </summary>
		/// <param name="propertyName">Property of the IDataErrorInfo implementing class</param>
		/// <returns>Validation error string or null</returns>
		public string this[string propertyName] 
		{
			get 
			{
				if (validationList.ContainsKey(propertyName))
				{
					return validationList[propertyName];
				}
				return null;
			}
		}

		/// <summary>
		/// Outputs the error in a string format.
		/// </summary>
		/// <returns>String output of all the error</returns>
		public override string ToString()
		{
			StringBuilder output = new StringBuilder();

			foreach (string key in validationList.Keys)
			{
				output.Append(key);
				output.Append(": ");
				output.Append(validationList[key]).AppendLine();
			}

			return output.ToString();
		}

		public void ValidateClear(string propertyName)
		{
			if(validationList.ContainsKey(propertyName))
				validationList.Remove(propertyName);
		}

		public void AddCustomValidationEror(string propertyName, string message)
		{
			AddValidationError(propertyName, message);
		}


		private void AddValidationError(string propertyName, string message) 
		{
			if (validationList.ContainsKey(propertyName))
			{
				// Skips a message already contained in the stored text, so repeated validation
				// does not stack duplicates. Because this is a substring test, a message inside a
				// longer one is also skipped.
				if (!validationList[propertyName].Contains(message))
				{
                    validationList[propertyName] += "; " + message;
				}
			}
			else
			{
				validationList.Add(propertyName, message);
			}
		}

		#region Data Validation

		/// <summary>
		/// Tests to see if the value is null or an empty string
		/// </summary>
		/// <returns>True if required validation passes</returns>
		/// <param name="propertyName">The name of the property in which to reference error twords</param>
		/// <param name="value">The text value</param>
		public bool ValidateRequired(string propertyName, string value)
		{
			if (String.IsNullOrEmpty(value))
			{
                string errorMsg = string.Format("{0} is required, please enter a valid value", propertyName);
				AddValidationError(propertyName, errorMsg);
				return false;
			}

			return true;
		}

		public bool ValidateFileExists(string propertyName, string value)
		{
			// Determine whether the file exists.
			try
			{
				// Asks the ModelCenter macro; 0 means missing. Any failure, including a result
				// that will not cast to long, is reported as a missing file.
				long fileExists = (long)MC.runMacro("FileExists " + value, Type.Missing);
				if (fileExists == 0)
				{
					string errorMsg = value + " does not exist.";
					AddValidationError(propertyName, errorMsg);
					return false;
				}
				return true;
			}
			catch (Exception)
			{
				string errorMsg = value + " does not exist.";
				AddValidationError(propertyName, errorMsg);
				return false;
			}
		}

		/// <summary>
        /// VariableExists checks whether the given variable exists in in the ModelCenter project.
        /// 
        /// UI Tip: This should not be used for equations
		/// </summary>
		/// <param name="propertyName">Name of the property to report errors too</param>
        /// <param name="value">Variable to check existense</param>
		public bool ValidateExists(string propertyName, string value)
		{
            return ValidateExists(propertyName, value, false);
		}

        /// <summary>
        /// VariableExists checks whether the given variable or an equation exist in the ModelCenter project.
        /// </summary>
        /// <param name="propertyName">Name of the property to report errors too</param>
        /// <param name="value">Variable or equation to check existense</param>
        /// <param name="allowEquation">Whether the lookup is allowed to not be an actual variable but an equation</param>
        public bool ValidateExists(string propertyName, string value, bool allowEquation)
        {
            // Equations are checked by evaluating them. Plain variables need getVariable to
            // succeed.
            if (allowEquation)
            {
                try
                {
                    MC.getValueAbsolute(value);
                }
                catch (Exception)
                {
                    AddValidationError(propertyName, UIStrings.VariableOrEquation);
                    return false;
                }
            }
            else
            {
                try
                {
                    MC.getVariable(value);
                }
                catch (Exception)
                {
                    AddValidationError(propertyName, UIStrings.ModelCenterVariableDoesNotExist);
                    return false;
                }
            }
            // variable and/or equation exist
            return true;
        }

		/// <summary>
		/// Evaluates the data types of the fromData and toData variables to see if they are compatible
		/// </summary>
		/// <param name="propertyName">Name of the property to report errors too</param>
		/// <param name="toData">Central AM variable that the external tool uses.</param>
		/// <param name="fromData">External tool variable that needs to be copied into the central AM variable.</param>
		public bool ValidateLinkIsAllowed(string propertyName, string toData, string fromData, bool stripArrays)
		{
			try
			{
				// Because of the unexpected way this answer gets returned for 
				// External Tool Variables (I3), then I need to do the extra processing to
				// get the object and the variable type.
				ModelCenter.IVariable toVar = (ModelCenter.IVariable)MC.getVariable(toData);
				ModelCenter.IVariable fromVar = (ModelCenter.IVariable)MC.getVariable(fromData);

				LANVEMEXType toType = LANVEMEXVarInfo.parseType(toVar.getType());
				LANVEMEXType fromType = LANVEMEXVarInfo.parseType(fromVar.getType());

				if (toType == fromType)
				{
					return true;
				}
				else
				{
					// There is a difference in how Arrays were being handled for different data types.
					// It was decided to not do any automatic conversion for arrays.
					if (!stripArrays)
					{
						// Unless stripArrays is set, array to scalar and scalar to array links are
						// refused here.
						if ((IsArray(toType) && !IsArray(fromType)) ||
							(!IsArray(toType) && IsArray(fromType)))
						{
							AddValidationError(propertyName, UIStrings.LinkIsNotAllowed);
							return false;
						}
					}

					// The element types are compared after this, so DOUBLE_ARRAY to INT_ARRAY is
					// judged like DOUBLE to INT.
					toType = StripArray(toType);
					fromType = StripArray(fromType);

					switch (toType)
					{
						case LANVEMEXType.DOUBLE:
						case LANVEMEXType.INT:
						case LANVEMEXType.BOOLEAN:
							// Numeric and boolean targets accept each other and string sources.
							if (fromType == LANVEMEXType.DOUBLE || fromType == LANVEMEXType.INT || fromType == LANVEMEXType.BOOLEAN || fromType == LANVEMEXType.STRING)
							{
								return true;
							}

							break;

						case LANVEMEXType.STRING:
							// When people want to turn an array of doubles into a string
							// you can do it and LANVEMEX will automatically convert them:
							//	MelnoRo_InputString[0]	my string
							//
							//	MelnoRo_Doubles[0]	3.33
							//	MelnoRo_Doubles[1]	4.43
							//	MelnoRo_Doubles[2]	2.4
							//
							//	becomes the string:
							//	[3.33 4.43 2.4]
							return true;

						case LANVEMEXType.FILE:
							// A file can equal a string or a file
							if (fromType == LANVEMEXType.STRING || fromType == LANVEMEXType.FILE)
							{
								return true;
							}
							break;

						case LANVEMEXType.NONE:
						default:
							break;
					}
					AddValidationError(propertyName, UIStrings.LinkIsNotAllowed);
					return false;
				}

			}
			catch (Exception)
			{
				// bad link cannot find variables
			}
			// Reached only when a variable lookup or type read throws.
			AddValidationError(propertyName, UIStrings.LinkIsNotAllowed);
			return false;
		}


		/// <summary>
		/// Cracks the Central AM variable and its data type and determines whether an external variable's
		/// data type is compatible.
		/// </summary>
		/// <param name="propertyName">Name of the property to report errors too</param>
		/// <param name="toData">Central AM variable that the external tool uses.</param>
		/// <param name="fromData">External tool variable that needs to be copied into the central AM variable.</param>
		public bool ValidateLinkIsAllowed(string propertyName, string toData, string fromData)
		{
			return ValidateLinkIsAllowed(propertyName, toData, fromData, false);
		}

		/// <summary>
		/// Cracks the Central AM variable and its data type and determines if an equation can be assigned to it
		/// </summary>
		/// <param name="propertyName">Name of the property to report errors too</param>
		/// <param name="toData">Central AM variable that the external tool uses.</param>
		/// <param name="eq">Central AM equation that represents the data will be copied into the central AM variable.</param>
		public bool ValidateEquationIsAllowed(string propertyName, string toData, string eq)
		{
			// determine whether the equation and variable both exists.  One way to do this
			// is to evaluate the equation, if CAD is checking the file existence with SPC:FileExists, I don't want to throw off
			// SPC as well so I will try a check for the variable first.
			try {
                // Tries the text as a variable first and falls back to evaluating it only if that
                // lookup throws.
                MC.getVariable(eq);
				return ValidateLinkIsAllowed(propertyName, toData, eq);
			}
            catch(Exception)
            {
				// if a variable doesn't exist then we will try to return a value assuming the equation is correct.  If
				// we don't get the value or it fails in some way we will stop linking.
				try
				{
					object value = MC.getValueAbsolute(eq);
					// The evaluated result is checked as text against the target's type.
					return ValidateValueTypeIsCompatible(propertyName, toData, value.ToString());
				} 
				catch(Exception)
				{
					AddValidationError(propertyName, UIStrings.EquationIsNotAllowed);
				}
			}
			
			return false;
		}


		/// <summary>
		/// Cracks the Central AM variable and its data type and determines whether a value's
		/// data type is compatible.
		/// </summary>
		/// <param name="propertyName">Name of the property to report errors too</param>
		/// <param name="variable">Central AM variable that the external tool uses.</param>
		/// <param name="value">External tool variable's value as a string.</param>
		public bool ValidateValueTypeIsCompatible(string propertyName, string variable, string value)
		{
			ModelCenter.IVariable toVar = null;
			try
			{
				toVar = (ModelCenter.IVariable)MC.getVariable(variable);
			}
			catch(Exception)
			{
				AddValidationError(propertyName, UIStrings.ValueTypeIsNotCompatible);
				return false;
			}

			string errorMsg = string.Empty;

			switch (LANVEMEXVarInfo.parseType(toVar.getType()))
			{
				case LANVEMEXType.DOUBLE:
					try
					{
						LANVEMEXUtil.ParseDouble(value);
						return true;
					}
					catch (System.Exception) { }
					break;
				case LANVEMEXType.INT:
					try
					{
						LANVEMEXUtil.ParseInt64(value);
						return true;
					}
					catch (System.Exception) { }
					break;
				case LANVEMEXType.STRING:
					// When people want to turn an array of doubles into a string
					// you can do it and LANVEMEX will automatically convert them:
					//	MelnoRo_InputString[0]	my string
					//
					//	MelnoRo_Doubles[0]	3.33
					//	MelnoRo_Doubles[1]	4.43
					//	MelnoRo_Doubles[2]	2.4
					//
					//	becomes the string:
					//	[3.33 4.43 2.4]
					return true;
				case LANVEMEXType.BOOLEAN:
					try
					{
						// A boolean target accepts numbers as well as "true"/"false".
						LANVEMEXUtil.ParseDouble(value);
						return true;
					}
					catch (System.Exception)
					{
						try
						{
							Boolean.Parse(value);
							return true;
						}
						catch (System.Exception) { }
					}
					break;
				case LANVEMEXType.FILE:
					// FILE can accept any string
					return true;
				case LANVEMEXType.NONE:
				default:
					break;
			}
			// The message names the target's raw ModelCenter type.
			errorMsg = string.Format(UIStrings.ValueTypeIsNotCompatible2, toVar.getType());
			AddValidationError(propertyName, errorMsg);
			return false;
		}

		/// <summary>
		/// Tests to see if the value text box is an equation, variable, or numeric value.
		/// If it is good, it then tests whether a valid link can be made between the toData
		/// and the evaluated value. A toData must be specified.
		/// </summary>
		/// <param name="propertyName">Name of the property to report errors too</param>
		/// <param name="toData">Central AM variable that the external tool uses.</param>
		/// <param name="value">The test string to evaluate as a valid number, variable, or equation</param>
		public bool ValidateLinkIsAllowedOrValueTypeIsCompatible(string propertyName, string toData, string value)
		{
			// is it a variable?
			try
			{
                MC.getVariable(value);
				return ValidateLinkIsAllowed(propertyName, toData, value);
			}
			catch (Exception)
			{
				// not a variable or equation that evaluates to a variable
			}

			return ValidateValueTypeIsCompatible(propertyName, toData, value);
		}

		public bool ValidateIsInput(string propertyName, string value)
		{
			bool isInput = false;

			try
			{
                // A name that is not found counts as not an input and gets the same message.
                if ((MC.getVariable(value) as ModelCenter.IVariable).isInputToModel())
				{
					isInput = true;
				}
			}
			catch (Exception)
			{
				// variable not found
				// it is allowed to have variables that arn't AM variables, i.e. used during execution of the code.
				isInput = false;
			}

			if (isInput)
			{
				return true;
			}

			AddValidationError(propertyName, UIStrings.VariableMustBeAnInput);
			return false;
		}

		public bool ValidateIsArrayOrSlice(string propertyName, string value)
		{
            try
			{
                if (MC.getVariable(value) is ModelCenter.IArray)
                {
					return true;
				}
			}
			catch (Exception)
			{
                // not an array as a variable, try as an equation
            }
            try
            {
                string ansStr = MC.getValueAbsolute(value).ToString();
                // An evaluated value counts as an array when its text is in brackets, e.g. "[1 2
                // 3]".
                if (ansStr.StartsWith("[")
                    && ansStr.EndsWith("]"))
                {
                    return true;
                }
            }
            catch (Exception)
            {
                // not an array as an equation either.
            }

			AddValidationError(propertyName, UIStrings.VariableMustBeArrayOrSlice);
			return false;
		}

		public bool ValidateEvaluatesToBooleanOrNumeric(string propertyName, string value)
		{
            object ansObj = null;
            try
            {
                ansObj = MC.getValueAbsolute(value);
            }
            catch (Exception ex)
            {
                // The evaluation error text is stored as the message.
                AddValidationError(propertyName, ex.Message);
                return false;
            }

            try
            {
                // Accepts a number first, then "true"/"false" in any case.
                LANVEMEXUtil.ParseDouble(ansObj.ToString());
            }
            catch (Exception)
            {
                try
                {
                    Boolean.Parse(ansObj.ToString());
                }
                catch (Exception)
                {
                    AddValidationError(propertyName, UIStrings.ConditionProperReturnValue + "\n" + string.Format(UIStrings.ConditionCurrentReturnValue, ansObj));
                    return false;
                }
            }
            return true;
		}

		public static LANVEMEXType StripArray(LANVEMEXType type)
		{
			string typeStr = type.ToString();
			int arrayIndex = typeStr.IndexOf("_ARRAY");
			// A name that starts with "_ARRAY" is left as is. "DOUBLE_ARRAY" becomes DOUBLE, which
			// must exist as a member of LANVEMEXType or Enum.Parse throws.
			if (arrayIndex > 0)
			{
				return (LANVEMEXType)System.Enum.Parse(typeof(LANVEMEXType), typeStr.Remove(arrayIndex));
			}
			else
			{
				return type;
			}
		}

		public static bool IsArray(LANVEMEXType type) {
			// Compared without case, so any member name ending in ARRAY counts.
			return type.ToString().EndsWith("ARRAY", System.StringComparison.OrdinalIgnoreCase);
		}
		#endregion

	}
}
