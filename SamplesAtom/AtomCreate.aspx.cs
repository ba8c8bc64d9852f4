/*
 * Builds a one-entry Atom feed in either the 0.3 or the 1.0 format from form fields and stores it
 * in session state. On the first request only, Page_Load fills default field values and the
 * version list and attaches client script to the list, the save button and the error link.
 * btnSave_Click picks saveAtom03 or saveAtom10 by the list's selected text and then registers a
 * startup script. Each save method loads the licence, prefixes URL fields, parses dates and
 * assembles feed and entry objects, then puts the feed in Session["AtomFeed"]. On failure it
 * clears that key and shows the error instead of the result links.
 */
using System;
using System.Data;
using System.Web;
using System.Reflection;
using System.Resources;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Web20Tools.Feed;
using Web20Tools.Feed.Atom;
using Web20Tools;
using Web20Tools.ExceptionFramework;

namespace Samples.Atom
{
    /// <summary>
    /// Atom Feed and Atom Entry objects are demonstrated on this page
    /// </summary>
    public class AtomCreate : Page
    {
        protected HtmlForm Form1;
        protected Label lblCreated;
        protected HyperLink hlOpenXMLtop;
        protected DropDownList ddlVersions;
        protected TextBox txtFeedTitle;
        protected TextBox txtFeedLinkHref;
        protected Label lblFeedModify;
        protected TextBox txtFeedModified;
        protected TextBox txtFeedAuthorName;
        protected TextBox txtFeedId;
        protected TextBox txtEntryTitle;
        protected TextBox txtEntryLinkHref;
        protected Label lblEntryId;
        protected Label lblColon;
        protected TextBox txtEntryId;
        protected Label lblEntryModify;
        protected TextBox txtEntryModified;
        protected Label lblEntryIssue;
        protected TextBox txtEntryIssued;
        protected TextBox txtEntrySummary;
        protected Button btnSave;
        protected Label lblMsg;
        protected Label lblCreatedBottom;
        protected HyperLink hlOpenXML;
        protected HyperLink hlViewError;
        protected Label lblError;
        protected Button btnModified03;

        /// <summary>
        /// Looks up display text and default field values by key on each call; a key missing from
        /// the resources gives null rather than an exception.
        /// </summary>
        private ResourceManager stringManager = new ResourceManager("Samples.SamplesResource", Assembly.GetExecutingAssembly());

        protected void Page_Load(object sender, EventArgs e)
        {
            // First request only, so a postback keeps the user's edits in the text boxes and does
            // not add the version items a second time.
            if (!IsPostBack)
            {

                this.ddlVersions.Attributes.Add("OnChange", "clearLables(); return showVersionDiv();");
                loadDefaultValues();
                
                // Filled after the defaults; with no explicit selection the first item added, Atom
                // 0.3, is the one initially selected.
                this.fillVersions();
                this.btnSave.Attributes.Add("OnClick", "return clearLables();");
                this.hlViewError.Attributes.Add("OnClick", "return ShowError();");

                

                    // Runs showVersionDiv once the page has loaded in the browser. btnSave_Click
                    // registers its own script under the same type and key, but only on postbacks,
                    // where this block is skipped, so each request registers at most one of them.
                    Page.ClientScript.RegisterStartupScript(Type.GetType("System.String"), "Start", "<script language=JavaScript>showVersionDiv();</script>");
                }            
        }

         /// <summary>
         /// Fills the form with sample values; the feed Id and the entry Id reuse the same resource
         /// string as the feed link. The date boxes get fixed text that the save methods later
         /// parse with the server's current culture.
         /// </summary>
         private void loadDefaultValues()
        {
            txtFeedTitle.Text = stringManager.GetString("strFeedTitle");
            txtFeedLinkHref.Text = stringManager.GetString("strFeedLink");
            txtFeedModified.Text = "08/01/2006";
            txtFeedAuthorName.Text = stringManager.GetString("strAuthor");
            txtFeedId.Text = stringManager.GetString("strFeedLink");
            txtEntryTitle.Text = stringManager.GetString("strEntryTitle");
            txtEntryLinkHref.Text = "http://www.feedtools.example/Products/Atom_Library/Features.aspx";
            txtEntryModified.Text = "08/01/2006";
            txtEntryIssued.Text = "08/01/2006";
            txtEntryId.Text = stringManager.GetString("strFeedLink");
            txtEntrySummary.Text = stringManager.GetString("strContent");
        }
       
