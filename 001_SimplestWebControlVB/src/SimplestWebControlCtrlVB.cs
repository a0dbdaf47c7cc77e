/*
 * Holds a text value and renders it inside a span whose inline colour style is taken from the
 * control's foreground colour.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace SimplestWebControlVB
{
    [ToolboxData("<{0}:SimplestWebControlCtrlVB runat=server></{0}:SimplestWebControlCtrlVB>")]
    [DefaultProperty("Text")]
    public class SimplestWebControlCtrlVB : WebControl
    {
        private string _text;

        public SimplestWebControlCtrlVB()
        {
        }

        [DefaultValue("")]
        [Category("Appearance")]
        [Bindable(true)]
        public string Text
        {
            get { return _text; }
            set { _text = value; }
        }

        protected override void Render(HtmlTextWriter output)
        {
            // The colour goes out by its HTML name or hex value, so a ForeColor of Red gives a style
            // of color:Red on the span; an unset ForeColor gives no colour style.
            if (!this.ForeColor.IsEmpty)
                output.AddStyleAttribute(HtmlTextWriterStyle.Color, ColorTranslator.ToHtml(this.ForeColor));
            // RenderBeginTag must follow AddStyleAttribute, because it consumes the attributes
            // queued so far.
            output.RenderBeginTag(HtmlTextWriterTag.Span);
            output.Write(this.Text);
            output.RenderEndTag();
        }
    }
}
