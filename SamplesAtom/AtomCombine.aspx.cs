/*
 * Builds a list of Atom feed URLs from a sample drop-down or a typed address, then merges the
 * entries of every listed feed into one Atom 1.0 feed. On aggregation each feed is loaded in list
 * order, an Atom 0.3 feed is converted to 1.0 first, and each entry is kept only if it passes the
 * keyword rule chosen in ddlitem and ddloption. The merged feed gets the title, link, id and
 * author typed by the user and is stored in session under "AtomFeed", and two links to
 * AtomShowFeed.aspx are shown. Adding, removing and failing each reset the status labels and
 * links, so an old result is not shown beside a changed URL list.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Resources;
using System.Reflection;
using System.Globalization;
using Web20Tools.Feed;
using Web20Tools.Constants;
using Web20Tools;
using Web20Tools.ExceptionFramework;
using Web20Tools.Feed.Atom;

namespace Samples.Atom
{
	/// <summary>
	/// Summary description for AtomCombine.
	/// </summary>
	public class AtomCombine : Page
	{
		protected HtmlForm Form1;
		protected Label lblCreated;

		protected HyperLink hlOpenXMLTop;
		protected RadioButton rdddl;
		protected DropDownList ddlUrls;
		protected RadioButton rdtxt;
		protected TextBox txtEnterUrl;
		protected Button btnAddUrls;
		protected Button btnRemove;
		protected ListBox lbURL;
		protected TextBox txtchTitle;
		protected TextBox txtchLink;
		protected TextBox txtchFeedId;
		protected TextBox txtchAuthor;
		protected DropDownList ddlitem;
		protected DropDownList ddloption;
		protected TextBox txtKeyword;
		protected Button btnAggregate;
		protected Label lblMsg;
		protected Label lblCreatedBottom;
		/// <summary>
		/// Reads the Samples.SamplesResource resources from the executing assembly; every status
		/// text, the sample feed URLs and the strBlank and strHttp values come from here.
		/// </summary>
		ResourceManager stringManager = new ResourceManager("Samples.SamplesResource",Assembly.GetExecutingAssembly());
		protected HyperLink hlOpenXML;
		protected HyperLink hlViewError;
		protected Label lblError;
		protected Button btnNext;

		protected void Page_Load(object sender, System.EventArgs e)
		{
			// Lists are filled and client handlers attached only on the first request. Each
			// OnClick returns the result of a page script, and a false return stops the browser's
			// click, so no postback happens.
			if (!IsPostBack)
			{
				FillUrls();
				this.txtEnterUrl.Enabled=false;
				this.rdddl.Checked=true;
				this.rdddl.Attributes.Add("OnClick","return EnableDisable();");
				this.rdtxt.Attributes.Add("OnClick","return EnableDisable();");
				this.btnAddUrls.Attributes.Add("OnClick","return AddUrls();");
				this.btnAggregate.Attributes.Add("OnClick","return Aggregate();");
				this.hlViewError.Attributes.Add("OnClick","return ShowError();");
			}
		}

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent must run before base.OnInit so that Page_Load is subscribed before
		/// the Load event is raised.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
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
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Text and value are the same for each item. The values must lower-case to the literals
		/// tested in FilterItem and FilterOperation, which is why "Not Equals" carries the value
		/// "NotEquals".
		/// </summary>
		private void FillUrls()
		{
			this.ddlUrls.Items.Clear();
            this.ddlUrls.Items.Add(new ListItem(stringManager.GetString("strAtom03Url"),stringManager.GetString("strAtom03Url")));
			this.ddlUrls.Items.Add(new ListItem(stringManager.GetString("strAtom10Url"),stringManager.GetString("strAtom10Url")));
			this.ddlitem.Items.Clear();
			this.ddlitem.Items.Add(new ListItem("Title","Title"));
			this.ddlitem.Items.Add(new ListItem("Content","Content"));
			this.ddloption.Items.Clear();
			this.ddloption.Items.Add(new ListItem("StartsWith","StartsWith"));
			this.ddloption.Items.Add(new ListItem("EndsWith","EndsWith"));
			this.ddloption.Items.Add(new ListItem("Contains","Contains"));
			this.ddloption.Items.Add(new ListItem("Equals","Equals"));
			this.ddloption.Items.Add(new ListItem("Not Equals","NotEquals"));
		}

		protected void btnAggregate_Click(object sender, System.EventArgs e)
		{
			LoadFeeds();
		}

		private void LoadFeeds()
		{
			try
			{
				// The license is checked before any feed is loaded. Its two failure types are
				// caught separately below.
				License.LoadLicense();
				AtomFeed10 aggregatedFeed=new AtomFeed10();
				if(!this.txtchFeedId.Text.ToUpper().StartsWith("http://".ToUpper()) && !this.txtchFeedId.Text.ToUpper().StartsWith("https://".ToUpper()))
				{
					this.txtchFeedId.Text="http://" + this.txtchFeedId.Text;
				}
				// A feed that fails to load throws into the general catch. That aborts the whole
				// merge, and no partial feed is stored.
				for(Int32 i =0;i<this.lbURL.Items.Count;i++)
				{
					AtomFeed feed = AtomFeed.Load(this.lbURL.Items[i].Value);
					AtomFeed10 feed10=null;
					// Any feed not reported as 0.3 is cast straight to AtomFeed10. A failed cast
					// is also handled by the general catch.
					if(feed.Version == AtomVersion.Atom03)
					{
						AtomFeed03 feed03 = (AtomFeed03)feed;
						feed10 = feed03.Convert(AtomVersion.Atom10);
					}
					else
					{
						feed10 = (AtomFeed10)feed;
					}
					

					foreach(AtomEntry10 entry in feed10.Entries)
					{
						if(this.ApplyConstraint(entry)==true)
						{
							// Entries still holding the default id take the feed id. This must
							// come after the id was normalized above, or they would get the
							// unprefixed text.
							if(entry.Id==DefaultValues.FeedUri)
							{
								entry.Id = new FeedUri(txtchFeedId.Text);
							}
							aggregatedFeed.Entries.Add(entry);
						}
					}
				}
				
				AtomLink link = new AtomLink();
				
				if(!txtchLink.Text.ToUpper().StartsWith("http://".ToUpper()) && !txtchLink.Text.ToUpper().StartsWith("https://".ToUpper())) 
				{
					this.txtchLink.Text="http://" + this.txtchLink.Text;
				}
				link.HRef = new FeedUri(txtchLink.Text);
				aggregatedFeed.Links.Add(link);
                
				aggregatedFeed.Id = new FeedUri(txtchFeedId.Text);

				AtomContentConstruct title = new AtomContentConstruct("title",txtchTitle.Text);
				aggregatedFeed.Title = title;

				AtomPersonConstruct author = new AtomPersonConstruct();
				author.Name=txtchAuthor.Text;

				AtomDateConstruct adc = new AtomDateConstruct();
				// Updated is the server's local time at the moment of aggregation.
				adc.DateTime = DateTime.Now;
				aggregatedFeed.Updated = adc;
				aggregatedFeed.Authors.Add(author);
				
				// The session feed and the open links are set only when at least one entry
				// matched. Otherwise the links are blanked and strNoMatch is shown.
				if(aggregatedFeed.Entries.Count!=0)
				{
					Session.Add("AtomFeed",aggregatedFeed);
                    lblCreated.Text = stringManager.GetString("strCreated");
                    lblCreatedBottom.Text = stringManager.GetString("strCreated");
                    hlOpenXML.Text = stringManager.GetString("strClick");
                    hlOpenXMLTop.Text = stringManager.GetString("strClick");
					hlOpenXML.NavigateUrl="AtomShowFeed.aspx";
					hlOpenXMLTop.NavigateUrl="AtomShowFeed.aspx";
					hlOpenXML.Target="_blank";
					hlOpenXMLTop.Target="_blank";
					lblMsg.Text=this.stringManager.GetString("strBlank");
				}
				else
				{
					lblCreated.Text = stringManager.GetString("strBlank");
					lblCreatedBottom.Text = stringManager.GetString("strBlank");
					hlOpenXML.Text = stringManager.GetString("strBlank");
					hlOpenXMLTop.Text = stringManager.GetString("strBlank");
					lblMsg.Text=this.stringManager.GetString("strNoMatch");
				}
				// Clears an error link and message left by an earlier failed attempt.
				this.hlViewError.Text=stringManager.GetString("strBlank");
				this.hlViewError.NavigateUrl=stringManager.GetString("strBlank");
				this.lblError.Text=stringManager.GetString("strBlank");
			}
			catch (InvalidLicenseException ile)
			{
				// Each handler blanks the result links and sets the session feed to null, so a
				// stale feed cannot be opened. It shows a strViewError link to "#" and puts the
				// exception message in lblError for the ShowError script. Both license catches
				// must stay ahead of the general catch.
				lblMsg.Text = this.stringManager.GetString("strLicenseException");
				lblCreated.Text = stringManager.GetString("strBlank");
				lblCreatedBottom.Text = stringManager.GetString("strBlank");
				hlOpenXML.Text = stringManager.GetString("strBlank");
				hlOpenXMLTop.Text = stringManager.GetString("strBlank");
				Session["AtomFeed"]=null;
				this.hlViewError.Text=this.stringManager.GetString("strViewError");
				hlViewError.NavigateUrl="#";
				this.lblError.Text=ile.Message;
			}
			catch (InvalidLicenseInfoException  ilie)
			{
				lblMsg.Text = this.stringManager.GetString("strInvalidLicenseInfo");
				lblCreated.Text = stringManager.GetString("strBlank");
				lblCreatedBottom.Text = stringManager.GetString("strBlank");
				hlOpenXML.Text = stringManager.GetString("strBlank");
				hlOpenXMLTop.Text = stringManager.GetString("strBlank");
				Session["AtomFeed"]=null;
				this.hlViewError.Text=this.stringManager.GetString("strViewError");
				hlViewError.NavigateUrl="#";
				this.lblError.Text=ilie.Message;
			}
			catch(Exception ex)
			{
				lblCreated.Text = stringManager.GetString("strBlank");
				lblCreatedBottom.Text = stringManager.GetString("strBlank");
				hlOpenXML.Text = stringManager.GetString("strBlank");
				hlOpenXMLTop.Text = stringManager.GetString("strBlank");
				lblMsg.Text = stringManager.GetString("strErrorCreating");
				Session["AtomFeed"]=null;
				this.hlViewError.Text=this.stringManager.GetString("strViewError");
				hlViewError.NavigateUrl="#";
				this.lblError.Text=ex.Message;
			}
		}

		/// <summary>
		/// A URL that is already listed is added again, and its entries are then merged twice.
		/// </summary>
		protected void btnAddUrls_Click(object sender, System.EventArgs e)
		{
			
			if(this.rdddl.Checked)
			{
				this.lbURL.Items.Add(ddlUrls.SelectedValue);
				// The Enabled flags are set again on the server to match the chosen source, so the
				// state survives the postback.
				this.txtEnterUrl.Enabled=false;
				this.ddlUrls.Enabled=true;
			}
			else if(this.rdtxt.Checked)
			{
				
				if(!this.txtEnterUrl.Text.ToUpper().StartsWith("http://".ToUpper()) && !this.txtEnterUrl.Text.ToUpper().StartsWith("https://".ToUpper())) 
				{
					this.txtEnterUrl.Text="http://" + this.txtEnterUrl.Text;
				}
				this.lbURL.Items.Add(this.txtEnterUrl.Text);
				this.ddlUrls.Enabled=false;
				this.txtEnterUrl.Enabled=true;
				this.txtEnterUrl.Text= stringManager.GetString("strHttp");

			}
			// Resets every status label and link, because any earlier result no longer matches the
			// list.
			lblMsg.Text=stringManager.GetString("strBlank");
			lblCreated.Text = stringManager.GetString("strBlank");
			lblCreatedBottom.Text = stringManager.GetString("strBlank");
			hlOpenXML.Text = stringManager.GetString("strBlank");
			hlOpenXMLTop.Text = stringManager.GetString("strBlank");
			hlViewError.Text = stringManager.GetString("strBlank");
		}

		/// <summary>
		/// Returns the lower-case field name. A value it does not recognise returns the strBlank
		/// resource, which ApplyConstraint then treats as no match.
		/// </summary>
		private string FilterItem()
		{
			string checkItem=stringManager.GetString("strBlank");
			switch (ddlitem.SelectedValue.ToLower())
			{
				case "title": 
					checkItem="title";
					break; 
				case "content":
					checkItem ="content";
					break;
				case "link": 
					checkItem="link";
					break; 
			}
			return checkItem;
		}

		/// <summary>
		/// Maps the selected operation the same way. An unknown value again yields the strBlank
		/// resource.
		/// </summary>
		private string FilterOperation()
		{
			string chkOption=stringManager.GetString("strBlank");
			switch (ddloption.SelectedValue.ToLower())
			{
				case "startswith": 
					chkOption="startswith";
					break; 
				case "endswith": 
					chkOption="endswith";
					break; 
				case "contains": 
					chkOption="contains";
					break; 
				case "equals": 
					chkOption="equals";
					break; 
				case "notequals": 
					chkOption="notequals";
					break; 
			}
			return chkOption;
		}
		/// <summary>
		/// An empty keyword keeps every entry. A keyword of only spaces is not empty, but trims to
		/// an empty string, so StartsWith and Contains then keep every entry. For the other checks,
		/// both sides are trimmed and lower-cased. Example: title "Atom News", keyword "news",
		/// EndsWith compares "atom news" with "news" and returns true.
		/// </summary>
		private bool ApplyConstraint(AtomEntry10 entry)
		{
			if(txtKeyword.Text.Length == 0)
			{
				return true;
			}
			// Both drop-downs are read again for each entry, so their selection must not change
			// during a merge.
			string checkItem=this.FilterItem();
			string chkOption=this.FilterOperation();

			if(checkItem=="title")
			{
				if(chkOption=="startswith")
				{
					if(entry.Title.Content.Trim().ToLower().StartsWith(txtKeyword.Text.Trim().ToLower()))
					{
						return true;
					}
					return false;
				}
				if(chkOption=="endswith")
				{
					if(entry.Title.Content.Trim().ToLower().EndsWith(txtKeyword.Text.Trim().ToLower()))
					{
						return true;
					}
					return false;
				}
				if(chkOption=="contains")
				{
					if(entry.Title.Content.Trim().ToLower().IndexOf(txtKeyword.Text.Trim().ToLower()) == -1)
					{
						return false;
					}
					return true;
				}
				if(chkOption=="equals")
				{
					// Equals and NotEquals use a case-insensitive compare in the current culture
					// instead of lower-casing.
					if(String.Compare(entry.Title.Content.Trim() ,txtKeyword.Text.Trim(),true,CultureInfo.CurrentCulture) == 0)
					{
						return true;
					}
					return false;
				}
				if(chkOption=="notequals")
				{
					if(String.Compare(entry.Title.Content.Trim() ,txtKeyword.Text.Trim(),true,CultureInfo.CurrentCulture) != 0)
					{
						return true;
					}
					return false;
				}
			}
			if(checkItem=="content")
			{
				//An entry without a summary has no text that could match the keyword
				if(entry.Summary == null)
				{
					return chkOption=="notequals";
				}
				if(chkOption=="startswith")
				{
					if(entry.Summary.Content.Trim().ToLower().StartsWith(txtKeyword.Text.Trim().ToLower()))
					{
						return true;
					}
					return false;
				}
				if(chkOption=="endswith")
				{
					if(entry.Summary.Content.Trim().ToLower().EndsWith(txtKeyword.Text.Trim().ToLower()))
					{
						return true;
					}
					return false;
				}
				if(chkOption=="contains")
				{
					if(entry.Summary.Content.Trim().ToLower().IndexOf(txtKeyword.Text.Trim().ToLower()) == -1)
					{
						return false;
					}
					return true;
				}
				if(chkOption=="equals")
				{
					if(String.Compare(entry.Summary.Content.Trim() ,txtKeyword.Text.Trim(),true,CultureInfo.CurrentCulture) == 0)
					{
						return true;
					}
					return false;
				}
				if(chkOption=="notequals")
				{
					if(String.Compare(entry.Summary.Content.Trim() ,txtKeyword.Text.Trim(),true,CultureInfo.CurrentCulture) != 0)
					{
						return true;
					}
					return false;
				}
			}

			// Reached when the field or operation matched no branch, so the entry is dropped.
			return false;
		}

		protected void btnRemove_Click(object sender, System.EventArgs e)
		{
			// SelectedIndex is -1 when nothing is selected; in that case nothing is removed, but
			// the status is still reset.
			if(this.lbURL.SelectedIndex>-1)
			{
				this.lbURL.Items.Remove(this.lbURL.SelectedItem);
			}
			lblMsg.Text=stringManager.GetString("strBlank");
			lblCreated.Text = stringManager.GetString("strBlank");
			lblCreatedBottom.Text = stringManager.GetString("strBlank");
			hlOpenXML.Text = stringManager.GetString("strBlank");
			hlOpenXMLTop.Text = stringManager.GetString("strBlank");
			hlViewError.Text = stringManager.GetString("strBlank");
		}
	}
}
