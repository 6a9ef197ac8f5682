/*
 * Supplies design-time markup by casting the designed component to Editor and returning its
 * GetDesignTimeHtmlInternal result.
 */
using System.Web.UI.Design;

namespace RTE.Design
{
    public class RichTextEditorDesigner : ControlDesigner
    {
        public Editor Editor { get { return (Editor)Component; } }

        public override string  GetDesignTimeHtml()
        {
            return Editor.GetDesignTimeHtmlInternal();
        }
    }
}
