/*
 * Renders a span that reports the requesting browser's type and script support, and registers page
 * scripts when the control loads. The constructor hooks the load handler, which runs before
 * Render, so the __doAlert function called by the span's click attribute is already registered.
 * Each script uses a fixed key, so one page with several instances still gets each script once.
 */
namespace ScriptingControlCtrlVB {
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    
    //ScriptingControlCtrlVB illustrates how to register and use client scripts. The 
    //control is a simple span that shows an alert when you click on it (only works if the browser
    //supports javascript and it is turned on).
    
    [ DefaultProperty("Text"), ToolboxData("<{0}:ScriptingControlCtrlVB runat=server></{" +
        "0}:ScriptingControlCtrlVB>") ]
    public class ScriptingControlCtrlVB : WebControl {
        public ScriptingControlCtrlVB() {
            // Subscribing in the constructor registers the scripts on every request without any
            // wiring in the hosting page.
            this.Load += new EventHandler(this.ScriptingControlCtrlVB_Load);
        }
        
        // Render
        protected override void Render(HtmlTextWriter output) {
            //These lines are to allow the span be rendered as an onclick event. Not required
            //to register client scripts.
            output.AddAttribute("onClick", "__doAlert();");
            // The onClick attribute above is attached to this tag only because AddAttribute is
            // called before RenderBeginTag.
            output.RenderBeginTag("span");
            output.Write("Browser name = " + this.Page.Request.Browser.Type
                            + " JavaScript = " + this.Page.Request.Browser.JavaScript.ToString()
                            + " VBScript = " + this.Page.Request.Browser.VBScript.ToString()
                            + " EcmaScriptVersion = " + this.Page.Request.Browser.EcmaScriptVersion.ToString());
            output.RenderEndTag();

        }
               
        private void ScriptingControlCtrlVB_Load(object sender, System.EventArgs e) {
            //The following lines show how startup scripts and client scripts are registered.
            this.Page.RegisterStartupScript("Script1", "<script language=JavaScript> alert(\"startup script\"); </script>");
            this.Page.RegisterClientScriptBlock("ClientScript1", "<script language=\"javascript\"> function __doAlert() {alert(\"I\'ve been clicked\");} </script>");
            this.Page.RegisterClientScriptBlock("MyOnSubmitScript", "<script language=\"javascript\"> function __ChooseToSubmit() {if (window.prompt (\"Enter Y to allow submit\") == \"Y\") return true; return false; } </script>");
            // The form submits only when the prompt answer is exactly uppercase Y; cancelling the
            // prompt or any other input stops submission.
            this.Page.RegisterOnSubmitStatement("SubmitScript", "return __ChooseToSubmit();");
        }
    }
}
