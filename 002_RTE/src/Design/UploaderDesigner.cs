/*
 * Produces an Uploader's design-time HTML by running its design-mode rendering into an in-memory
 * string. Any exception is returned as its text, so the designer shows the error instead of
 * failing. Both subclasses reuse this behaviour unchanged.
 */
using System.Web.UI;
using System.Web.UI.Design;
using System.ComponentModel;
using System.Security.Permissions;
using System.Web;
using System.Web.UI.WebControls;
using System;
using System.Drawing.Design;
using System.IO;
using System.ComponentModel.Design;

namespace RTE.Design
{
  internal class UploaderDesigner : ControlDesigner
  {
    public override string GetDesignTimeHtml()
    {
      try
      {
        return GetHTML();
      }
      catch (Exception exc)
      {
        return exc.ToString();
      }
    }

    protected virtual string GetHTML()
    {
      Uploader control = (Uploader)this.Component;
      StringWriter sw = new StringWriter();
      HtmlTextWriter tw = new HtmlTextWriter(sw);
      // The markup builds up in the StringWriter, whose text becomes the design-time HTML.
      control.InternalRenderDesignMode(tw);
      return sw.ToString();
    }
  }

  internal class UploadAttachmentsDesigner : UploaderDesigner
  {
  }

  internal class UploadPersistedFileDesigner : UploaderDesigner
  {
  }
}
