/*
 * Derived lexers fill the shared token list in Tokenize; callers read it through Tokens as a
 * read-only view.
 */
using System;
using System.Collections.Generic;
namespace WeldeMex.Aceit.Util.Wpf.SyntaxColoring
{
    public abstract class SyntaxLexerBase
    {
        protected List<CodeToken> _Tokens;
        public IEnumerable<CodeToken> Tokens => _Tokens.AsReadOnly();
        public SyntaxLexerBase()
        {
            _Tokens = new List<CodeToken>();
        }
        public abstract void Tokenize(String text, Int32 caretPosition);
        public abstract Boolean UpdateCaret(Int32 caretPosition);


    }
}