        #region Web Form Designer generated code
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }
		
        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {

        }
        #endregion

        /// <summary>
        /// The item text is also the selector in btnSave_Click, which compares it to "Atom 0.3", so
        /// renaming an item here means changing that comparison too.
        /// </summary>
        private void fillVersions()
        {
            this.ddlVersions.Items.Add("Atom 0.3");
            this.ddlVersions.Items.Add("Atom 1.0");
        }
        
        protected void btnSave_Click(object sender, EventArgs e)
        {
            // Exact text match; any other selection goes to saveAtom10.
            if(this.ddlVersions.SelectedItem.Text == "Atom 0.3") 
            {
                this.saveAtom03();
            }
            else
            {
                this.saveAtom10();
            }
            // Registered after either save, whether it worked or not, because the save methods
            // catch their own exceptions instead of letting them out.
            Page.ClientScript.RegisterStartupScript(Type.GetType("System.String"), "Start", "<script language=JavaScript>showVersion();</script>");
        }

        /// <summary>
        /// Builds an Atom 0.3 feed with a title, one link, an Id, a modified date and a single
        /// Author, plus one entry with a title, link, modified date and issued date. All steps run
        /// inside one try, so the first failing step stops the rest and nothing is stored in
        /// session.
        /// </summary>
        private void saveAtom03()
        {
            try
            {
                // Checked first, so a licence problem stops the method before any field is read or
                // rewritten.
                License.LoadLicense();
                AtomFeed03 atomFeed = new AtomFeed03();
                AtomEntry03 atomEntry = new AtomEntry03();
                AtomContentConstruct atomContentConstruct = new AtomContentConstruct("title", txtFeedTitle.Text);
                atomFeed.Title = atomContentConstruct;
                AtomLink atomLink = new AtomLink();
                if (!txtFeedLinkHref.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtFeedLinkHref.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtFeedLinkHref.Text = "http://" + txtFeedLinkHref.Text;
                atomLink.HRef = new FeedUri(txtFeedLinkHref.Text);
                atomFeed.Links.Add(atomLink);
                if (!txtFeedId.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtFeedId.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtFeedId.Text = "http://" + txtFeedId.Text;
                atomFeed.Id = new FeedUri(txtFeedId.Text);
                AtomDateConstruct modified03 = new AtomDateConstruct();
                // Parsed with the server's current culture, so the same text can mean different
                // days: 03/04 followed by a year is 4 March under en-US but 3 April under en-GB.
                // Text that cannot be parsed throws FormatException, which the general handler
                // catches.
                modified03.DateTime = Convert.ToDateTime(txtFeedModified.Text, System.Globalization.CultureInfo.CurrentCulture);
                atomFeed.Modified = modified03;
                AtomPersonConstruct author = new AtomPersonConstruct();
                author.Name = txtFeedAuthorName.Text;
                atomFeed.Author = author;
                AtomContentConstruct atomEntryContentConstruct = new AtomContentConstruct("title", txtEntryTitle.Text);
                atomEntry.Title = atomEntryContentConstruct;
                AtomLink atomEntryLink = new AtomLink();
                if (!txtEntryLinkHref.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtEntryLinkHref.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtEntryLinkHref.Text = "http://" + txtEntryLinkHref.Text;
                atomEntryLink.HRef = new FeedUri(txtEntryLinkHref.Text);
                atomEntry.Links.Add(atomEntryLink);
                AtomDateConstruct modified = new AtomDateConstruct();
                modified.DateTime = Convert.ToDateTime(txtEntryModified.Text, System.Globalization.CultureInfo.CurrentCulture);
                atomEntry.Modified = modified;
                AtomDateConstruct issued = new AtomDateConstruct("issued", Convert.ToDateTime(txtEntryIssued.Text, System.Globalization.CultureInfo.CurrentCulture));
                atomEntry.Issued = issued;
                atomFeed.Entries.Add(atomEntry);
                // Session.Add overwrites any feed stored by an earlier save under the same key, so
                // only the latest feed is kept for the session.
                Session.Add("AtomFeed", atomFeed);
                // Success path: shows the created message and the two links that open
                // AtomShowFeed.aspx in a new window, and blanks any error output left by an
                // earlier failed save.
                lblCreated.Text = stringManager.GetString("strCreated");
                lblCreatedBottom.Text = stringManager.GetString("strCreated");
                hlOpenXML.Text = stringManager.GetString("strClick");
                hlOpenXMLtop.Text = stringManager.GetString("strClick");
                hlOpenXML.NavigateUrl = "AtomShowFeed.aspx";
                hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx";
                hlOpenXML.Target = "_blank";
                hlOpenXMLtop.Target = "_blank";
                lblMsg.Text = stringManager.GetString("strBlank");
                hlViewError.Text = stringManager.GetString("strBlank");
                hlViewError.NavigateUrl = stringManager.GetString("strBlank");
                lblError.Text = stringManager.GetString("strBlank");
            }
            catch (InvalidLicenseException ex)
            {
                lblMsg.Text = stringManager.GetString("strLicenseException");
                lblCreated.Text = stringManager.GetString("strBlank");
                lblCreatedBottom.Text = stringManager.GetString("strBlank");
                hlOpenXML.Text = stringManager.GetString("strBlank");
                hlOpenXMLtop.Text = stringManager.GetString("strBlank");
                Session["AtomFeed"] = null;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = ex.Message;
            }
            catch (InvalidLicenseInfoException ex)
            {
                lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo");
                lblCreated.Text = stringManager.GetString("strBlank");
                lblCreatedBottom.Text = stringManager.GetString("strBlank");
                hlOpenXML.Text = stringManager.GetString("strBlank");
                hlOpenXMLtop.Text = stringManager.GetString("strBlank");
                Session["AtomFeed"] = null;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = ex.Message;
            }
            catch (Exception ex)
            {
                lblCreated.Text = stringManager.GetString("strBlank");
                lblCreatedBottom.Text = stringManager.GetString("strBlank");
                hlOpenXML.Text = stringManager.GetString("strBlank");
                hlOpenXMLtop.Text = stringManager.GetString("strBlank");
                lblMsg.Text = stringManager.GetString("strErrorCreating");
                Session["AtomFeed"] = null;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = ex.Message;
            }
        }

        /// <summary>
        /// Builds an Atom 1.0 feed. Compared with saveAtom03, it sets Updated instead of Modified,
        /// adds the author to an Authors collection and also gives the entry an Id and a Summary,
        /// with no issued date. Licence checking, URL prefixing, date parsing and error handling
        /// follow the same pattern.
        /// </summary>
        private void saveAtom10()
        {
            try
            {
                License.LoadLicense();
                AtomFeed10 atomFeed = new AtomFeed10();
                AtomEntry10 atomEntry = new AtomEntry10();
                AtomContentConstruct atomContentConstruct = new AtomContentConstruct("title", txtFeedTitle.Text);
                atomFeed.Title = atomContentConstruct;
                if (!txtFeedId.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtFeedId.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtFeedId.Text = "http://" + txtFeedId.Text;
                atomFeed.Id = new FeedUri(txtFeedId.Text);
                AtomLink atomFeedLink = new AtomLink();
                if (!txtFeedLinkHref.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtFeedLinkHref.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtFeedLinkHref.Text = "http://" + txtFeedLinkHref.Text;
                atomFeedLink.HRef = new FeedUri(txtFeedLinkHref.Text);
                atomFeed.Links.Add(atomFeedLink);
                // The feed's modified text box supplies the 1.0 updated date, parsed with the
                // current culture as in saveAtom03.
                AtomDateConstruct updated = new AtomDateConstruct("updated", Convert.ToDateTime(txtFeedModified.Text, System.Globalization.CultureInfo.CurrentCulture));
                atomFeed.Updated = updated;
                AtomPersonConstruct author = new AtomPersonConstruct();
                author.Name = txtFeedAuthorName.Text;
                atomFeed.Authors.Add(author);
                AtomContentConstruct atomEntryContentConstruct = new AtomContentConstruct("title", txtEntryTitle.Text);
                atomEntry.Title = atomEntryContentConstruct;
                AtomLink atomEntryLink = new AtomLink();
                if (!txtEntryLinkHref.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtEntryLinkHref.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtEntryLinkHref.Text = "http://" + txtEntryLinkHref.Text;
                atomEntryLink.HRef = new FeedUri(txtEntryLinkHref.Text);
                atomEntry.Links.Add(atomEntryLink);
                AtomDateConstruct modified = new AtomDateConstruct("updated", Convert.ToDateTime(txtEntryModified.Text, System.Globalization.CultureInfo.CurrentCulture));
                atomEntry.Updated = modified;
                // The entry Id gets the same scheme prefixing as the link fields before it is
                // turned into a FeedUri.
                if (!txtEntryId.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtEntryId.Text.ToUpper().StartsWith("https://".ToUpper()))
                    txtEntryId.Text = "http://" + txtEntryId.Text;
                atomEntry.Id = new FeedUri(txtEntryId.Text);
                atomFeed.Entries.Add(atomEntry);
                AtomContentConstruct atomEntrySummary = new AtomContentConstruct("summary", txtEntrySummary.Text);
                atomEntry.Summary = atomEntrySummary;
                // Same key as saveAtom03, so saving in one version after the other replaces the
                // stored feed with the newer format.
                Session.Add("AtomFeed", atomFeed);
                lblCreated.Text = stringManager.GetString("strCreated");
                lblCreatedBottom.Text = stringManager.GetString("strCreated");
                hlOpenXML.Text = stringManager.GetString("strClick");
                hlOpenXMLtop.Text = stringManager.GetString("strClick");
                hlOpenXML.NavigateUrl = "AtomShowFeed.aspx";
                hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx";
                hlOpenXML.Target = "_blank";
                hlOpenXMLtop.Target = "_blank";
                lblMsg.Text = stringManager.GetString("strBlank");
                hlViewError.Text = stringManager.GetString("strBlank");
                hlViewError.NavigateUrl = stringManager.GetString("strBlank");
                lblError.Text = stringManager.GetString("strBlank");
            }
            catch (InvalidLicenseException ex)
            {
                lblMsg.Text = stringManager.GetString("strLicenseException");
                lblCreated.Text = stringManager.GetString("strBlank");
                lblCreatedBottom.Text = stringManager.GetString("strBlank");
                hlOpenXML.Text = stringManager.GetString("strBlank");
                hlOpenXMLtop.Text = stringManager.GetString("strBlank");
                Session["AtomFeed"] = null;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = ex.Message;
            }
            catch (InvalidLicenseInfoException ex)
            {
                lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo");
                lblCreated.Text = stringManager.GetString("strBlank");
                lblCreatedBottom.Text = stringManager.GetString("strBlank");
                hlOpenXML.Text = stringManager.GetString("strBlank");
                hlOpenXMLtop.Text = stringManager.GetString("strBlank");
                Session["AtomFeed"] = null;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = ex.Message;
            }
            catch (Exception ex)
            {
                lblCreated.Text = stringManager.GetString("strBlank");
                lblCreatedBottom.Text = stringManager.GetString("strBlank");
                hlOpenXML.Text = stringManager.GetString("strBlank");
                hlOpenXMLtop.Text = stringManager.GetString("strBlank");
                lblMsg.Text = stringManager.GetString("strErrorCreating");
                Session["AtomFeed"] = null;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = ex.Message;
            }
        }
    }
}
