namespace WeldeMex.Aceit.Util.Wpf.SyntaxColoring
{
    /// <summary>
    /// The kind of a CodeToken. The lexers that derive from SyntaxLexerBase name their kinds; the
    /// suite's own code names none.
    /// </summary>
    public enum CodeTokenType
    {
    }
}
