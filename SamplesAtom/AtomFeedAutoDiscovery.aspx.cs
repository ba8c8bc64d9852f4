using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Web20Tools.Feed.Atom ;
using Web20Tools.Feed.Crawler ;
using Web20Tools.ExceptionFramework ;

//This sample allows a user to discover atom feed on any given website 

//Auto discovery is NOT SPIDERING
//Auto discovery will scan the entered URL and try and find any links to any feeds specified within 

//This sample demonstrates auto discovery 

namespace Samples.Atom{
	public class AtomFeedAutoDiscovery : System.Web.UI.Page{
		
		protected System.Web.UI.HtmlControls.HtmlForm Form1;
		protected System.Web.UI.WebControls.TextBox txtSiteURL;
		protected System.Web.UI.WebControls.Button btnDiscover;
		protected System.Web.UI.WebControls.Label lblMsg;
		protected System.Web.UI.WebControls.DataGrid dgFeeds;
		protected System.Web.UI.WebControls.HyperLink hlViewError;
		protected System.Web.UI.WebControls.Label lblError;
		private ResourceManager stringManager = new ResourceManager("Samples.SamplesResource",Assembly.GetExecutingAssembly()) ;

		protected void Page_Load(object sender, System.EventArgs e) {
			// Put user code to initialize the page here			
			if(!this.IsPostBack){
				//show datagrid
				dgFeeds.Visible = true;

				//default url
				txtSiteURL.Text = "http://news.google.com";

				//if compare validator fails, do not call button's server side event
				if(dgFeeds.Visible){
					btnDiscover.Attributes.Add("OnClick","return checkForBlank();") ;
				}

				//show / hide error information
				hlViewError.Attributes.Add("OnClick", "return ShowError();");
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e) {
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {    
			this.dgFeeds.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgFeeds_ItemDataBound);
		}
		#endregion

		protected void btnDiscover_Click(object sender, System.EventArgs e) {
			//call Atom Feed Discover
			Collection<FeedInfo> feeds = null;
			DataTable dtCleanGrid = new DataTable();
			//fix for firefox satrts
			dtCleanGrid.Locale = System.Globalization.CultureInfo.InvariantCulture;
			dgFeeds.DataSource = dtCleanGrid;
			//fix for firefox end
			this.lblMsg.Text = stringManager.GetString("strBlank");

			try{
				License.LoadLicense();

				if(! txtSiteURL.Text.ToUpper().StartsWith("http://".ToUpper()) && ! txtSiteURL.Text.ToUpper().StartsWith("https://".ToUpper())){
					txtSiteURL.Text = "http://" + txtSiteURL.Text;
				}				

				//call
				feeds = AtomFeed.Discover(new Uri(txtSiteURL.Text)); 

				//change links 
				hlViewError.Text = stringManager.GetString("strBlank");
				hlViewError.NavigateUrl = stringManager.GetString("strBlank");

				//display error if any
				lblError.Text = stringManager.GetString("strBlank");

				if(feeds == null){
					lblMsg.Text = stringManager.GetString("strUnable");
					dgFeeds.Visible = false;

					//display error message here...									
					hlViewError.Text = stringManager.GetString("strViewError");
					hlViewError.NavigateUrl="#";
					lblError.Text = stringManager.GetString("strUnable");
				}
			}catch(InvalidLicenseException iLex){
				lblMsg.Text = stringManager.GetString("strLicenseException");
				dgFeeds.Visible = false;

				//display error message here...							
				hlViewError.Text = stringManager.GetString("strViewError");
				hlViewError.NavigateUrl="#";
				lblError.Text = iLex.Message;
			}catch(InvalidLicenseInfoException lEx){
				lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo");
				dgFeeds.Visible = false;

				//display error message here...							
				hlViewError.Text = stringManager.GetString("strViewError");
				hlViewError.NavigateUrl="#";
				lblError.Text = lEx.Message;
			}catch(Exception Ex){
				dgFeeds.Visible = false;

				lblMsg.Text = string.Format(stringManager.GetString("strNoFeedDiscover"), "ATOM");
				
				//display error message here...							
				hlViewError.Text = stringManager.GetString("strViewError");
				hlViewError.NavigateUrl="#";
				lblError.Text = Ex.Message;
			}

			if ( feeds != null ){
				if(feeds.Count > 0){
					//bind to datagrid
					DataTable dtFeeds = new DataTable();
					//fix for firefox satrt
					dtFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture;
					//fix for firefox end
					dtFeeds.Columns.Add("FeedUrl");
					dtFeeds.Columns.Add("FeedType");
					dtFeeds.Columns.Add("FeedTitle");
					dtFeeds.Columns.Add("FeedContent");

					foreach(Web20Tools.Feed.Crawler.FeedInfo feedInfo in feeds){
						//define data row 
						DataRow drFeeds = dtFeeds.NewRow();
						drFeeds["FeedUrl"] = HttpUtility.HtmlEncode(Convert.ToString(feedInfo.FeedUrl));
						drFeeds["FeedType"] = feedInfo.FeedType.ToString().ToUpper();
						drFeeds["FeedTitle"] = HttpUtility.HtmlEncode(feedInfo.FeedTitle);
						drFeeds["FeedContent"] = HttpUtility.HtmlEncode(feedInfo.FeedContentType);
						
						//add data row to data table
						dtFeeds.Rows.Add(drFeeds);
					}

					//bind data to datagrid
					dgFeeds.Visible = true;
					dgFeeds.DataSource = dtFeeds ;
					dgFeeds.DataBind();					
				}else{
					dgFeeds.Visible = false;
					this.lblMsg.Text = string.Format(stringManager.GetString("strNoFeedDiscover"), "ATOM");
				}
			}
		}

		//event fires on every grid row data bind
		//set the styles
		private void dgFeeds_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
			if ( (e.Item.ItemType == ListItemType.Item) || (e.Item.ItemType == ListItemType.AlternatingItem) ){
				//URL
				e.Item.Cells[0].Text = e.Item.Cells[0].Text.Replace("/"   , "/ ");
				e.Item.Cells[0].Text = e.Item.Cells[0].Text.Replace("/ / ", "//");
				e.Item.Cells[0].Width = System.Web.UI.WebControls.Unit.Percentage(50);
				e.Item.Cells[0].BackColor = System.Drawing.Color.Cornsilk ;
				
				//FeedContent
				e.Item.Cells[1].Width = Unit.Percentage(5);
				e.Item.Cells[1].ForeColor = System.Drawing.Color.Red;

				//FeedType/FeedTitle
				e.Item.Cells[2].Width = Unit.Percentage(20);
				e.Item.Cells[2].ForeColor = System.Drawing.Color.Blue;

				//ContentType
				e.Item.Cells[3].Text = e.Item.Cells[3].Text.Replace("/"   , "/ ");
				e.Item.Cells[3].Width = Unit.Percentage(10);
				e.Item.Cells[3].ForeColor = System.Drawing.Color.Red;
			}
		}

	}
}
