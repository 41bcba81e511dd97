/*
 * Holds the string helpers used by the connection and registry methods: cutting input at an
 * embedded '\0' and checking that required values are non-blank. Every Validate method reduces to
 * IsValidString and throws a plain Exception naming the field when it fails.
 */
namespace CMTool 
{
    using System;
    public partial class CMTool
    {
         /// <summary>
         /// A null input stays null, so a later Validate call still rejects it. For example,
         /// "Prod\0\0" becomes "Prod".
         /// </summary>
         private string RemoveEndNull(string paraStr)
        {
            if (null == paraStr)
            {
                return null;
            }
            char endChar = '\0';
            int index = paraStr.IndexOf(endChar);
            // Any '\0' cuts; a string starting with '\0' gives an empty string.
            if (index >= 0)
            {
                return paraStr.Substring(0, index);
            }
            else
            {
                return paraStr;
            }
        }
        
        /// <summary>
        /// All five validators share this shape and differ only in the field named in the message.
        /// </summary>
        private void ValidateConnectionName(string connectionName)
        {
            if (false == IsValidString(connectionName))
                throw new Exception("ConnectionName is illegal or blank.");
        }
        private void ValidateDBName(string dbName)
        {
            if (false == IsValidString(dbName))
                throw new Exception("DatabaseName is illegal or blank.");
        }
        private void ValidateInstanceName(string instanceName)
        {
            if (false == IsValidString(instanceName))
                throw new Exception("InstanceName is illegal or blank.");
        }
        private void ValidateUserName(string userName)
        {
            if (false == IsValidString(userName) )
                throw new Exception("UserName is illegal or blank.");
        }
        private void ValidatePassword(string password)
        {
            if (false == IsValidString(password))
                throw new Exception("Password is illegal or blank.");
        }

        /// <summary>
        /// A string is valid only if it is non-null and has at least one non-whitespace character:
        /// "", "   " and null all fail, while " a " passes untrimmed.
        /// </summary>
        private bool IsValidString(string str)
        {
            bool isValid = true;
            if(true == String.IsNullOrEmpty(str))
            {
                isValid = false;
            }
            else if(0 == str.Trim().Length)
            {
                isValid = false;
            }
            return isValid;
        }
    }
}
