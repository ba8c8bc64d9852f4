/*
 * Looks for feeds on a site address the user enters and lists them in a grid. Page_Load only fills
 * a default address and attaches client script on the first request. The button click does the
 * work: it normalises the address, loads the licence and calls AtomFeed.Discover. On any failure
 * it hides the grid and fills lblMsg, lblError and the error link. Found feeds are copied into an
 * HTML-encoded DataTable and bound, and dgFeeds_ItemDataBound, wired up in InitializeComponent,
 * formats each data row as it is bound.
 */
using System;
using System.Data;
using System.Collections.ObjectModel;
using System.Web;
using System.Reflection;
using System.Resources;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Web20Tools;
using Web20Tools.ExceptionFramework;
using Web20Tools.Feed.Atom;
using Web20Tools.Feed.Crawler;

namespace Samples.Atom
{
    public class AtomAdvancedFeedAutoDiscovery : Page
    {
        protected HtmlForm Form1;
        protected TextBox txtSiteURL;
        protected CheckBox chkRestrict;
        protected Button btnDiscover;
        protected Label lblMsg;
        protected DataGrid dgFeeds;
        protected HyperLink hlViewError;
        protected Label lblError;

        /// <summary>
        /// Supplies every fixed message below by key from the Samples.SamplesResource resources in
        /// this assembly; only exception text and a few literals bypass it.
        /// </summary>
        private ResourceManager stringManager = new ResourceManager("Samples.SamplesResource", Assembly.GetExecutingAssembly());

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                this.dgFeeds.Visible = true;
                this.txtSiteURL.Text = "http://news.google.com";
                if (this.dgFeeds.Visible) this.btnDiscover.Attributes.Add("OnClick", "return checkForBlank();");
                this.hlViewError.Attributes.Add("OnClick", "return ShowError();");
            }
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
            this.btnDiscover.Click += new System.EventHandler(this.btnDiscover_Click);
            this.dgFeeds.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgFeeds_ItemDataBound);

        }
        #endregion

        private void btnDiscover_Click(object sender, EventArgs e)
        {
            // Stays null if anything before or inside Discover throws, so the binding block after
            // the try is skipped on every error path.
            Collection<FeedInfo> feeds = null;
            DataTable dt = new DataTable();
            dt.Locale = System.Globalization.CultureInfo.InvariantCulture;
            this.dgFeeds.DataSource = dt;
            this.lblMsg.Text = stringManager.GetString("strBlank");
            // Restriction defaults to on and is turned off only when the check box is cleared; the
            // value goes in as the last argument of Discover.
            bool isRestricted = true;
            try
            {
                // Runs before the address is touched, so a licence problem lands in its matching
                // catch block without calling Discover.
                License.LoadLicense();
                if (!(this.chkRestrict.Checked)) isRestricted = false;
                if (!this.txtSiteURL.Text.ToUpper().StartsWith("http://".ToUpper()) && !this.txtSiteURL.Text.ToUpper().StartsWith("https://".ToUpper()))
                    this.txtSiteURL.Text = "http://" + this.txtSiteURL.Text;
                // new Uri throws on text it cannot parse; that exception reaches the general
                // catch, which shows its message.
                feeds = AtomFeed.Discover(new Uri(this.txtSiteURL.Text), true, isRestricted);
                this.hlViewError.Text = stringManager.GetString("strBlank");
                this.hlViewError.NavigateUrl = stringManager.GetString("strBlank");
                this.lblError.Text = stringManager.GetString("strBlank");
                // A null result is treated as a failed discovery, unlike an empty collection,
                // which is reported further down as no feeds found.
                if (feeds == null)
                {
                    this.lblMsg.Text = stringManager.GetString("strUnable");
                    this.dgFeeds.Visible = false;
                    this.hlViewError.Text = stringManager.GetString("strViewError");
                    this.hlViewError.NavigateUrl = "#";
                    this.lblError.Text = stringManager.GetString("strUnable");
                }
            }
            catch (InvalidLicenseException ex)
            {
                this.lblMsg.Text = stringManager.GetString("strLicenseException");
                this.dgFeeds.Visible = false;
                this.hlViewError.Text = stringManager.GetString("strViewError");
                this.hlViewError.NavigateUrl = "#";
                this.lblError.Text = ex.Message;
            }
            catch (InvalidLicenseInfoException ex)
            {
                this.lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo");
                this.dgFeeds.Visible = false;
                this.hlViewError.Text = stringManager.GetString("strViewError");
                this.hlViewError.NavigateUrl = "#";
                this.lblError.Text = ex.Message;
            }
            catch (RestrictedFeatureException ex)
            {
                this.lblMsg.Text = stringManager.GetString("strRestricted");
                this.dgFeeds.Visible = false;
                this.hlViewError.Text = stringManager.GetString("strViewError");
                this.hlViewError.NavigateUrl = "#";
                this.lblError.Text = ex.Message;
            }
            catch(Exception ex)
            {
                this.dgFeeds.Visible = false;
                this.lblMsg.Text = ex.Message;
                this.hlViewError.Text = stringManager.GetString("strViewError");
                this.hlViewError.NavigateUrl = "#";
                this.lblError.Text = ex.Message;
            }
            if (feeds != null)
            {
                if (feeds.Count > 0)
                {
                    // URL, title and content type are HTML-encoded before binding, so characters
                    // such as < or & in feed data appear as text in the grid.
                    DataTable dtFeed = new DataTable();
                    dtFeed.Locale = System.Globalization.CultureInfo.InvariantCulture;
                    dtFeed.Columns.Add("FeedUrl");
                    dtFeed.Columns.Add("FeedType");
                    dtFeed.Columns.Add("FeedTitle");
                    dtFeed.Columns.Add("FeedContent");
                    DataRow dr;
                    foreach (FeedInfo feedInfo in feeds)
                    {
                        dr = dtFeed.NewRow();
                        dr["FeedUrl"] = HttpUtility.HtmlEncode(Convert.ToString(feedInfo.FeedUrl));
                        dr["FeedType"] = feedInfo.FeedType.ToString().ToUpper();
                        dr["FeedTitle"] = HttpUtility.HtmlEncode(feedInfo.FeedTitle);
                        dr["FeedContent"] = HttpUtility.HtmlEncode(feedInfo.FeedContentType);
                        dtFeed.Rows.Add(dr);
                    }
                    this.dgFeeds.Visible = true;
                    this.dgFeeds.DataSource = dtFeed;
                    this.dgFeeds.DataBind();
                }
                else
                {
                    this.dgFeeds.Visible = false;
                    this.lblMsg.Text = string.Format(this.stringManager.GetString("strNoFeedDiscover"), "ATOM");
                }
            }

        }

        /// <summary>
        /// Only data rows (Item and AlternatingItem) are changed, so header and footer rows keep
        /// their layout; cells are addressed by position 0 to 3.
        /// </summary>
        private void dgFeeds_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                e.Item.Cells[0].Text = e.Item.Cells[0].Text.Replace("/", "/ ");
                e.Item.Cells[0].Text = e.Item.Cells[0].Text.Replace("/ / ", "//");
                e.Item.Cells[0].Width = System.Web.UI.WebControls.Unit.Percentage(50);
                e.Item.Cells[0].BackColor = System.Drawing.Color.Cornsilk;
                e.Item.Cells[1].Width = System.Web.UI.WebControls.Unit.Percentage(5);
                e.Item.Cells[1].ForeColor = System.Drawing.Color.Red;
                e.Item.Cells[2].Width = System.Web.UI.WebControls.Unit.Percentage(20);
                e.Item.Cells[2].ForeColor = System.Drawing.Color.Blue;
                // Same slash spacing without the double-slash repair, so text like
                // application/atom+xml shows as application/ atom+xml.
                e.Item.Cells[3].Text = e.Item.Cells[3].Text.Replace("/", "/ ");
                e.Item.Cells[3].Width = System.Web.UI.WebControls.Unit.Percentage(10);
                e.Item.Cells[3].ForeColor = System.Drawing.Color.Red;
            }
        }
    }
}
