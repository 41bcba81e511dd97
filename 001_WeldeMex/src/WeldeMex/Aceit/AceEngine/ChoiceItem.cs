/*
 * Holds a fixed token and description pair that is built either from managed strings or from
 * null-terminated signed-byte strings.
 */
using System;
using System.Runtime.CompilerServices;
using WeldeMex.Aceit.Librarian;
using WeldeMex.Aceit.Licenser;
using WeldeMex.Aceit.AceEngine;
using WeldeMex.Aceit.Workspace;
using WeldeMex.Aceit.AcesFile;

namespace WeldeMex.Aceit.AceEngine
{
    public class ChoiceItem
    {
        public ChoiceItem(string Token, string Desc)
        {
            mToken = Token;
            mDesc = Desc;
        }

        /// <summary>
        /// Copies each null-terminated byte string into a new managed string, so the pointers need
        /// to stay valid only for this call.
        /// </summary>
        unsafe public ChoiceItem(SByte* Token, SByte* Desc)
        {
            mToken = new string(Token);
            mDesc = new string(Desc);
        }

        public string Token
        {
            get { return mToken; }
        }

        public string Desc
        {
            get { return mDesc; }
        }

        private string mToken;
        private string mDesc;
    }
}
