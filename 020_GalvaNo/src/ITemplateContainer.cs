using TPDotNetDll.Templates;

namespace GalvaNo
{
    /// <summary>
    /// A screen that lists templates, so the detail view can step to the next or previous one.
    /// </summary>
    public interface ITemplateContainer
    {
        Template GetNextTemplate(Template currTemplate);
        Template GetPreviousTemplate(Template currTemplate);
        bool HasNextTemplate(Template currTemplate);
        bool HasPreviousTemplate(Template currTemplate);
    }
}
