/*
 * Makes an action dictionary whose base receives the name JavaScript, and exposes its JS entry as
 * a string that reads back empty when the entry is absent or is not a PdfString.
 */
namespace RTE.Converters.Pdf {
    internal class JavaScriptAction : PdfAction {
        public JavaScriptAction() : base("JavaScript") { }

        public string Script {
            get {
                PdfString script = this["JS"] as PdfString;
                if(script != null)
                    return script.Value;
                else
                    return string.Empty;
            }
            set {
                this["JS"] = new PdfString(value);
            }
        }
    }
}
